/* Stand-in for the Windows CE kernel's coredll.dll: a plain device whose ID is read from
   DEVICE_PRESET_ID and DEVICE_PLATFORM_ID, hex digits, in the process environment. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

static void put(const char *hex, unsigned char *out, int count) {
    for (int i = 0; i < count; i++) sscanf(hex + 2 * i, "%2hhx", out + i);
}

int KernelIoControl(int code, void *in, int insize, unsigned char *out, int outsize, int *returned) {
    const char *preset = getenv("DEVICE_PRESET_ID"), *platform = getenv("DEVICE_PLATFORM_ID");
    if (code != 0x01010054 || !preset) return 0;
    int a = strlen(preset) / 2, b = platform ? strlen(platform) / 2 : 0;
    int header[5] = {20 + a + b, 20, a, 20 + a, b};
    if (header[0] > outsize) return 0;
    memcpy(out, header, sizeof header);
    put(preset, out + 20, a);
    put(platform, out + 20 + a, b);
    *returned = header[0];
    return 1;
}
