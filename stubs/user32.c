/* Stand-in for Windows' user32.dll under Mono, which has no such DLL: it holds only the call that
   NewForm's CustomForm declares. AnimateWindow draws no animation here; it answers success and
   remembers its last call, which AnimateWindowLastCall hands back. Built as libuser32.dll.so. */
static void *last_hwnd;
static int last_time, last_flags;

int AnimateWindow(void *hwnd, int time, int flags)
{
    last_hwnd = hwnd;
    last_time = time;
    last_flags = flags;
    return 1;
}

void AnimateWindowLastCall(void **hwnd, int *time, int *flags)
{
    *hwnd = last_hwnd;
    *time = last_time;
    *flags = last_flags;
}
