/* Stand-in for Windows' user32.dll: the window calls NativeMethods declares (FindWindow, GetWindow,
   GetWindowText, GetWindowTextLength, GetClassName, SetParent), answered the way a desktop without
   any Windows window does, and VBAText's DrawText. Mono loads it as libuser32.so beside the program
   for Lib "user32.dll". */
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

/* Windows' text layout for DrawText(DT_CALCRECT | DT_WORDBREAK), not a renderer: nothing is drawn.
   The text wraps at spaces to the width of rect (left, top, right, bottom) in a fixed 8 by 16 pixel
   cell a character; a line feed starts a new line; bottom moves down to fit the lines. */
int DrawText(void *hdc, const char *text, int count, int *rect, unsigned int format)
{
    const unsigned char *p;
    int columns = (rect[2] - rect[0]) / 8, lines = 1, column = 0, word = 0, n = 0;
    if (columns < 1) columns = 1;
    for (p = (const unsigned char *)text; count < 0 ? *p != 0 : n < count; p++) {
        if ((*p & 0xC0) == 0x80) continue; /* the rest of a UTF-8 character */
        n++;
        if (*p == '\r') continue;
        if (*p == '\n') { lines++; column = 0; word = 0; continue; }
        if (*p == ' ') { column++; word = 0; continue; }
        /* A word that runs past the right edge moves to a new line, unless it started the line. */
        if (column >= columns && word < column) { lines++; column = word; }
        column++; word++;
    }
    rect[3] = rect[1] + lines * 16;
    return lines * 16;
}
