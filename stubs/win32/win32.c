/*
 * Stand-in for user32.dll, kernel32.dll and the encoder program (Nicoliveenc),
 * so the panel's WindowController can run under Mono on Linux.
 *
 *   -DUSER32   libuser32.so:   window, message and menu calls
 *   -DKERNEL32 libkernel32.so: process handle and memory calls
 *   -DENCODER  Nicoliveenc:    the encoder, owning the windows and the memory
 *
 * The libraries forward every call to the encoder over a Unix stream socket
 * ($WIN32_STUB_SOCKET, default /tmp/win32-stub.sock), one connection per call.
 * Strings are UTF-8. On failure the libraries set errno, which Mono reports as
 * the Win32 last error.
 */
#include <errno.h>
#include <signal.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sys/socket.h>
#include <sys/time.h>
#include <sys/un.h>
#include <unistd.h>

#define MAXDATA (1 << 24)          /* largest block or transfer */
#define MENU_BASE 0x100            /* hmenu = MENU_BASE + menu number */
#define TREE_BASE 0x7f0080000200LL /* htreeitem = TREE_BASE + node number, above 4 GB as on 64-bit */
#define PROC_HANDLE 0x300          /* the one process handle */

enum { ERROR_INVALID_HANDLE = 6, ERROR_NOT_ENOUGH_MEMORY = 8, ERROR_INVALID_PARAMETER = 87,
       ERROR_PARTIAL_COPY = 299, ERROR_INVALID_ADDRESS = 487, ERROR_INVALID_WINDOW_HANDLE = 1400,
       ERROR_INVALID_MENU_HANDLE = 1401, ERROR_MENU_ITEM_NOT_FOUND = 1456 };

/* Operations: window ones first, process-handle ones last. */
enum { OP_SEND = 1, OP_POST, OP_PID, OP_GETMENU, OP_WININFO, OP_FIND, OP_MENUCOUNT,
       OP_MENUITEM, OP_OPEN, OP_CLOSE, OP_ALLOC, OP_FREE, OP_READ, OP_WRITE };

/* Request: op, message, three arguments, then len bytes of data. */
struct req { uint32_t op, msg; int64_t a[3], len; };
/* Response: return value, error code (0 = none), then len bytes of data. */
struct rsp { int64_t ret; int32_t err; uint32_t len; };

static const char *sock_path(void)
{
    const char *p = getenv("WIN32_STUB_SOCKET");
    return p && *p ? p : "/tmp/win32-stub.sock";
}

/* Send or receive exactly n bytes; 0 on success. */
static int io(int fd, void *b, size_t n, int wr)
{
    while (n) {
        ssize_t k = wr ? send(fd, b, n, MSG_NOSIGNAL) : recv(fd, b, n, 0);
        if (k < 0 && errno == EINTR)
            continue;
        if (k <= 0)
            return -1;
        b = (char *)b + k;
        n -= k;
    }
    return 0;
}

#ifdef ENCODER

enum { WM_COMMAND = 0x111, BM_CLICK = 0xF5,
       TCM_GETITEMCOUNT = 0x1304, TCM_GETCURFOCUS = 0x132F, TCM_SETCURFOCUS = 0x1330,
       TCM_GETITEMW = 0x133C, TCM_SETITEMW = 0x133D,
       TVM_EXPAND = 0x1102, TVM_GETNEXTITEM = 0x110A, TVM_SELECTITEM = 0x110B,
       TVM_GETITEMSTATE = 0x1127, TVM_GETITEMW = 0x113E, TVM_SETITEMW = 0x113F,
       TVGN_ROOT = 0, TVGN_NEXT = 1, TVGN_PARENT = 3, TVGN_CHILD = 4, TVGN_FIRSTVISIBLE = 5,
       TVGN_CARET = 9, TVIS_SELECTED = 0x02, TVIS_EXPANDED = 0x20, TVIS_EXPANDEDONCE = 0x40 };

