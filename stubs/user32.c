/* Stand-in for the Windows user32 DLL, which Mono on Linux does not have.
 * Only the four calls the client makes: the window never flashes, no window
 * is ever in the foreground, and the system menu is left as it is.
 * Built into libUser32.so and libuser32.so beside LorveRen.exe (see README). */

typedef struct { int cbSize, hwnd, dwFlags, uCount, dwTimeout; } FLASHWINFO;

int FlashWindowEx(FLASHWINFO *pfwi) { (void)pfwi; return 1; }

int GetForegroundWindow(void) { return 0; }

int GetSystemMenu(int hwnd, int revert) { (void)hwnd; (void)revert; return 1; }

int EnableMenuItem(int menu, int item, int enable) { (void)menu; (void)item; (void)enable; return 0; }
