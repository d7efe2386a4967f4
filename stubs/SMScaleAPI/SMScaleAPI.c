/* Stand-in for SMScaleAPI.dll, the label-scale SDK that 005 TALVIREN's class DLLCall calls
   (ConnectScale, SendLPlu, DelPluFile, CloseConnect). There is no scale here: each call is appended as one line
   to the file named by SMSCALE_LOG (default: SMScaleAPI.log beside this library), and the answers
   are a scale's: a handle > 0 on connect, 6 (E_OK) on a sent record or a delete.
   Build: gcc -shared -fPIC -o libSMScaleAPI.so SMScaleAPI.c -ldl  (Mono finds it beside TALVIREN.dll) */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stdarg.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

static int last_handle = 0;

static void rec(const char *fmt, ...) {
    char path[4096];
    const char *env = getenv("SMSCALE_LOG");
    Dl_info me;
    if (env && *env) snprintf(path, sizeof path, "%s", env);
    else if (dladdr((void *)rec, &me) && me.dli_fname && strrchr(me.dli_fname, '/'))
        snprintf(path, sizeof path, "%.*s/SMScaleAPI.log", (int)(strrchr(me.dli_fname, '/') - me.dli_fname), me.dli_fname);
    else snprintf(path, sizeof path, "SMScaleAPI.log");
    FILE *f = fopen(path, "a");
    if (!f) return;
    va_list ap;
    va_start(ap, fmt);
    vfprintf(f, fmt, ap);
    va_end(ap);
    fputc('\n', f);
    fclose(f);
}

int ConnectScale(const char *ip, int port) {
    rec("ConnectScale %s:%d -> %d", ip ? ip : "", port, last_handle + 1);
    return ++last_handle;
}

/* PluFile (DLLCall.vb): PLUNo int @0, UPrice int @12 (hundredths), EAN_Data.ItemCode char[11] @32,
   Commodity[0] = {int TwsFontSize, char TxtValue[101]} @188. */
int SendLPlu(int handle, const char *plu) {
    int no, price;
    memcpy(&no, plu, 4);
    memcpy(&price, plu + 12, 4);
    rec("SendLPlu %d PLUNo=%d UPrice=%d ItemCode=%.11s Name=%.101s", handle, no, price, plu + 32, plu + 192);
    return 6;
}

int DelPluFile(int handle) {
    rec("DelPluFile %d", handle);
    return 6;
}

int CloseConnect(int handle) {
    rec("CloseConnect %d", handle);
    return 0;
}