/* TCITEMW and TVITEMW (64-bit layout); they live in blocks of encoder memory. */
typedef struct { uint32_t mask, dwState, dwStateMask; int64_t pszText;
                 int32_t cchTextMax, iImage; int64_t lParam; } TCITEMW;
typedef struct { uint32_t mask; int64_t hItem; uint32_t state, stateMask; int64_t pszText;
                 int32_t cchTextMax, iImage, iSelectedImage, cChildren; int64_t lParam; } TVITEMW;

/* Windows; hwnd = index + 1, rects in screen coordinates; main adds the buttons. */
static struct win { int parent; char cls[24], text[32]; int32_t rc[4]; } wins[17] = {
    {0, "#32770", "Niconico Live Encoder", {100, 100, 740, 580}},
    {1, "SysTabControl32", "", {113, 155, 513, 179}},
    {1, "SysTreeView32", "", {113, 185, 313, 565}},
    {1, "#32770", "XSplit Broadcaster #1", {323, 185, 727, 565}},
    {4, "#32770", "", {323, 185, 727, 565}},
};
#define NWIN (int)(sizeof wins / sizeof *wins)

/* Menu items; menu 1 is the menu bar, menu 2 the File submenu. */
static const struct { int menu; const char *text; unsigned id; int sub; } items[] = {
    {1, "ファイル(&F)", 0, 2}, {1, "ヘルプ(&H)", 201, 0},
    {2, "開く", 101, 0}, {2, "終了", 102, 0},
};
#define NITEMS (int)(sizeof items / sizeof *items)

static char tabs[3][256] = {"Tab 1", "Tab 2", "Tab 3"};
static int tabfocus;

/* Tree nodes; node number = index + 1, parent 0 = root. */
static struct node { int parent; unsigned state; char text[256]; } nodes[] = {
    {0, 0, "Root 1"}, {1, 0, "Child 1"}, {1, 0, "Child 2"}, {0, 0, "Root 2"},
};
#define NNODES (int)(sizeof nodes / sizeof *nodes)
static int selnode, firstvis;

/* Blocks from VirtualAllocEx; their data addresses are handed out. */
static struct blk { struct blk *next; size_t n; char d[]; } *blocks;
static int nopen;                 /* OpenProcess calls not yet closed */
static struct req posted;         /* one request per connection: at most one post */
static const char *path;

static struct win *win(int64_t h) { return h > 0 && h <= NWIN ? &wins[h - 1] : NULL; }
static int menu(int64_t h) { return h > MENU_BASE && h <= MENU_BASE + 2 ? (int)(h - MENU_BASE) : 0; }
static int node(int64_t h) { return h > TREE_BASE && h <= TREE_BASE + NNODES ? (int)(h - TREE_BASE) : 0; }
static int64_t hitem(int n) { return n ? TREE_BASE + n : 0; }

/* Bytes from address p to the end of its block; 0 if p is in no block. */
static size_t span(int64_t p)
{
    for (struct blk *b = blocks; b; b = b->next)
        if (p >= (int64_t)b->d && p < (int64_t)(b->d + b->n))
            return (size_t)((int64_t)(b->d + b->n) - p);
    return 0;
}

static void *mem(int64_t p, size_t n) { size_t s = span(p); return s && s >= n ? (void *)p : NULL; }

/* Copy s to encoder memory p, at most max bytes including the NUL. */
static int puttext(int64_t p, int max, const char *s)
{
    size_t room = span(p), n = strlen(s);
    if (max <= 0 || !room)
        return 0;
    if (room > (size_t)max)
        room = max;
    if (n > room - 1)
        n = room - 1;
    memcpy((char *)p, s, n);
    ((char *)p)[n] = 0;
    return 1;
}

/* Copy the text at encoder memory p (at most max bytes) to dst. */
static int taketext(char *dst, size_t size, int64_t p, int max)
{
    size_t room = span(p), n;
    if (max <= 0 || !room)
        return 0;
    n = strnlen((char *)p, room < (size_t)max ? room : (size_t)max);
    if (n > size - 1)
        n = size - 1;
    memcpy(dst, (char *)p, n);
    dst[n] = 0;
    return 1;
}

