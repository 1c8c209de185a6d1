/* Header of the sample process. */
#include "ProcessConfig.h"
