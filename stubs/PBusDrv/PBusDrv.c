/* Stand-in for PBusDrv.dll, the LSX label-scale SDK that 005 TALVIREN's PluStruClass_A calls through
   A_DLL_Call (PBusTransferFile, PBusTransferHotkeyFile, PBusTransferMessageFile1, PBusDisConnectEx).
   There is no scale here: each transfer reads the file it is handed and appends the call, then every
   line it read, to the file named by PBUSDRV_LOG (default: PBusDrv.log beside this library). It answers
   as the SDK does: 0 or more (here the lines sent) for a file it sent, -1 for a file it cannot read.
   Build: gcc -shared -fPIC -o libPBusDrv.so PBusDrv.c -ldl  (Mono finds it beside TALVIREN.dll) */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stdarg.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

static void rec(const char *fmt, ...) {
    char path[4096];
    const char *env = getenv("PBUSDRV_LOG");
    Dl_info me;
    if (env && *env) snprintf(path, sizeof path, "%s", env);
    else if (dladdr((void *)rec, &me) && me.dli_fname && strrchr(me.dli_fname, '/'))
        snprintf(path, sizeof path, "%.*s/PBusDrv.log", (int)(strrchr(me.dli_fname, '/') - me.dli_fname), me.dli_fname);
    else snprintf(path, sizeof path, "PBusDrv.log");
    FILE *f = fopen(path, "a");
    if (!f) return;
    va_list ap;
    va_start(ap, fmt);
    vfprintf(f, fmt, ap);
    va_end(ap);
    fputc('\n', f);
    fclose(f);
}

/* The strings come by reference (VB Declare, VBByRefStr); the driver files lfzk.dat and system.cfg are not read. */
static int transfer(const char *call, const char *ip, const char *file) {
    FILE *f = file ? fopen(file, "r") : NULL;
    char *line = NULL;
    size_t cap = 0;
    ssize_t len;
    int n = 0;
    if (!f) {
        rec("%s %s %s -> -1", call, ip ? ip : "", file ? file : "");
        return -1;
    }
    while (getline(&line, &cap, f) >= 0) n++;
    rec("%s %s %s -> %d", call, ip ? ip : "", file, n);
    rewind(f);
    while ((len = getline(&line, &cap, f)) >= 0) {
        while (len > 0 && (line[len - 1] == '\n' || line[len - 1] == '\r')) line[--len] = 0;
        rec("  %s", line);
    }
    free(line);
    fclose(f);
    return n;
}

int PBusTransferFile(char *lfzk, char *cfg, char *ip, int fileType, char *file, int showProgress) {
    return transfer("PBusTransferFile", ip, file);
}

int PBusTransferHotkeyFile(char *lfzk, char *cfg, char *ip, int keyCount, char *file, int showProgress) {
    return transfer("PBusTransferHotkeyFile", ip, file);
}

int PBusTransferMessageFile1(char *lfzk, char *cfg, char *ip, char *file, int showProgress) {
    return transfer("PBusTransferMessageFile1", ip, file);
}

int PBusDisConnectEx(char *ip) {
    rec("PBusDisConnectEx %s", ip ? ip : "");
    return 0;
}
