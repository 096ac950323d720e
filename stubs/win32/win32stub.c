/*
 * Stand-in for the user32/kernel32 calls that 007_vmsToSplusForVista declares; Mono loads it in
 * their place through the dllmap entries of the program's .config. There are no windows here:
 * FindWindowA finds none, PostMessageA posts nothing and WaitForSingleObject fails at once on the
 * invalid handle, as Windows does for a handle of 0.
 */
int FindWindowA(const char *className, const char *windowName) { return 0; }
int PostMessageA(int hwnd, int msg, int wParam, int lParam) { return 0; }
int IsWindow(int hwnd) { return 0; }
unsigned int WaitForSingleObject(int handle, int milliseconds) { return 0xFFFFFFFFu; }
