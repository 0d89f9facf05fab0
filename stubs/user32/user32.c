/* Stand-in for Windows' user32.dll: only the functions swCADFunc calls (SetWindowLong from the
 * properties form; SetWindowsHookExW, CallNextHookEx and UnhookWindowsHookEx from the keyboard hook)
 * plus keybd_event, which presses a key by calling the installed keyboard hooks as Windows would.
 * Built as libuser32.so beside the assemblies, where Mono finds it for "user32".
 * A thread hook (thread id <> 0) is kept for the thread that installs it; id 0 hooks every thread. */
#include <pthread.h>
#include <stdint.h>
#include <stdlib.h>

typedef intptr_t (*HOOKPROC)(int code, uintptr_t wParam, intptr_t lParam);

typedef struct hook {
    int id;
    HOOKPROC proc;
    int anyThread;
    pthread_t thread;
    struct hook *next;
} hook;

static hook *hooks; /* newest first: Windows calls the last installed hook first */
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;

static int applies(const hook *h, int id) {
    return h->id == id && (h->anyThread || pthread_equal(h->thread, pthread_self()));
}

void *SetWindowsHookExW(int idHook, HOOKPROC lpfn, void *hmod, uint32_t dwThreadId) {
    (void)hmod;
    if (!lpfn) return NULL;
    hook *h = calloc(1, sizeof(hook));
    if (!h) return NULL;
    h->id = idHook;
    h->proc = lpfn;
    h->anyThread = dwThreadId == 0;
    h->thread = pthread_self();
    pthread_mutex_lock(&lock);
    h->next = hooks;
    hooks = h;
    pthread_mutex_unlock(&lock);
    return h;
}

int UnhookWindowsHookEx(void *hhk) {
    pthread_mutex_lock(&lock);
    for (hook **p = &hooks; *p; p = &(*p)->next) {
        if (*p == hhk) {
            *p = ((hook *)hhk)->next;
            pthread_mutex_unlock(&lock);
            free(hhk);
            return 1;
        }
    }
    pthread_mutex_unlock(&lock);
    return 0;
}

/* Passes the call to the next hook of the same kind after hhk; 0 when the chain ends. */
intptr_t CallNextHookEx(void *hhk, int nCode, uintptr_t wParam, intptr_t lParam) {
    HOOKPROC next = NULL;
    pthread_mutex_lock(&lock);
    hook *h = hooks;
    while (h && h != hhk) h = h->next;
    if (h) {
        int id = h->id;
        for (h = h->next; h && !applies(h, id); h = h->next) {}
        if (h) next = h->proc;
    }
    pthread_mutex_unlock(&lock);
    return next ? next(nCode, wParam, lParam) : 0;
}

#define WH_KEYBOARD 2
#define KEYEVENTF_EXTENDEDKEY 1
#define KEYEVENTF_KEYUP 2

/* lParam as a keyboard hook receives it: repeat count 1, scan code, extended bit, and for a
 * key release the previous-state and transition bits. */
void keybd_event(uint8_t bVk, uint8_t bScan, uint32_t dwFlags, uintptr_t dwExtraInfo) {
    (void)dwExtraInfo;
    uint32_t lp = 1u | ((uint32_t)bScan << 16);
    if (dwFlags & KEYEVENTF_EXTENDEDKEY) lp |= 1u << 24;
    if (dwFlags & KEYEVENTF_KEYUP) lp |= (1u << 30) | (1u << 31);
    HOOKPROC first = NULL;
    pthread_mutex_lock(&lock);
    for (hook *h = hooks; h; h = h->next)
        if (applies(h, WH_KEYBOARD)) { first = h->proc; break; }
    pthread_mutex_unlock(&lock);
    if (first) first(0 /* HC_ACTION */, bVk, (intptr_t)lp);
}

/* Window longs are kept per window and index; returns the previous value, as Windows does. */
typedef struct wlong { int32_t hwnd, index, value; struct wlong *next; } wlong;
static wlong *longs;

int32_t SetWindowLong(int32_t hWnd, int32_t nIndex, int32_t dwNewLong) {
    pthread_mutex_lock(&lock);
    wlong *w = longs;
    while (w && !(w->hwnd == hWnd && w->index == nIndex)) w = w->next;
    if (!w && (w = calloc(1, sizeof(wlong)))) {
        w->hwnd = hWnd;
        w->index = nIndex;
        w->next = longs;
        longs = w;
    }
    int32_t old = 0;
    if (w) { old = w->value; w->value = dwNewLong; }
    pthread_mutex_unlock(&lock);
    return old;
}