/* Index of an item of menu m: the n-th one, or the one (also in submenus) with id n. */
static int menuitem(int m, unsigned n, int bypos)
{
    for (int i = 0, j; i < NITEMS; i++) {
        if (items[i].menu != m)
            continue;
        if (bypos ? n-- == 0 : items[i].id == n)
            return i;
        if (!bypos && items[i].sub && (j = menuitem(items[i].sub, n, 0)) >= 0)
            return j;
    }
    return -1;
}

/* First node after node n whose parent is p; 0 if none. */
static int nextnode(int n, int p)
{
    for (int i = n; i < NNODES; i++)
        if (nodes[i].parent == p)
            return i + 1;
    return 0;
}

static int64_t tab(unsigned msg, int64_t wp, int64_t lp)
{
    TCITEMW *t = mem(lp, sizeof *t);
    int ok = wp >= 0 && wp < 3;
    switch (msg) {
    case TCM_GETITEMCOUNT: return 3;
    case TCM_GETCURFOCUS: return tabfocus;
    case TCM_SETCURFOCUS:
        if (ok)
            tabfocus = (int)wp;
        return 0;
    }
    if (!ok || !t || (msg != TCM_GETITEMW && msg != TCM_SETITEMW))
        return 0;
    if (!(t->mask & 1))   /* TCIF_TEXT */
        return 1;
    return msg == TCM_GETITEMW ? puttext(t->pszText, t->cchTextMax, tabs[wp])
                               : taketext(tabs[wp], sizeof tabs[wp], t->pszText, t->cchTextMax);
}

static int64_t tree(unsigned msg, int64_t wp, int64_t lp)
{
    TVITEMW *t = NULL;
    struct node *d;
    int n = node(lp);
    switch (msg) {
    case TVM_GETNEXTITEM:
        switch (wp) {
        case TVGN_ROOT: return hitem(nextnode(0, 0));
        case TVGN_NEXT: return n ? hitem(nextnode(n, nodes[n - 1].parent)) : 0;
        case TVGN_PARENT: return n ? hitem(nodes[n - 1].parent) : 0;
        case TVGN_CHILD: return n ? hitem(nextnode(0, n)) : 0;
        case TVGN_FIRSTVISIBLE: return hitem(firstvis);
        case TVGN_CARET: return hitem(selnode);
        }
        return 0;
    case TVM_GETITEMSTATE:
        return (n = node(wp)) ? nodes[n - 1].state & (uint32_t)lp : 0;
    case TVM_EXPAND:
        if (!n || (wp != 1 && wp != 2))
            return 0;
        if (wp == 1)
            nodes[n - 1].state &= ~TVIS_EXPANDED;
        else
            nodes[n - 1].state |= TVIS_EXPANDED | TVIS_EXPANDEDONCE;
        return 1;
    case TVM_SELECTITEM:
        if (lp && !n)
            return 0;
        if (wp == TVGN_FIRSTVISIBLE && n) {
            firstvis = n;
            return 1;
        }
        if (wp != TVGN_CARET)
            return 0;
        if (selnode)
            nodes[selnode - 1].state &= ~TVIS_SELECTED;
        if ((selnode = n))
            nodes[n - 1].state |= TVIS_SELECTED;
        return 1;
    case TVM_GETITEMW:
    case TVM_SETITEMW:
        if (!(t = mem(lp, sizeof *t)) || !(n = node(t->hItem)))
            return 0;
        d = &nodes[n - 1];
        if (msg == TVM_SETITEMW && (t->mask & 8))   /* TVIF_STATE */
            d->state = (d->state & ~t->stateMask) | (t->state & t->stateMask);
        if (msg == TVM_GETITEMW && (t->mask & 8))
            t->state = d->state & t->stateMask;
        if (!(t->mask & 1))                         /* TVIF_TEXT */
            return 1;
        return msg == TVM_GETITEMW ? puttext(t->pszText, t->cchTextMax, d->text)
                                   : taketext(d->text, sizeof d->text, t->pszText, t->cchTextMax);
    }
    return 0;
}

