/*
 * Stand-in for the user32/kernel32 calls that vmsToSplusForVista declares; Mono loads it in
 * their place through the dllmap entries of the program's .config. There are no windows here:
 * FindWindowA finds none, PostMessageA posts nothing and IsWindow sees no window.
 */
int FindWindowA(const char *className, const char *windowName) { return 0; }
int PostMessageA(int hwnd, int msg, int wParam, int lParam) { return 0; }
int IsWindow(int hwnd) { return 0; }
