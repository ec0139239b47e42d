// LIBS:
/*
 * kernel32.dll: a plain stand-in for the host operating system, for the shutdown requests of
 * AudioEncoder (frmMain.WindowsShutDown) and the Player (frmPlayer.WindowsShutDown). Mono maps only
 * a few kernel32 memory functions itself; the rest of the name falls through to this library.
 */

/* The pseudo-handle of the calling process, as Windows gives it. */
int GetCurrentProcess(void) { return -1; }