/* Handle a message to window h (valid). */
static int64_t message(int64_t h, unsigned msg, int64_t wp, int64_t lp)
{
    struct win *w = win(h);
    int i;
    if (msg == BM_CLICK && !strcmp(w->cls, "Button"))
        printf("on air: %s\n", w->text);
    else if (msg == WM_COMMAND && h == 1 && (i = menuitem(1, wp & 0xFFFF, 0)) >= 0 &&
             !items[i].sub)
        printf("command: %u %s\n", items[i].id, items[i].text);
    else if (!strcmp(w->cls, "SysTabControl32"))
        return tab(msg, wp, lp);
    else if (!strcmp(w->cls, "SysTreeView32"))
        return tree(msg, wp, lp);
    return 0;
}

/* Child of parent after `after` matching class and text (NULL = any). */
static int64_t find(int64_t parent, int64_t after, const char *cls, const char *text)
{
    if ((parent && !win(parent)) || (after && (!win(after) || wins[after - 1].parent != parent)))
        return 0;
    for (int i = (int)after; i < NWIN; i++)
        if (wins[i].parent == parent && (!cls || !strcasecmp(wins[i].cls, cls)) &&
            (!text || !strcasecmp(wins[i].text, text)))
            return i + 1;
    return 0;
}

#define FAIL(e) do { r->ret = 0; r->err = (e); return NULL; } while (0)

/* Serve one request; returns the response data (r->len bytes). */
static const void *handle(struct req *q, char *in, struct rsp *r)
{
    static union { int64_t q[2]; int32_t rc[9]; char c[512]; } out;
    int64_t *a = q->a;
    struct win *w = win(a[0]);
    int m = menu(a[0]), i;
    struct blk *b, **pb;

    if (q->op <= OP_WININFO && !w)
        FAIL(ERROR_INVALID_WINDOW_HANDLE);
    if (q->op >= OP_CLOSE && (a[0] != PROC_HANDLE || !nopen))
        FAIL(ERROR_INVALID_HANDLE);
    r->ret = 1;
    switch (q->op) {
    case OP_SEND:
        r->ret = message(a[0], q->msg, a[1], a[2]);
        return NULL;
    case OP_POST:
        posted = *q;
        return NULL;
    case OP_PID:
        r->ret = getpid();
        return NULL;
    case OP_GETMENU:
        r->ret = a[0] == 1 ? MENU_BASE + 1 : 0;
        return NULL;
    case OP_WININFO:   /* window rect, client rect, style */
        memcpy(out.rc, w->rc, 16);
        memcpy(out.rc + 4, w->rc, 16);
        if (!w->parent)    /* border 3, caption and menu bar 42 */
            out.rc[4] += 3, out.rc[5] += 45, out.rc[6] -= 3, out.rc[7] -= 3;
        out.rc[8] = 0x10000000 | (w->parent ? 0x40000000 : 0);   /* WS_VISIBLE, WS_CHILD */
        r->len = sizeof out.rc;
        return &out;
    case OP_FIND:
        r->ret = find(a[0], a[1], a[2] & 1 ? in : NULL, a[2] & 2 ? in + strlen(in) + 1 : NULL);
        return NULL;
    case OP_MENUCOUNT:
        if (!m)
            FAIL(ERROR_INVALID_MENU_HANDLE);
        for (r->ret = i = 0; i < NITEMS; i++)
            r->ret += items[i].menu == m;
        return NULL;
    case OP_MENUITEM:
        if (!m || (i = menuitem(m, (unsigned)a[1], a[2] != 0)) < 0)
            FAIL(m ? ERROR_MENU_ITEM_NOT_FOUND : ERROR_INVALID_MENU_HANDLE);
        out.q[0] = items[i].id;   /* id, submenu, text without NUL */
        out.q[1] = items[i].sub ? MENU_BASE + items[i].sub : 0;
        strcpy(out.c + 16, items[i].text);
        r->len = 16 + strlen(items[i].text);
        return &out;
    case OP_OPEN:
        if (a[0] != getpid())
            FAIL(ERROR_INVALID_PARAMETER);
        nopen++;
        r->ret = PROC_HANDLE;
        return NULL;
    case OP_CLOSE:
        nopen--;
        return NULL;
    case OP_ALLOC:
        if (a[1] <= 0 || a[1] > MAXDATA)
            FAIL(ERROR_INVALID_PARAMETER);
        if (!(b = calloc(1, sizeof *b + a[1])))
            FAIL(ERROR_NOT_ENOUGH_MEMORY);
        b->n = a[1];
        b->next = blocks;
        blocks = b;
        r->ret = (int64_t)b->d;
        return NULL;
    case OP_FREE:
        for (pb = &blocks; *pb && (int64_t)(*pb)->d != a[1]; pb = &(*pb)->next)
            ;
        if (!(b = *pb))
            FAIL(ERROR_INVALID_ADDRESS);
        *pb = b->next;
        free(b);
        return NULL;
    case OP_READ:
        if (a[2] < 0 || a[2] > MAXDATA || !mem(a[1], a[2]))
            FAIL(ERROR_PARTIAL_COPY);
        r->len = a[2];
        return (void *)a[1];
    case OP_WRITE:
        if (!mem(a[1], q->len))
            FAIL(ERROR_PARTIAL_COPY);
        memcpy((void *)a[1], in, q->len);
        return NULL;
    }
    FAIL(ERROR_INVALID_PARAMETER);
}

