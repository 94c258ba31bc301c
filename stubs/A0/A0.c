/*
 * Stand-in for the native dongle (加密锁) libraries A0, A1 and A that WaterCost.Module's ADLLS/ADLLN
 * and the updaters' ADLL/ADLLList declare. No dongle can be had here: every entry point answers as
 * when none is present and computes nothing. Built as libA0.so and copied to libA1.so and libA.so.
 */
#include <stdlib.h>
#include <string.h>

#define NO_RUCKEY (-2)

int II(const char *servName, const char *userName, const char *passWord) { return NO_RUCKEY; }
int A(int masterBility, const char *loginName, const char *itemName, const char *dbName,
      const char *dir, int rationSort, void *stepIn) { return NO_RUCKEY; }
double C(const char *formula) { return 0; }
int T(const char *dbName, int dig) { return NO_RUCKEY; }
/* The caller frees the returned string, so it is allocated. */
char *RDE(void) { return strdup(""); }
int WDE(int i1, int i2, int i3, int i4, int i5, int i6, int i7, int i8) { return NO_RUCKEY; }
int WriteCount(int i) { return NO_RUCKEY; }
void CL(void) { }
int M(const char *dbName) { return NO_RUCKEY; }
int U(void) { return -1; }
int G(const char *dbName) { return NO_RUCKEY; }
int R(void) { return 0; }
unsigned int H(void) { return 0; }
int W(const char *version) { return 0; }
int WU(int userId) { return 0; }
int N(const char *dbName) { return 0; }
