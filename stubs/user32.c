/* Stand-in for Windows' user32.dll: the window calls NativeMethods declares (FindWindow, GetWindow,
   GetWindowText, GetWindowTextLength, GetClassName, SetParent), answered the way a desktop without
   any Windows window does. Mono loads it as libuser32.so beside the program for Lib "user32.dll". */
#include <stddef.h>

/* No top-level window has that class or title. */
void *FindWindow(const void *class_name, const void *title) { return NULL; }

/* There is no next (or other) window. */
void *GetWindow(void *hwnd, unsigned int cmd) { return NULL; }

/* No such window: no text, an empty string in the buffer. */
int GetWindowTextLength(void *hwnd) { return 0; }

int GetWindowText(void *hwnd, char *text, int max_count)
{
    if (text != NULL && max_count > 0) text[0] = 0;
    return 0;
}

int GetClassName(void *hwnd, char *class_name, int max_count)
{
    if (class_name != NULL && max_count > 0) class_name[0] = 0;
    return 0;
}

/* The child window doesn't exist, so it gets no new parent. */
void *SetParent(void *child, void *new_parent) { return NULL; }
