/* Stand-in for the Windows API (user32, kernel32, advapi32) that src/APIFunctions.vb declares.
 * Windows' power-off is a host that is not rebuilt here: this library keeps one process token,
 * which holds SeShutdownPrivilege only where the calling thread may reboot the machine (CAP_SYS_BOOT),
 * and ExitWindowsEx records the request on standard error. It never powers off, reboots or
 * signals anything. Build: gcc -shared -fPIC -o stubs/libwinapi.so stubs/winapi.c */
#include <errno.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

#define ERROR_SUCCESS 0
#define ERROR_ACCESS_DENIED 5
#define ERROR_INVALID_HANDLE 6
#define ERROR_NOT_ENOUGH_MEMORY 8
#define ERROR_INSUFFICIENT_BUFFER 122
#define ERROR_MR_MID_NOT_FOUND 317
#define ERROR_NOT_ALL_ASSIGNED 1300
#define ERROR_NO_SUCH_PRIVILEGE 1313
#define ERROR_PRIVILEGE_NOT_HELD 1314

#define CURRENT_PROCESS (-1)
#define TOKEN_ADJUST_PRIVILEGES 0x20
#define TOKEN_QUERY 0x8
#define SE_PRIVILEGE_ENABLED 0x2
#define SE_SHUTDOWN_LUID 19
#define CAP_SYS_BOOT 22

typedef struct { int32_t low, high; int32_t attributes; } LUID_AND_ATTRIBUTES;
typedef struct { int32_t count; LUID_AND_ATTRIBUTES privileges[1]; } TOKEN_PRIVILEGES;

static int last_error = ERROR_SUCCESS;
static int shutdown_enabled = 0;
static int *token_access = NULL; /* the access granted to each opened token handle */
static int token_count = 0;

static const struct { int code; const char *text; } messages[] = {
    {ERROR_SUCCESS, "The operation completed successfully.\r\n"},
    {ERROR_ACCESS_DENIED, "Access is denied.\r\n"},
    {ERROR_INVALID_HANDLE, "The handle is invalid.\r\n"},
    {ERROR_NOT_ENOUGH_MEMORY, "Not enough memory resources are available to process this command.\r\n"},
    {ERROR_INSUFFICIENT_BUFFER, "The data area passed to a system call is too small.\r\n"},
    {ERROR_NOT_ALL_ASSIGNED, "Not all privileges or groups referenced are assigned to the caller.\r\n"},
    {ERROR_NO_SUCH_PRIVILEGE, "A specified privilege does not exist.\r\n"},
    {ERROR_PRIVILEGE_NOT_HELD, "A required privilege is not held by the client.\r\n"},
};

/* Mono hands errno to Marshal.GetLastWin32Error after a call declared with SetLastError. */
static int fail(int code) { errno = last_error = code; return 0; }

/* The index of an open token handle, or -1. */
static int token_index(int token) {
    if (token <= 0 || token % 4 || token / 4 > token_count || token_access[token / 4 - 1] < 0) return -1;
    return token / 4 - 1;
}

/* The token holds SeShutdownPrivilege only while CAP_SYS_BOOT is in the thread's effective set. */
static int shutdown_held(void) {
    char line[256];
    unsigned long long caps = 0;
    FILE *f = fopen("/proc/thread-self/status", "r");
    if (!f) return 0;
    while (fgets(line, sizeof line, f))
        if (sscanf(line, "CapEff: %llx", &caps) == 1) break;
    fclose(f);
    return (caps >> CAP_SYS_BOOT) & 1;
}

int GetCurrentProcess(void) { return CURRENT_PROCESS; }

int GetLastError(void) { return last_error; }

int OpenProcessToken(intptr_t process, int access, int *token) {
    int *grown;
    if (process != CURRENT_PROCESS) return fail(ERROR_INVALID_HANDLE);
    grown = realloc(token_access, (token_count + 1) * sizeof *grown);
    if (!grown) return fail(ERROR_NOT_ENOUGH_MEMORY);
    token_access = grown;
    token_access[token_count++] = access;
    *token = token_count * 4; /* handles are multiples of four, as on Windows */
    last_error = ERROR_SUCCESS;
    return 1;
}

