/*
 * Stand-in for the native AHid USB HID library (AHid.dll) and for the FensaNix roof controller behind
 * it, both of which the program (Form1) and the Dome driver call. The controller is a text file that
 * every process shares, named by the environment variable AHID_DEVICE (default ~/.ahid-device); no
 * file means no controller plugged in. One key=value a line:
 *   attached  1/0, the controller plugged in or pulled out (a change posts WM_DEVICECHANGE)
 *   roof      closed, open or moving (written here)
 *   inputs    four 0/1 digits, the live switch inputs answered to 'H'
 *   config    four 0/1 digits, the stored switch configuration answered to 'D', written by 'E'
 *   relays    three 0/1 digits, relays 3, 4 and 5, written by '2' and '4'
 *   manual    1 while the roof is moved by hand at the controller (a change sends 0x4B or 0x4C)
 *   travel    the roof's full travel in milliseconds (100 progress pulses)
 * Input reports wait in a queue for AHid_Read, and each one posts AHID_DATARECEIVED to the window the
 * pipe was registered under. No licence key is valid: AHid_Init answers AHID_LICENSE_ERROR to all.
 */
#include <X11/Xlib.h>
#include <pthread.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>
#include <unistd.h>

#define AHID_OK 0
#define AHID_DEVICE_ATTACHED 1
#define AHID_DEVICE_REMOVED 2
#define AHID_NOT_LISTED 3
#define AHID_IO_ERROR 4
#define AHID_LICENSE_ERROR 6
#define AHID_WRONG_PARAMETER 8

#define WM_DEVICECHANGE 0x219
#define AHID_DATARECEIVED 0x465
#define DBT_DEVICEARRIVAL 0x8000
#define DBT_DEVICEREMOVECOMPLETE 0x8004

#define VENDOR_ID 0x04D8
#define PRODUCT_ID 0xF53B
#define REPORT_SIZE 8
#define REP_TYPE_INT_IN 0
#define PIPES 16
#define QUEUE 4096
#define PULSES 100

typedef struct {
    char attached[2], roof[8], inputs[5], config[5], relays[4], manual[2];
    long travel;
    int present;
} controller;

typedef struct {
    int used, type;
    unsigned int vid, pid;
    unsigned long window;
    unsigned char reports[QUEUE][REPORT_SIZE];
    int head, count;
} pipe_slot;

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static pipe_slot pipes[PIPES];
static Display *display;
static Atom post_atom;
static unsigned long init_window;
static int watching;
/* What a device change's lParam points to, as Windows passes it: the DEV_BROADCAST_HDR of the device
 * (size, DBT_DEVTYP_DEVICEINTERFACE, reserved). */
static const uint32_t broadcast[3] = {sizeof broadcast, 5, 0};

/* The roof move that this process commanded, run by the watcher thread. */
static struct {
    int active, opening, sent;
    unsigned char cmd;
    double start;
} move;

static double now_ms(void)
{
    struct timespec t;
    clock_gettime(CLOCK_MONOTONIC, &t);
    return t.tv_sec * 1000.0 + t.tv_nsec / 1e6;
}

static const char *state_path(void)
{
    static char path[4096];
    const char *named = getenv("AHID_DEVICE");
    if (named && *named)
        return named;
    snprintf(path, sizeof path, "%s/.ahid-device", getenv("HOME") ? getenv("HOME") : ".");
    return path;
}

static void field(char *to, size_t size, const char *value)
{
    snprintf(to, size, "%s", value);
}

static controller read_state(void)
{
    controller c = {"1", "closed", "0000", "0000", "000", "0", 3000, 0};
    char line[256];
    FILE *f = fopen(state_path(), "r");
    if (!f)
        return c;
    while (fgets(line, sizeof line, f)) {
        char *value = strchr(line, '=');
        if (!value)
            continue;
        *value++ = 0;
        value[strcspn(value, " \t\r\n")] = 0;
        if (!strcmp(line, "attached")) field(c.attached, sizeof c.attached, value);
        else if (!strcmp(line, "roof")) field(c.roof, sizeof c.roof, value);
        else if (!strcmp(line, "inputs")) field(c.inputs, sizeof c.inputs, value);
        else if (!strcmp(line, "config")) field(c.config, sizeof c.config, value);
        else if (!strcmp(line, "relays")) field(c.relays, sizeof c.relays, value);
        else if (!strcmp(line, "manual")) field(c.manual, sizeof c.manual, value);
        else if (!strcmp(line, "travel")) c.travel = atol(value);
    }
    fclose(f);
    c.present = strcmp(c.attached, "0") != 0;
    return c;
}

