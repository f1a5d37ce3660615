/*
 * Stand-in for the Windows calls with which SystemOperation
 * (005_Zenvitor/src/Zenvitor/AudioRecorder/Utilities/SystemOperation.cs) logs off, shuts down or
 * restarts the computer: kernel32 GetCurrentProcess and CloseHandle, advapi32 OpenProcessToken,
 * LookupPrivilegeValue and AdjustTokenPrivileges, and user32 ExitWindowsEx. Built as libkernel32.so
 * and libadvapi32.so, and linked into libuser32.so for ExitWindowsEx. It never stops this machine:
 * ExitWindowsEx only appends the request ("ExitWindowsEx flags=N reason=N") to the file named by
 * $ZENVITOR_POWER_LOG, by default $TMPDIR/zenvitor-power-requests.log, and always reports success,
 * so that the caller's fallback (ScheduledTask runs "shutdown -s -f -t 0" when ExitWindowsEx fails)
 * is never reached.
 */
#include <stdio.h>
#include <stdlib.h>
#include <stdint.h>

void *GetCurrentProcess(void) { return (void *)(intptr_t)-1; }

int CloseHandle(void *handle) { (void)handle; return 1; }

int OpenProcessToken(void *process, int access, void **token)
{
    (void)process; (void)access;
    if (token) *token = (void *)(intptr_t)1;
    return 1;
}

int LookupPrivilegeValue(const void *host, const void *name, int64_t *luid)
{
    (void)host; (void)name;
    if (luid) *luid = 19; /* SE_SHUTDOWN_PRIVILEGE */
    return 1;
}

int AdjustTokenPrivileges(void *token, int disableAll, void *newState, int length, void *previous, void *returnLength)
{
    (void)token; (void)disableAll; (void)newState; (void)length; (void)previous; (void)returnLength;
    return 1;
}

int ExitWindowsEx(int flags, int reason)
{
    char fallback[1024];
    const char *file = getenv("ZENVITOR_POWER_LOG");
    if (!file || !*file) {
        const char *tmp = getenv("TMPDIR");
        snprintf(fallback, sizeof fallback, "%s/zenvitor-power-requests.log", tmp && *tmp ? tmp : "/tmp");
        file = fallback;
    }
    FILE *f = fopen(file, "a");
    if (f) {
        fprintf(f, "ExitWindowsEx flags=%d reason=%d\n", flags, reason);
        fclose(f);
    }
    return 1;
}
