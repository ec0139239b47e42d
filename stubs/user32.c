// LIBS:
/*
 * user32.dll: a plain stand-in for the host operating system's shutdown, for AudioEncoder's
 * after-run action "shut down" (frmMain.WindowsShutDown) and the Player's automatic shutdown. It
 * does not shut this machine down, log off or restart: it writes the request it received, with its
 * ExitWindowsEx flags, to standard error.
 */
#include <stdint.h>
#include <stdio.h>

int ExitWindowsEx(uint32_t uFlags, int dwReserved)
{
    static const char *bits[] = { "EWX_SHUTDOWN", "EWX_REBOOT", "EWX_FORCE", "EWX_POWEROFF", "EWX_FORCEIFHUNG" };
    (void)dwReserved;
    fprintf(stderr, "user32: ExitWindowsEx(flags %u:", (unsigned)uFlags);
    if ((uFlags & 0xB) == 0) fprintf(stderr, " EWX_LOGOFF");
    for (int i = 0; i < 5; i++)
        if (uFlags & (1 << i)) fprintf(stderr, " %s", bits[i]);
    fprintf(stderr, ") requested; this stand-in leaves the machine running\n");
    fflush(stderr);
    return 1;
}