static void quit(int sig)
{
    (void)sig;
    unlink(path);
    _exit(0);
}

int main(void)
{
    struct sockaddr_un sa = {.sun_family = AF_UNIX};
    struct timeval tv = {5, 0};
    int s = socket(AF_UNIX, SOCK_STREAM, 0);

    setvbuf(stdout, NULL, _IOLBF, 0);
    path = sock_path();
    for (int i = 0; i < 12; i++) {   /* twelve scene buttons in a 3 x 4 grid */
        struct win *w = &wins[5 + i];
        int x = 333 + i % 3 * 130, y = 195 + i / 3 * 40;
        w->parent = 5;
        strcpy(w->cls, "Button");
        snprintf(w->text, sizeof w->text, "Scene %d", i + 1);
        w->rc[0] = x, w->rc[1] = y, w->rc[2] = x + 120, w->rc[3] = y + 30;
    }
    if (s < 0 || strlen(path) >= sizeof sa.sun_path) {
        fprintf(stderr, "Nicoliveenc: bad socket path %s\n", path);
        return 1;
    }
    strcpy(sa.sun_path, path);
    signal(SIGTERM, quit);
    signal(SIGINT, quit);
    unlink(path);
    if (bind(s, (struct sockaddr *)&sa, sizeof sa) || listen(s, 16)) {
        perror("Nicoliveenc");
        return 1;
    }
    puts("ready");
    for (;;) {
        struct req q;
        struct rsp r = {0};
        const void *out = NULL;
        char *in = NULL;
        int c = accept(s, NULL, NULL);
        if (c < 0)
            continue;
        setsockopt(c, SOL_SOCKET, SO_RCVTIMEO, &tv, sizeof tv);
        posted.op = 0;
        /* two spare NULs keep string parsing inside the buffer */
        if (!io(c, &q, sizeof q, 0) && q.len >= 0 && q.len <= MAXDATA &&
            (in = calloc(1, q.len + 2)) && !io(c, in, q.len, 0)) {
            out = handle(&q, in, &r);
            if (!io(c, &r, sizeof r, 1))
                io(c, (void *)out, r.len, 1);
        }
        free(in);
        close(c);
        if (posted.op)
            message(posted.a[0], posted.msg, posted.a[1], posted.a[2]);
    }
}

#else /* the libraries */

#define API __attribute__((visibility("default")))

/* Forward one call. *olen holds the room in out, then the reply's length.
   Returns the reply's value; 0 with errno = fail if the encoder can't be reached. */