/* Writes a new file and renames it over the old, so that no reader sees it half written. */
static void write_state(const controller *c)
{
    char temp[4200];
    snprintf(temp, sizeof temp, "%s.new", state_path());
    FILE *f = fopen(temp, "w");
    if (!f)
        return;
    fprintf(f, "attached=%s\nroof=%s\ninputs=%s\nconfig=%s\nrelays=%s\nmanual=%s\ntravel=%ld\n",
            c->attached, c->roof, c->inputs, c->config, c->relays, c->manual, c->travel);
    fclose(f);
    rename(temp, state_path());
}

/* A digit of a 0/1 string, as the byte the controller sends. */
static unsigned char bit(const char *digits, int i)
{
    return (int)strlen(digits) > i && digits[i] == '1';
}

static int ignore_error(Display *d, XErrorEvent *e)
{
    (void)d;
    (void)e;
    return 0;
}

/* Posts a window message the way Mono's PostMessage does; a window that is gone is passed over. */
static void post(unsigned long window, long msg, long wparam, long lparam)
{
    XEvent ev;
    int (*previous)(Display *, XErrorEvent *);
    if (!display || !window)
        return;
    memset(&ev, 0, sizeof ev);
    ev.xclient.type = ClientMessage;
    ev.xclient.display = display;
    ev.xclient.window = window;
    ev.xclient.message_type = post_atom;
    ev.xclient.format = 32;
    ev.xclient.data.l[0] = (long)window;
    ev.xclient.data.l[1] = msg;
    ev.xclient.data.l[2] = wparam;
    ev.xclient.data.l[3] = lparam;
    previous = XSetErrorHandler(ignore_error);
    XSendEvent(display, window, False, NoEventMask, &ev);
    XSync(display, False);
    XSetErrorHandler(previous);
}

/* Queues an input report on every in pipe and tells each pipe's window. */
static void report(unsigned char b0, unsigned char b1, unsigned char b2, unsigned char b3, unsigned char b4)
{
    unsigned char r[REPORT_SIZE] = {b0, b1, b2, b3, b4, 0, 0, 0};
    for (int i = 0; i < PIPES; i++) {
        pipe_slot *p = &pipes[i];
        if (!p->used || p->type != REP_TYPE_INT_IN || p->count == QUEUE)
            continue;
        memcpy(p->reports[(p->head + p->count++) % QUEUE], r, REPORT_SIZE);
        post(p->window, AHID_DATARECEIVED, 0, 0);
    }
}

static void roof_position(unsigned char cmd, const controller *c)
{
    report(cmd, !strcmp(c->roof, "closed"), 0, 0, !strcmp(c->roof, "open"));
}

static void start_move(controller *c, unsigned char cmd, int opening)
{
    if (!strcmp(c->roof, opening ? "open" : "closed")) {
        report(cmd, opening ? 0x25 : 0x26, 0, 0, 0);
        return;
    }
    field(c->roof, sizeof c->roof, "moving");
    write_state(c);
    move.active = 1;
    move.opening = opening;
    move.cmd = cmd;
    move.sent = 0;
    move.start = now_ms();
}

/* Sends the progress pulses that are due, and ends the move after the full travel. */
static void run_move(controller *c)
{
    double elapsed = now_ms() - move.start;
    int due = c->travel > 0 ? (int)(elapsed * PULSES / c->travel) : PULSES;
    while (move.sent < PULSES && move.sent < due) {
        report(move.cmd, 0x41, 0, 0, 0);
        move.sent++;
    }
    if (move.sent == PULSES && elapsed >= c->travel) {
        field(c->roof, sizeof c->roof, move.opening ? "open" : "closed");
        write_state(c);
        move.active = 0;
        report(move.cmd, move.opening ? 0x25 : 0x26, 0, 0, 0);
    }
}

static void set_relay(controller *c, int relay, char on)
{
    if (relay >= 3 && relay <= 5) {
        c->relays[relay - 3] = on;
        write_state(c);
    }
}

static void command(const unsigned char *b, controller *c)
{
    switch (b[0]) {
    case 0x44:
        report(0x44, bit(c->config, 0), bit(c->config, 1), bit(c->config, 2), bit(c->config, 3));
        break;
    case 0x45:
        for (int i = 0; i < 4; i++)
            c->config[i] = b[i + 1] ? '1' : '0';
        c->config[4] = 0;
        write_state(c);
        break;
    case 0x46:
    case 0x47:
        roof_position(b[0], c);
        break;
    case 0x48:
        report(0x48, bit(c->inputs, 0), bit(c->inputs, 1), bit(c->inputs, 2), bit(c->inputs, 3));
        break;
    case 0x50:
    case 0x52:
        start_move(c, b[0], 1);
        break;
    case 0x5A:
    case 0x5C:
        start_move(c, b[0], 0);
        break;
    case 0x32:
        set_relay(c, b[1], '1');
        break;
    case 0x34:
        set_relay(c, b[1], '0');
        break;
    }
}

