/* Stand-in for user32.dll's clipboard: one in-process table of handles by clipboard format, which one
   window at a time opens to empty or fill it. */
#include <stdint.h>

static intptr_t handles[32];
static int open;
static intptr_t owner;

int OpenClipboard(intptr_t hWnd) { if (open && owner != hWnd) return 0; open = 1; owner = hWnd; return 1; }
int CloseClipboard(void) { if (!open) return 0; open = 0; return 1; }
int EmptyClipboard(void) { if (!open) return 0; for (int i = 0; i < 32; i++) handles[i] = 0; return 1; }
intptr_t SetClipboardData(int format, intptr_t handle) { return open && format >= 0 && format < 32 ? handles[format] = handle : 0; }
intptr_t GetClipboardData(int format) { return format >= 0 && format < 32 ? handles[format] : 0; }
short IsClipboardFormatAvailable(int format) { return GetClipboardData(format) != 0; }