static int64_t call(struct req *q, const void *in, void *out, uint32_t *olen, int fail)
{
    struct sockaddr_un sa = {.sun_family = AF_UNIX};
    const char *p = sock_path();
    struct rsp r;
    int fd = socket(AF_UNIX, SOCK_STREAM | SOCK_CLOEXEC, 0), ok = 0;
    if (fd >= 0 && strlen(p) < sizeof sa.sun_path) {
        strcpy(sa.sun_path, p);
        ok = !connect(fd, (struct sockaddr *)&sa, sizeof sa) && !io(fd, q, sizeof *q, 1) &&
             !io(fd, (void *)in, q->len, 1) && !io(fd, &r, sizeof r, 0) &&
             r.len <= (olen ? *olen : 0) && !io(fd, out, r.len, 0);
    }
    if (fd >= 0)
        close(fd);
    if (!ok)
        return errno = fail, 0;
    if (olen)
        *olen = r.len;
    if (r.err)
        errno = r.err;
    return r.ret;
}

#ifdef USER32

/* MENUITEMINFOW and WINDOWINFO (64-bit layout), in the caller's memory. */
typedef struct { uint32_t cbSize, fMask, fType, fState, wID;
                 intptr_t hSubMenu, hbmpChecked, hbmpUnchecked; uintptr_t dwItemData;
                 char *dwTypeData; uint32_t cch; intptr_t hbmpItem; } MENUITEMINFOW;
typedef struct { uint32_t cbSize; int32_t rcWindow[4], rcClient[4];
                 uint32_t dwStyle, dwExStyle, dwWindowStatus, cxWindowBorders, cyWindowBorders;
                 uint16_t atomWindowType, wCreatorVersion; } WINDOWINFO;

API intptr_t FindWindowEx(intptr_t parent, intptr_t after, const char *cls, const char *text)
{
    char in[1024];
    int n = snprintf(in, sizeof in, "%s%c%s", cls ? cls : "", 0, text ? text : "");
    struct req q = {OP_FIND, 0, {parent, after, (cls != NULL) | (text != NULL) << 1}, n + 1};
    return n >= 0 && n < (int)sizeof in ? call(&q, in, NULL, NULL, ERROR_INVALID_WINDOW_HANDLE) : 0;
}

API intptr_t SendMessage(intptr_t hwnd, unsigned msg, intptr_t wp, intptr_t lp)
{
    struct req q = {OP_SEND, msg, {hwnd, wp, lp}, 0};
    return call(&q, NULL, NULL, NULL, ERROR_INVALID_WINDOW_HANDLE);
}

API int PostMessage(intptr_t hwnd, unsigned msg, intptr_t wp, intptr_t lp)
{
    struct req q = {OP_POST, msg, {hwnd, wp, lp}, 0};
    return call(&q, NULL, NULL, NULL, ERROR_INVALID_WINDOW_HANDLE) != 0;
}

API int GetWindowThreadProcessId(intptr_t hwnd, int *pid)
{
    struct req q = {OP_PID, 0, {hwnd}, 0};
    int r = (int)call(&q, NULL, NULL, NULL, ERROR_INVALID_WINDOW_HANDLE);
    if (pid)
        *pid = r;
    return r;   /* the thread id is the pid */
}

API intptr_t GetMenu(intptr_t hwnd)
{
    struct req q = {OP_GETMENU, 0, {hwnd}, 0};
    return call(&q, NULL, NULL, NULL, ERROR_INVALID_WINDOW_HANDLE);
}

API int GetMenuItemCount(intptr_t hmenu)
{
    struct req q = {OP_MENUCOUNT, 0, {hmenu}, 0};
    int r = (int)call(&q, NULL, NULL, NULL, ERROR_INVALID_MENU_HANDLE);
    return r > 0 ? r : -1;   /* every menu here has items */
}

