/* Stand-in for the Windows user interface library user32.dll: the calls that parts 006, 028, 047 and 048
   make. Window message names are registered for real: each name gets its own id from 0xC000 up, the
   same id each time it is asked for.
   Messages are delivered as Windows delivers them: under Xvfb a window's handle is the X server's window
   id, which names one window across the processes of a display. SendMessage, SendMessageTimeout and
   PostMessage hand the message to the window's own message handler (WndProc) through Mono's WinForms
   (its internal XplatUI.SendMessage / PostMessage, reached through Mono's embedding API), on the window's
   UI thread; a send waits for the handler's answer. A window of another process is reached through that
   process: each process that loads this library listens on a Unix socket /tmp/.user32-<display>/<pid>;
   the sender asks each in turn, and the one that owns the window delivers the message and answers.
   WM_COPYDATA's data is copied across and its COPYDATASTRUCT rebuilt in the receiver. */
#define _GNU_SOURCE
#include <dirent.h>
#include <dlfcn.h>
#include <errno.h>
#include <poll.h>
#include <pthread.h>
#include <stdio.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sys/socket.h>
#include <sys/stat.h>
#include <sys/un.h>
#include <time.h>
#include <unistd.h>

#define MAX_MESSAGES 256

static void remember_domain(void);
static void load_messages(void);

static char *names[MAX_MESSAGES];
static int count;

