// LIBS:
/*
 * advapi32.dll: a plain stand-in for the host operating system's privileges, for the shutdown
 * requests of AudioEncoder (frmMain.WindowsShutDown) and the Player (frmPlayer.WindowsShutDown). It
 * grants what it is asked and writes each request (the privilege named and enabled) to standard
 * error; it changes nothing on this machine.
 */
#include <stdint.h>
#include <stdio.h>
#include <string.h>

typedef struct { int32_t LowPart, HighPart; } LUID;
typedef struct { LUID Luid; int32_t Attributes; } LUID_AND_ATTRIBUTES;
typedef struct { int32_t PrivilegeCount; LUID_AND_ATTRIBUTES Privileges[1]; } TOKEN_PRIVILEGES;

#define SE_PRIVILEGE_ENABLED 2

/* The names looked up so far; a LUID's LowPart is its place here, from 1. */
static char names[16][64];
static int nnames;

int OpenProcessToken(int ProcessHandle, int DesiredAccess, int *TokenHandle)
{
    fprintf(stderr, "advapi32: OpenProcessToken(process %d, access 0x%x)\n", ProcessHandle, DesiredAccess);
    if (TokenHandle) *TokenHandle = 0x100;
    return 1;
}

int LookupPrivilegeValueA(const char *lpSystemName, const char *lpName, LUID *lpLuid)
{
    int i;
    if (!lpName || !lpLuid) return 0;
    for (i = 0; i < nnames && strcmp(names[i], lpName); i++) ;
    if (i == nnames) {
        if (nnames == 16) return 0;
        snprintf(names[nnames++], sizeof names[0], "%s", lpName);
    }
    lpLuid->LowPart = i + 1;
    lpLuid->HighPart = 0;
    fprintf(stderr, "advapi32: LookupPrivilegeValueA(%s, %s)\n", lpSystemName ? lpSystemName : "this machine", lpName);
    return 1;
}

int AdjustTokenPrivileges(int TokenHandle, int DisableAllPrivileges, const TOKEN_PRIVILEGES *NewState,
                          int BufferLength, TOKEN_PRIVILEGES *PreviousState, int *ReturnLength)
{
    if (DisableAllPrivileges) fprintf(stderr, "advapi32: AdjustTokenPrivileges: disable all\n");
    for (int i = 0; NewState && !DisableAllPrivileges && i < NewState->PrivilegeCount; i++) {
        const LUID_AND_ATTRIBUTES *p = &NewState->Privileges[i];
        int k = p->Luid.LowPart - 1;
        fprintf(stderr, "advapi32: AdjustTokenPrivileges: %s %s\n",
                p->Attributes & SE_PRIVILEGE_ENABLED ? "enable" : "disable",
                p->Luid.HighPart == 0 && k >= 0 && k < nnames ? names[k] : "an unknown privilege");
    }
    /* Before, none was enabled. */
    if (PreviousState && BufferLength >= (int)sizeof(int32_t)) PreviousState->PrivilegeCount = 0;
    if (ReturnLength) *ReturnLength = sizeof(int32_t);
    return 1;
}
