/* Settings of the sample process; the build helper reads these two defines. */
#define CFG_PROCESS_NO 1
#define CFG_COMPILER_OPTIMIZATION_LEVEL 2 // 0=-O0, 1=-O1, 2=-O2, 3=-O3, 4=-Os, 5=-Ofast
