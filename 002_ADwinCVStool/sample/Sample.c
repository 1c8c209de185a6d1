/* A small sample process for the build helper (002_ADwinCVStool). */
#include "Process.h"

int Counter;
