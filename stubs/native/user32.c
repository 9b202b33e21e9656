/* Stand-in for the Windows library user32 (window manager and keyboard), which is not rebuilt:
 * a plain stand-in that lets cls_FileUtilities run. No window answers a message (0, or -1 for a
 * list-view search: nothing found), no key is pressed, and locking a window's drawing succeeds. */
int LockWindowUpdate(int hwnd)
{
    return 1;
}

short GetKeyState(int key)
{
    return 0;
}

#define LVM_FINDITEM 0x100D

long SendMessageA(void *hwnd, int msg, int wParam, void *lParam)
{
    return msg == LVM_FINDITEM ? -1 : 0;
}
