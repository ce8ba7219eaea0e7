/* STAND-IN for Windows user32.dll, mapped by the archive assembly's .config (Mono dllmap).
 * Only GetSystemMenu, the call RemoveCloseButton makes first: a window here has no system menu,
 * so it answers NULL and RemoveCloseButton leaves the window as it is. */
#include <stddef.h>

void *GetSystemMenu(void *hWnd, int bRevert)
{
    (void)hWnd; (void)bRevert;
    return NULL;
}
