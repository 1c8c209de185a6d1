/* STAND-IN for the device software's default process configuration, which the extension's
   process configuration dialog copies into a project as ProcessConfig.h. */
#define CFG_PROCESS_NO 1
#define CFG_EVENTSOURCE_TIMER
#define CFG_PRIORITY_HIGH
#define CFG_LOWPROCESS_PRIORITY_LEVEL 0
#define CFG_INITIAL_PROCESSDELAY 1000
#define CFG_STACKSIZE 100
#define CFG_MEMORY_CACHEABLE 1
#define CFG_COMPILER_OPTIMIZATION_LEVEL 2
#define CFG_USER_VERSION 1.0