int CloseHandle(int handle) {
    int index = token_index(handle);
    if (index < 0) return fail(ERROR_INVALID_HANDLE);
    token_access[index] = -1;
    last_error = ERROR_SUCCESS;
    return 1;
}

int LookupPrivilegeValueA(const char *system, const char *name, int64_t *luid) {
    (void)system; /* only this machine */
    if (!name || strcasecmp(name, "SeShutdownPrivilege") != 0) return fail(ERROR_NO_SUCH_PRIVILEGE);
    *luid = SE_SHUTDOWN_LUID;
    last_error = ERROR_SUCCESS;
    return 1;
}

int AdjustTokenPrivileges(int token, int disable_all, const TOKEN_PRIVILEGES *new_state,
                          int buffer_length, TOKEN_PRIVILEGES *previous, int *return_length) {
    int i, access, index = token_index(token), was = shutdown_enabled, all_assigned = 1;
    if (index < 0) return fail(ERROR_INVALID_HANDLE);
    access = token_access[index];
    if (!(access & TOKEN_ADJUST_PRIVILEGES) || (previous && !(access & TOKEN_QUERY)))
        return fail(ERROR_ACCESS_DENIED);
    if (previous && buffer_length < (int)sizeof *previous) {
        if (return_length) *return_length = sizeof *previous;
        return fail(ERROR_INSUFFICIENT_BUFFER);
    }
    if (disable_all) shutdown_enabled = 0;
    else
        for (i = 0; i < new_state->count; i++) {
            const LUID_AND_ATTRIBUTES *p = &new_state->privileges[i];
            if (p->low != SE_SHUTDOWN_LUID || p->high != 0 || !shutdown_held()) all_assigned = 0;
            else shutdown_enabled = (p->attributes & SE_PRIVILEGE_ENABLED) != 0;
        }
    if (previous) { /* the earlier state of the privilege, where this call changed it */
        previous->count = was != shutdown_enabled;
        previous->privileges[0].low = SE_SHUTDOWN_LUID;
        previous->privileges[0].high = 0;
        previous->privileges[0].attributes = was ? SE_PRIVILEGE_ENABLED : 0;
        if (return_length) *return_length = sizeof *previous;
    }
    last_error = all_assigned ? ERROR_SUCCESS : ERROR_NOT_ALL_ASSIGNED;
    return 1;
}

int ExitWindowsEx(int flags, int reason) {
    const char *action = (flags & 0x8) ? "power off" : (flags & 0x2) ? "reboot" : (flags & 0x1) ? "shut down" : "log off";
    /* an enabled privilege counts only while the calling thread's token still holds it */
    if (!shutdown_enabled || !shutdown_held()) return fail(ERROR_PRIVILEGE_NOT_HELD);
    fprintf(stderr, "ExitWindowsEx: %s requested (flags 0x%x, reason 0x%x)\n", action, (unsigned)flags, (unsigned)reason);
    fflush(stderr);
    last_error = ERROR_SUCCESS;
    return 1;
}

/* Writes the text of one of the codes above into the caller's buffer, cut to size. */
int FormatMessageA(int flags, int source, int id, int language, char *buffer, int size, int *arguments) {
    size_t i, n;
    (void)flags; (void)source; (void)language; (void)arguments;
    for (i = 0; i < sizeof messages / sizeof messages[0]; i++)
        if (messages[i].code == id) {
            if (size <= 0) return fail(ERROR_INSUFFICIENT_BUFFER);
            n = strlen(messages[i].text);
            if (n >= (size_t)size) n = size - 1;
            memcpy(buffer, messages[i].text, n);
            buffer[n] = 0;
            return (int)n;
        }
    return fail(ERROR_MR_MID_NOT_FOUND);
}
