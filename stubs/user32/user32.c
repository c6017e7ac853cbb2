/* Stand-in for user32.dll's clipboard: one in-process table of handles by clipboard format. */
#include <stdint.h>

static intptr_t handles[32];

int OpenClipboard(intptr_t hWnd) { return 1; }
int CloseClipboard(void) { return 1; }
int EmptyClipboard(void) { for (int i = 0; i < 32; i++) handles[i] = 0; return 1; }
intptr_t SetClipboardData(int format, intptr_t handle) { return format >= 0 && format < 32 ? handles[format] = handle : 0; }
intptr_t GetClipboardData(int format) { return format >= 0 && format < 32 ? handles[format] : 0; }
short IsClipboardFormatAvailable(int format) { return GetClipboardData(format) != 0; }
