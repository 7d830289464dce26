/* Stand-in for the Windows shell library shell32.dll: Shell_NotifyIcon, the notification area (tray) icon
   that part 047 adds, changes and deletes. There is no notification area under Xvfb, so each icon is a
   small borderless window of its own at the top right of the screen (class "TrayIcon", its name the
   icon's tip), which a user clicks (for example with xdotool). As on Windows, each click reaches the
   icon's window as the icon's callback message, with the icon's id in wParam and the mouse message in
   lParam (WM_LBUTTONDOWN, WM_LBUTTONUP, WM_LBUTTONDBLCLK, WM_RBUTTONDOWN, WM_RBUTTONUP), posted through
   the user32 stand-in (libuser32.so beside this library). The icon's image is not drawn. */
#define _GNU_SOURCE
#include <X11/Xlib.h>
#include <X11/Xutil.h>
#include <dlfcn.h>
#include <poll.h>
#include <pthread.h>
#include <stdint.h>
#include <string.h>
#include <time.h>

#define NIM_ADD 0
#define NIM_MODIFY 1
#define NIM_DELETE 2
#define NIF_MESSAGE 1
#define NIF_TIP 4
#define MAX_ICONS 8
#define TIP_CHARS 64

/* NOTIFYICONDATA as part 047 passes it: the tip (UTF-16) follows the fixed fields. */
typedef struct { int32_t cbSize; intptr_t hwnd; int32_t uId, uFlags, uCallbackMessage; intptr_t hIcon; } notify_icon_data;
typedef struct { intptr_t hwnd; int32_t id, callback; Window window; } icon;

static Display *display;
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static icon icons[MAX_ICONS];
static int (*post_message)(intptr_t, int, intptr_t, intptr_t);

static icon *find(intptr_t hwnd, int id)
{
    int i;
    for (i = 0; i < MAX_ICONS; i++)
        if (icons[i].window != 0 && icons[i].hwnd == hwnd && icons[i].id == id)
            return &icons[i];
    return NULL;
}

static void set_tip(icon *ic, const notify_icon_data *data)
{
    const uint16_t *tip = (const uint16_t *)(data + 1);
    char text[TIP_CHARS + 1];
    int i;
    for (i = 0; i < TIP_CHARS && tip[i] != 0; i++)
        text[i] = tip[i] < 128 ? (char)tip[i] : '?';
    text[i] = '\0';
    XStoreName(display, ic->window, text);
}

/* Each click on an icon's window, handed on as the icon's callback message. */
static void *watch_clicks(void *unused)
{
    struct pollfd p = { ConnectionNumber(display), POLLIN, 0 };
    long long last_press = 0, ms;
    struct timespec now;
    XEvent event;
    icon *ic, clicked;
    int i, mouse;
    for (;;) {
        poll(&p, 1, 200);
        for (;;) {
            pthread_mutex_lock(&lock);
            mouse = 0;
            if (XPending(display)) {
                XNextEvent(display, &event);
                for (i = 0, ic = NULL; i < MAX_ICONS; i++)
                    if (icons[i].window != 0 && icons[i].window == event.xany.window)
                        ic = &icons[i];
                if (ic != NULL && (event.type == ButtonPress || event.type == ButtonRelease) && event.xbutton.button != 2) {
                    if (event.xbutton.button == 1 && event.type == ButtonPress) {
                        clock_gettime(CLOCK_MONOTONIC, &now); /* a sent click (xdotool's) carries no time */
                        ms = now.tv_sec * 1000LL + now.tv_nsec / 1000000;
                        mouse = last_press != 0 && ms - last_press < 500 ? 0x203 : 0x201;
                        last_press = mouse == 0x203 ? 0 : ms;
                    } else
                        mouse = event.xbutton.button == 1 ? 0x202 : event.type == ButtonPress ? 0x204 : 0x205;
                    clicked = *ic;
                }
            } else {
                pthread_mutex_unlock(&lock);
                break;
            }
            pthread_mutex_unlock(&lock);
            if (mouse != 0 && post_message != NULL)
                post_message(clicked.hwnd, clicked.callback, clicked.id, mouse);
        }
    }
    return NULL;
}

static int start(void)
{
    Dl_info self;
    char path[4096], *slash;
    pthread_t thread;
    void *user32;
    if (display != NULL)
        return 1;
    if ((display = XOpenDisplay(NULL)) == NULL)
        return 0;
    if (dladdr((void *)start, &self) && (slash = strrchr(strncpy(path, self.dli_fname, sizeof path - 32), '/')) != NULL) {
        strcpy(slash + 1, "libuser32.so");
        if ((user32 = dlopen(path, RTLD_NOW)) != NULL)
            post_message = (int (*)(intptr_t, int, intptr_t, intptr_t))dlsym(user32, "PostMessage");
    }
    if (pthread_create(&thread, NULL, watch_clicks, NULL) == 0)
        pthread_detach(thread);
    return 1;
}

int Shell_NotifyIcon(int message, void *data)
{
    const notify_icon_data *nid = data;
    XSetWindowAttributes attributes;
    XClassHint hint = { "tray", "TrayIcon" };
    icon *ic;
    int i, done = 0, screen;
    if (nid == NULL || !start())
        return 0;
    pthread_mutex_lock(&lock);
    ic = find(nid->hwnd, nid->uId);
    if (message == NIM_ADD && ic == NULL) {
        for (i = 0; i < MAX_ICONS && icons[i].window != 0; i++)
            ;
        if (i < MAX_ICONS) {
            ic = &icons[i];
            screen = DefaultScreen(display);
            attributes.override_redirect = True;
            attributes.background_pixel = 0x3060C0;
            ic->window = XCreateWindow(display, RootWindow(display, screen), DisplayWidth(display, screen) - 28 * (i + 1), 4, 24, 24, 0,
                                       CopyFromParent, InputOutput, CopyFromParent, CWOverrideRedirect | CWBackPixel, &attributes);
            ic->hwnd = nid->hwnd;
            ic->id = nid->uId;
            XSetClassHint(display, ic->window, &hint);
            XSelectInput(display, ic->window, ButtonPressMask | ButtonReleaseMask);
            XMapRaised(display, ic->window);
            done = 1;
        }
    } else if (message == NIM_MODIFY && ic != NULL)
        done = 1;
    else if (message == NIM_DELETE && ic != NULL) {
        XDestroyWindow(display, ic->window);
        ic->window = 0;
        ic = NULL;
        done = 1;
    }
    if (done && ic != NULL) {
        if (nid->uFlags & NIF_MESSAGE)
            ic->callback = nid->uCallbackMessage;
        if (nid->uFlags & NIF_TIP)
            set_tip(ic, nid);
    }
    XFlush(display);
    pthread_mutex_unlock(&lock);
    return done;
}
