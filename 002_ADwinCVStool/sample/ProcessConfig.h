/* Settings of the sample process, as the extension's process configuration dialog writes them. */
#define CFG_PROCESS_NO 1
#define CFG_EVENTSOURCE_TIMER
#define CFG_PRIORITY_HIGH
#define CFG_LOWPROCESS_PRIORITY_LEVEL 0
#define CFG_INITIAL_PROCESSDELAY 1000
#define CFG_STACKSIZE 100
#define CFG_MEMORY_CACHEABLE 1
#define CFG_COMPILER_OPTIMIZATION_LEVEL 2 // 0=-O0, 1=-O1, 2=-O2, 3=-O3, 4=-Os, 5=-Ofast
#define CFG_USER_VERSION 1.0
