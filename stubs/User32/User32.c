/* Stand-in for the Windows user interface library user32.dll: the calls that part 006's list view
   and part 047 make. Mono's WinForms controls are no native Windows controls: they have no native header or
   list view that messages could reach, so a message sent to one is answered 0 (no header, no item)
   and a posted one is not delivered (FALSE). Window message names are registered for real: each
   name gets its own id from 0xC000 up, the same id each time it is asked for. */
#include <errno.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

#define MAX_MESSAGES 256

static char *names[MAX_MESSAGES];
static int count;

int RegisterWindowMessage(const char *name)
{
    int i;
    if (name == NULL || *name == '\0')
        return 0;
    for (i = 0; i < count; i++)
        if (strcasecmp(names[i], name) == 0)
            return 0xC000 + i;
    if (count == MAX_MESSAGES)
        return 0;
    names[count] = strdup(name);
    return 0xC000 + count++;
}

intptr_t SendMessage(void *hwnd, int msg, intptr_t wParam, intptr_t lParam)
{
    return 0;
}

int PostMessage(void *hwnd, int msg, intptr_t wParam, intptr_t lParam)
{
    return 0;
}

/* Part 047: a message sent to another process's window can't be delivered (no native windows):
   0 with ERROR_INVALID_WINDOW_HANDLE (1400) as the last error. */
intptr_t SendMessageTimeout(void *hwnd, int msg, intptr_t wParam, intptr_t lParam, unsigned flags, unsigned timeout, uintptr_t *result)
{
    errno = 1400;
    return 0;
}

int SetForegroundWindow(void *hwnd)
{
    return 0;
}

/* Part 028's listings ask whether Esc is down: there is no keyboard state here, so no key is. */
short GetAsyncKeyState(int vKey)
{
    (void)vKey;
    return 0;
}

/* Part 048: there is no mouse cursor and no native window with the focus here. The cursor's position
   can't be read or set (FALSE); SetFocus finds no window (NULL), and a window's long values are 0. */
int GetCursorPos(void *point)
{
    return 0;
}

int SetCursorPos(int x, int y)
{
    return 0;
}

void *SetFocus(void *hwnd)
{
    return NULL;
}

int GetWindowLong(void *hwnd, int index)
{
    return 0;
}

int SetWindowLong(void *hwnd, int index, int value)
{
    return 0;
}