API int GetMenuItemInfo(intptr_t hmenu, unsigned item, int bypos, MENUITEMINFOW *mii)
{
    struct req q = {OP_MENUITEM, 0, {hmenu, item, bypos}, 0};
    struct { int64_t id, sub; char text[496]; } d;   /* id, submenu, text (no NUL) */
    uint32_t n = sizeof d, len;
    if (!mii || !call(&q, NULL, &d, &n, ERROR_INVALID_MENU_HANDLE) || n < 16)
        return 0;
    len = n - 16;
    if (mii->fMask & 0x100)   /* MIIM_FTYPE: MFT_STRING */
        mii->fType = 0;
    if (mii->fMask & 1)       /* MIIM_STATE: enabled, unchecked */
        mii->fState = 0;
    if (mii->fMask & 2)
        mii->wID = (uint32_t)d.id;
    if (mii->fMask & 4)
        mii->hSubMenu = d.sub;
    if (mii->fMask & 0x20)
        mii->dwItemData = 0;
    if ((mii->fMask & 0x40) && mii->dwTypeData && mii->cch) {
        if (len > mii->cch - 1)
            len = mii->cch - 1;
        memcpy(mii->dwTypeData, d.text, len);
        mii->dwTypeData[len] = 0;
        mii->cch = len;
    } else if (mii->fMask & 0x40) {
        mii->cch = len;
    }
    return 1;
}

API int GetWindowInfo(intptr_t hwnd, WINDOWINFO *wi)
{
    struct req q = {OP_WININFO, 0, {hwnd}, 0};
    int32_t v[9];
    uint32_t n = sizeof v;
    if (!wi || !call(&q, NULL, v, &n, ERROR_INVALID_WINDOW_HANDLE) || n != sizeof v)
        return 0;
    memcpy(wi->rcWindow, v, 16);
    memcpy(wi->rcClient, v + 4, 16);
    wi->dwStyle = v[8];
    wi->dwExStyle = wi->dwWindowStatus = 0;
    wi->cxWindowBorders = v[4] - v[0];
    wi->cyWindowBorders = v[3] - v[7];
    wi->atomWindowType = wi->wCreatorVersion = 0;
    return 1;
}

#endif /* USER32 */

#ifdef KERNEL32

API intptr_t OpenProcess(unsigned access, int inherit, int pid)
{
    struct req q = {OP_OPEN, 0, {pid}, 0};
    (void)access, (void)inherit;
    return call(&q, NULL, NULL, NULL, ERROR_INVALID_PARAMETER);
}

API int CloseHandle(intptr_t h)
{
    struct req q = {OP_CLOSE, 0, {h}, 0};
    return call(&q, NULL, NULL, NULL, ERROR_INVALID_HANDLE) != 0;
}

API intptr_t VirtualAllocEx(intptr_t hp, intptr_t addr, intptr_t size, unsigned type, unsigned protect)
{
    struct req q = {OP_ALLOC, 0, {hp, size}, 0};
    (void)addr, (void)type, (void)protect;
    return call(&q, NULL, NULL, NULL, ERROR_INVALID_HANDLE);
}

API int VirtualFreeEx(intptr_t hp, intptr_t addr, intptr_t size, unsigned type)
{
    struct req q = {OP_FREE, 0, {hp, addr}, 0};
    (void)size, (void)type;
    return call(&q, NULL, NULL, NULL, ERROR_INVALID_HANDLE) != 0;
}

API int ReadProcessMemory(intptr_t hp, intptr_t base, void *buf, intptr_t size, intptr_t *done)
{
    struct req q = {OP_READ, 0, {hp, base, size}, 0};
    uint32_t n = size > 0 && size <= MAXDATA && buf ? (uint32_t)size : 0;
    int ok = call(&q, NULL, buf, &n, ERROR_INVALID_HANDLE) && n == size;
    if (done)
        *done = ok ? size : 0;
    return ok;
}

API int WriteProcessMemory(intptr_t hp, intptr_t base, const void *buf, intptr_t size, intptr_t *done)
{
    struct req q = {OP_WRITE, 0, {hp, base}, size};
    int ok = size >= 0 && size <= MAXDATA && (buf || !size) &&
             call(&q, buf, NULL, NULL, ERROR_INVALID_HANDLE);
    if (done)
        *done = ok ? size : 0;
    return ok;
}

#endif /* KERNEL32 */
#endif /* ENCODER */