int RegisterWindowMessage(const char *name)
{
    int i;
    remember_domain();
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

#define WM_COPYDATA 0x004A
#define ERROR_INVALID_WINDOW_HANDLE 1400
#define ERROR_TIMEOUT 1460

typedef struct { intptr_t dwData; uint32_t cbData; void *lpData; } COPYDATASTRUCT;
/* One message between processes, then WM_COPYDATA's bytes; the answer is owned (as deliver returns)
   and the handler's result. */
typedef struct { int32_t post, msg, timeout; int64_t hwnd, wParam, lParam, dwData; int32_t cbData; } request;
typedef struct { int32_t owned; int64_t result; } answer;

/* Mono's embedding API, as the running program (mono) exports it. */
static struct {
    void *(*domain_get)(void);
    void *(*assembly_open)(void *, const char *);
    void *(*assembly_image)(void *);
    void *(*class_from_name)(void *, const char *, const char *);
    void *(*method_from_name)(void *, const char *, int);
    void *(*runtime_invoke)(void *, void *, void **, void **);
    void *(*object_unbox)(void *);
} mono;
static void *domain;          /* the program's application domain, seen in its first call here */
static void *deliver_method;  /* Messages.Deliver of User32.StandIn.dll, beside this library */
static char folder[64];
/* The message that the listener hands to Messages' thread (a thread of Mono's), and its answer. */
static pthread_mutex_t slot = PTHREAD_MUTEX_INITIALIZER;
static pthread_cond_t slot_changed = PTHREAD_COND_INITIALIZER;
static request handed;
static int taking, state; /* state: 0 free, 1 handed, 2 answered */
static answer answered;

static void remember_domain(void)
{
    if (mono.domain_get == NULL) {
        mono.domain_get = dlsym(RTLD_DEFAULT, "mono_domain_get");
        mono.assembly_open = dlsym(RTLD_DEFAULT, "mono_domain_assembly_open");
        mono.assembly_image = dlsym(RTLD_DEFAULT, "mono_assembly_get_image");
        mono.class_from_name = dlsym(RTLD_DEFAULT, "mono_class_from_name");
        mono.method_from_name = dlsym(RTLD_DEFAULT, "mono_class_get_method_from_name");
        mono.runtime_invoke = dlsym(RTLD_DEFAULT, "mono_runtime_invoke");
        mono.object_unbox = dlsym(RTLD_DEFAULT, "mono_object_unbox");
    }
    if (domain == NULL && mono.domain_get != NULL && mono.object_unbox != NULL && (domain = mono.domain_get()) != NULL)
        load_messages();
}

/* Loads Messages (User32.StandIn.dll, beside this library) into the program's domain and starts its
   thread, which takes the messages that the listener receives. */
static void load_messages(void)
{
    void *assembly, *messages, *exc = NULL;
    char path[4096], *slash;
    Dl_info self;
    if (dladdr((void *)load_messages, &self) && (slash = strrchr(strncpy(path, self.dli_fname, sizeof path - 32), '/')) != NULL) {
        strcpy(slash + 1, "User32.StandIn.dll");
        if ((assembly = mono.assembly_open(domain, path)) != NULL && (messages = mono.class_from_name(mono.assembly_image(assembly), "User32StandIn", "Messages")) != NULL) {
            deliver_method = mono.method_from_name(messages, "Deliver", 7);
            mono.runtime_invoke(mono.method_from_name(messages, "Listen", 0), NULL, NULL, &exc);
        }
    }
}

/* Hands the message to a window of this process (Messages.Deliver): 0 when no window of this
   process has that handle, 1 delivered (result set), 2 no answer in time. */
static int deliver(int post, intptr_t hwnd, int msg, intptr_t wParam, intptr_t lParam, int timeout, intptr_t *result)
{
    void *exc = NULL, *ret, *args[7] = { &hwnd, &msg, &wParam, &lParam, &post, &timeout, result };
    int outcome = 0;
    remember_domain();
    if (domain == NULL || mono.domain_get() == NULL)
        return 0;
    if (deliver_method != NULL && (ret = mono.runtime_invoke(deliver_method, NULL, args, &exc)) != NULL && exc == NULL)
        outcome = *(int *)mono.object_unbox(ret);
    return outcome;
}

static int read_all(int fd, void *buffer, size_t size, int timeout)
{
    size_t done = 0;
    ssize_t n;
    struct pollfd p = { fd, POLLIN, 0 };
    while (done < size) {
        n = poll(&p, 1, timeout);
        if (n < 0 && errno == EINTR)
            continue;
        if (n <= 0)
            return 0;
        if ((n = read(fd, (char *)buffer + done, size - done)) < 0 && errno == EINTR)
            continue;
        if (n <= 0)
            return 0;
        done += n;
    }
    return 1;
}

/* Each process's listener: it delivers each message whose window it owns and answers. */
static void *listen_for_messages(void *unused)
{
    int server = socket(AF_UNIX, SOCK_STREAM, 0), client;
    struct sockaddr_un address = { AF_UNIX };
    request rq;
    answer an;
    COPYDATASTRUCT *copy;
    snprintf(address.sun_path, sizeof address.sun_path, "%s/%d", folder, (int)getpid());
    unlink(address.sun_path);
    if (bind(server, (struct sockaddr *)&address, sizeof address) != 0 || listen(server, 8) != 0)
        return NULL;
    for (;;) {
        if ((client = accept(server, NULL, NULL)) < 0)
            continue;
        copy = NULL;
        memset(&an, 0, sizeof an);
        if (read_all(client, &rq, sizeof rq, -1)) {
            if (rq.msg == WM_COPYDATA && !rq.post) {
                copy = malloc(sizeof *copy + rq.cbData);
                copy->dwData = rq.dwData;
                copy->cbData = rq.cbData;
                copy->lpData = copy + 1;
                rq.lParam = (intptr_t)copy;
            }
            if (copy == NULL || read_all(client, copy + 1, rq.cbData, 5000)) {
                pthread_mutex_lock(&slot);
                if (taking) {
                    handed = rq;
                    state = 1;
                    pthread_cond_broadcast(&slot_changed);
                    while (state != 2)
                        pthread_cond_wait(&slot_changed, &slot);
                    an = answered;
                    state = 0;
                }
                pthread_mutex_unlock(&slot);
                if (an.owned == 2)
                    copy = NULL; /* the window may still read it */
            }
            send(client, &an, sizeof an, MSG_NOSIGNAL);
        }
        free(copy);
        close(client);
    }
    return NULL;
}

/* Messages' thread: waits a moment for the next message that the listener receives (a P/Invoke, so
   Mono's collector doesn't wait for it): 1 with the message, which it then answers, or 0. */
int NextMessage(int32_t *post, intptr_t *hwnd, int32_t *msg, intptr_t *wParam, intptr_t *lParam, int32_t *timeout)
{
    struct timespec until;
    clock_gettime(CLOCK_REALTIME, &until);
    until.tv_nsec += 200000000;
    if (until.tv_nsec >= 1000000000) {
        until.tv_sec++;
        until.tv_nsec -= 1000000000;
    }
    pthread_mutex_lock(&slot);
    taking = 1;
    while (state != 1)
        if (pthread_cond_timedwait(&slot_changed, &slot, &until) != 0) {
            pthread_mutex_unlock(&slot);
            return 0; /* none yet: back to Mono, which may be ending the program */
        }
    *post = handed.post;
    *hwnd = (intptr_t)handed.hwnd;
    *msg = handed.msg;
    *wParam = (intptr_t)handed.wParam;
    *lParam = (intptr_t)handed.lParam;
    *timeout = handed.timeout;
    pthread_mutex_unlock(&slot);
    return 1;
}

void AnswerMessage(int32_t owned, intptr_t result)
{
    pthread_mutex_lock(&slot);
    answered.owned = owned;
    answered.result = result;
    state = 2;
    pthread_cond_broadcast(&slot_changed);
    pthread_mutex_unlock(&slot);
}

static void forget_listener(void)
{
    char path[128];
    snprintf(path, sizeof path, "%s/%d", folder, (int)getpid());
    unlink(path);
}

__attribute__((constructor)) static void start_listener(void)
{
    pthread_t thread;
    const char *display = getenv("DISPLAY");
    char *c;
    snprintf(folder, sizeof folder, "/tmp/.user32-%s", display != NULL ? display : "none");
    for (c = folder + 5; *c; c++)
        if (*c == '/')
            *c = '_';
    mkdir(folder, 0777);
    if (pthread_create(&thread, NULL, listen_for_messages, NULL) == 0)
        pthread_detach(thread);
    atexit(forget_listener);
}

/* Sends or posts the message to its window, in this process or another: 1 delivered (result set),
   0 no such window (ERROR_INVALID_WINDOW_HANDLE), -1 no answer in time (ERROR_TIMEOUT). */
static int send_to_window(int post, void *hwnd, int msg, intptr_t wParam, intptr_t lParam, int timeout, intptr_t *result)
{
    request rq = { post, msg, timeout, (intptr_t)hwnd, wParam, lParam, 0, 0 };
    const COPYDATASTRUCT *data = NULL;
    struct sockaddr_un address = { AF_UNIX };
    struct dirent *entry;
    DIR *dir;
    answer an;
    int fd, outcome = 0;
    hwnd = (void *)(uintptr_t)(uint32_t)(uintptr_t)hwnd; /* an X window id; callers may pass an Int32 */
    rq.hwnd = (intptr_t)hwnd;
    *result = 0;
    switch (deliver(post, (intptr_t)hwnd, msg, wParam, lParam, timeout, result)) {
    case 1: return 1;
    case 2: return -1;
    }
    if (msg == WM_COPYDATA && !post && lParam != 0) {
        data = (const COPYDATASTRUCT *)lParam;
        rq.dwData = data->dwData;
        rq.cbData = data->cbData;
    }
    if ((dir = opendir(folder)) == NULL)
        return 0;
    while (outcome == 0 && (entry = readdir(dir)) != NULL) {
        /* This process's own listener takes only messages of threads that Mono doesn't know (the tray's). */
        if (entry->d_name[0] == '.' || (atoi(entry->d_name) == (int)getpid() && mono.domain_get != NULL && mono.domain_get() != NULL))
            continue;
        snprintf(address.sun_path, sizeof address.sun_path, "%s/%s", folder, entry->d_name);
        fd = socket(AF_UNIX, SOCK_STREAM, 0);
        if (connect(fd, (struct sockaddr *)&address, sizeof address) != 0) {
            if (errno == ECONNREFUSED)
                unlink(address.sun_path); /* its process is gone */
        } else if (send(fd, &rq, sizeof rq, MSG_NOSIGNAL) == sizeof rq && (data == NULL || send(fd, data->lpData, rq.cbData, MSG_NOSIGNAL) == (ssize_t)rq.cbData)) {
            if (!read_all(fd, &an, sizeof an, timeout < 0 ? -1 : timeout + 1000) || an.owned == 2)
                outcome = -1;
            else if (an.owned) {
                *result = (intptr_t)an.result;
                outcome = 1;
            }
        }
        close(fd);
    }
    closedir(dir);
    return outcome;
}

intptr_t SendMessage(void *hwnd, int msg, intptr_t wParam, intptr_t lParam)
{
    intptr_t result;
    errno = send_to_window(0, hwnd, msg, wParam, lParam, -1, &result) ? 0 : ERROR_INVALID_WINDOW_HANDLE;
    return result;
}

/* Part 047's messages to the windows of its workers and of its main process. */
intptr_t SendMessageTimeout(void *hwnd, int msg, intptr_t wParam, intptr_t lParam, unsigned flags, unsigned timeout, uintptr_t *result)
{
    intptr_t answer;
    int outcome = send_to_window(0, hwnd, msg, wParam, lParam, (int)timeout, &answer);
    errno = outcome == 1 ? 0 : outcome == 0 ? ERROR_INVALID_WINDOW_HANDLE : ERROR_TIMEOUT;
    if (result != NULL)
        *result = outcome == 1 ? (uintptr_t)answer : 0;
    return outcome == 1;
}

int PostMessage(void *hwnd, int msg, intptr_t wParam, intptr_t lParam)
{
    intptr_t result;
    int outcome = send_to_window(1, hwnd, msg, wParam, lParam, 5000, &result) == 1 && result;
    errno = outcome ? 0 : ERROR_INVALID_WINDOW_HANDLE;
    return outcome;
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