/* Watches the state file for a plug, a pull or a manual move, and runs the roof move. */
static void *watch(void *unused)
{
    controller last = read_state();
    (void)unused;
    for (;;) {
        usleep(10000);
        pthread_mutex_lock(&lock);
        controller c = read_state();
        if (c.present != last.present)
            post(init_window, WM_DEVICECHANGE, c.present ? DBT_DEVICEARRIVAL : DBT_DEVICEREMOVECOMPLETE,
                 (long)(intptr_t)broadcast);
        if (c.present && strcmp(c.manual, last.manual))
            report(strcmp(c.manual, "1") ? 0x4C : 0x4B, 0, 0, 0, 0);
        if (move.active)
            run_move(&c);
        last = c;
        pthread_mutex_unlock(&lock);
    }
    return NULL;
}

static pipe_slot *slot(void *handle)
{
    intptr_t i = (intptr_t)handle;
    return i >= 1 && i <= PIPES && pipes[i - 1].used ? &pipes[i - 1] : NULL;
}

int AHid_Init(void *window, const unsigned char *key)
{
    pthread_t thread;
    (void)key;
    pthread_mutex_lock(&lock);
    init_window = (unsigned long)(uintptr_t)window;
    if (!display) {
        XInitThreads();
        display = XOpenDisplay(NULL);
        if (display)
            post_atom = XInternAtom(display, "_SWF_PostMessageAtom", False);
    }
    if (!watching) {
        watching = 1;
        pthread_create(&thread, NULL, watch, NULL);
        pthread_detach(thread);
    }
    pthread_mutex_unlock(&lock);
    return AHID_LICENSE_ERROR;
}

int AHid_Register(void **handle, unsigned int vid, unsigned int pid, int mi, unsigned char id,
                  unsigned char size, unsigned char type)
{
    (void)mi;
    (void)id;
    (void)size;
    pthread_mutex_lock(&lock);
    for (int i = 0; i < PIPES; i++) {
        if (!pipes[i].used) {
            pipes[i] = (pipe_slot){.used = 1, .type = type, .vid = vid, .pid = pid, .window = init_window};
            *handle = (void *)(intptr_t)(i + 1);
            pthread_mutex_unlock(&lock);
            return AHID_OK;
        }
    }
    pthread_mutex_unlock(&lock);
    return AHID_WRONG_PARAMETER;
}

int AHid_Find(void *handle)
{
    int result;
    pthread_mutex_lock(&lock);
    pipe_slot *p = slot(handle);
    if (!p)
        result = AHID_WRONG_PARAMETER;
    else
        result = p->vid == VENDOR_ID && p->pid == PRODUCT_ID && read_state().present ? AHID_OK : AHID_NOT_LISTED;
    pthread_mutex_unlock(&lock);
    return result;
}

int AHid_Deregister(void *handle)
{
    int result = AHID_WRONG_PARAMETER;
    pthread_mutex_lock(&lock);
    pipe_slot *p = slot(handle);
    if (p) {
        p->used = 0;
        result = AHID_OK;
    }
    pthread_mutex_unlock(&lock);
    return result;
}

int AHid_Write(void *handle, const unsigned char *buffer, unsigned int count, unsigned int *written)
{
    int result = AHID_OK;
    unsigned char b[REPORT_SIZE] = {0};
    pthread_mutex_lock(&lock);
    pipe_slot *p = slot(handle);
    controller c = read_state();
    *written = 0;
    if (!p || p->type == REP_TYPE_INT_IN)
        result = AHID_WRONG_PARAMETER;
    else if (!c.present)
        result = AHID_IO_ERROR;
    else {
        memcpy(b, buffer, count < REPORT_SIZE ? count : REPORT_SIZE);
        command(b, &c);
        *written = count;
    }
    pthread_mutex_unlock(&lock);
    return result;
}

int AHid_Read(void *handle, unsigned char *buffer, unsigned int count, unsigned int *read)
{
    int result = AHID_IO_ERROR;
    pthread_mutex_lock(&lock);
    pipe_slot *p = slot(handle);
    *read = 0;
    if (!p || p->type != REP_TYPE_INT_IN)
        result = AHID_WRONG_PARAMETER;
    else if (p->count) {
        *read = count < REPORT_SIZE ? count : REPORT_SIZE;
        memcpy(buffer, p->reports[p->head], *read);
        p->head = (p->head + 1) % QUEUE;
        p->count--;
        result = AHID_OK;
    }
    pthread_mutex_unlock(&lock);
    return result;
}

int AHid_Attached(void *handle, uintptr_t wparam, uintptr_t lparam)
{
    int result = AHID_OK;
    (void)lparam;
    pthread_mutex_lock(&lock);
    if (!slot(handle))
        result = AHID_WRONG_PARAMETER;
    else if (wparam == DBT_DEVICEREMOVECOMPLETE)
        result = AHID_DEVICE_REMOVED;
    else if (wparam == DBT_DEVICEARRIVAL)
        result = AHID_DEVICE_ATTACHED;
    pthread_mutex_unlock(&lock);
    return result;
}
