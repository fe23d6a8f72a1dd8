/*
 * Stand-in for the 8-relay USB HID board. Starting it plugs the board in, stopping it
 * (SIGINT/SIGTERM) pulls it out. It publishes a raw pseudo-terminal at $RCTRL_BOARD (default
 * /tmp/rctrl-board), that carries 65-byte reports (report ID 0, then 64 data bytes), and on
 * start and stop it sends WM_DEVICECHANGE / DBT_DEVNODES_CHANGED to the windows on $DISPLAY the
 * way Mono's PostMessage does. It prints each command it gets and its relay states.
 */
#define _XOPEN_SOURCE 600
#define _DEFAULT_SOURCE
#include <fcntl.h>
#include <poll.h>
#include <signal.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <termios.h>
#include <unistd.h>
#include <X11/Xlib.h>

#define REPORT 65

static volatile sig_atomic_t running = 1;
static int relay[8];        /* switch 0..7, 1 = on */
static int positions_set;   /* a :02 came, the next :01 answers with the positions */

static void stop(int sig) { running = 0; }

/* WM_DEVICECHANGE (0x219) with DBT_DEVNODES_CHANGED (7) to every top-level window, addressed to
 * its client window, as Mono's X11 PostMessage sends it. */
static void broadcast_device_change(void)
{
    Display *display = XOpenDisplay(NULL);
    Window root, parent, *tops = NULL, *kids = NULL;
    unsigned int ntops = 0, nkids, i, k;
    if (!display) return;
    Atom post = XInternAtom(display, "_SWF_PostMessageAtom", False);
    XQueryTree(display, DefaultRootWindow(display), &root, &parent, &tops, &ntops);
    for (i = 0; i < ntops; i++) {
        if (!XQueryTree(display, tops[i], &root, &parent, &kids, &nkids)) continue;
        for (k = 0; k < nkids; k++) {
            XEvent ev;
            memset(&ev, 0, sizeof ev);
            ev.xclient.type = ClientMessage;
            ev.xclient.window = tops[i];
            ev.xclient.message_type = post;
            ev.xclient.format = 32;
            ev.xclient.data.l[0] = (long)kids[k];
            ev.xclient.data.l[1] = 0x219;
            ev.xclient.data.l[2] = 7;
            XSendEvent(display, tops[i], False, NoEventMask, &ev);
        }
        if (kids) XFree(kids);
    }
    if (tops) XFree(tops);
    XFlush(display);
    XCloseDisplay(display);
}

static void print_relays(const char *command)
{
    int i;
    printf("%-12s relays 0..7: ", command);
    for (i = 0; i < 8; i++) putchar(relay[i] ? '1' : '0');
    putchar('\n');
    fflush(stdout);
}

/* ':', record type, length 9 little-endian, switches 0..7 as '0'/'1', CR. */
static int record(unsigned char *out, int type)
{
    int i;
    out[0] = ':';
    out[1] = (unsigned char)type;
    out[2] = 9;
    out[3] = 0;
    for (i = 0; i < 8; i++) out[4 + i] = relay[i] ? '1' : '0';
    out[12] = '\r';
    return 13;
}

static int answer_text(unsigned char *out, const char *text)
{
    int n = (int)strlen(text);
    memcpy(out, text, n);
    out[n] = '\r';
    return n + 1;
}

/* Answers one command (report data up to CR) into out; returns the answer's length, 0 for none. */
static int handle(const char *cmd, unsigned char *out)
{
    int i;
    if (strcmp(cmd, ":99") == 0) return answer_text(out, ":99 ID RCtrl-8REL 01.02 teltatix RCtrl");
    if (strcmp(cmd, ":95") == 0 || strcmp(cmd, ":96") == 0 || strcmp(cmd, ":98") == 0) return answer_text(out, ":ACK ");
    if (strcmp(cmd, ":*") == 0) {
        memset(relay, 0, sizeof relay);
        return answer_text(out, ":ACK ");
    }
    if (strncmp(cmd, ":02", 3) == 0 && strlen(cmd) == 11) {
        /* the last digit is switch 0, the first switch 7 */
        for (i = 0; i < 8; i++) relay[i] = cmd[10 - i] == '1';
        positions_set = 1;
        return 0;
    }
    if (strcmp(cmd, ":03") == 0) return record(out, 2);
    if (strcmp(cmd, ":01") == 0) {
        int type = positions_set ? 2 : 1;
        positions_set = 0;
        return record(out, type);
    }
    return answer_text(out, ":NAK ");
}

int main(void)
{
    const char *path = getenv("RCTRL_BOARD");
    unsigned char in[REPORT], out[REPORT];
    int master, slave, got = 0;
    struct termios raw;
    struct sigaction sa;

    if (!path || !*path) path = "/tmp/rctrl-board";
    master = posix_openpt(O_RDWR | O_NOCTTY);
    if (master < 0 || grantpt(master) || unlockpt(master)) { perror("pty"); return 1; }
    /* The board keeps its own end of the terminal open, so the raw mode stays. */
    slave = open(ptsname(master), O_RDWR | O_NOCTTY);
    tcgetattr(slave, &raw);
    cfmakeraw(&raw);
    tcsetattr(slave, TCSANOW, &raw);
    unlink(path);
    if (symlink(ptsname(master), path)) { perror(path); return 1; }

    memset(&sa, 0, sizeof sa);
    sa.sa_handler = stop;
    sigaction(SIGINT, &sa, NULL);
    sigaction(SIGTERM, &sa, NULL);
    printf("board plugged in at %s (%s)\n", path, ptsname(master));
    print_relays("power-up");
    broadcast_device_change();

    while (running) {
        struct pollfd pfd = { master, POLLIN, 0 };
        if (poll(&pfd, 1, 200) <= 0) continue;
        int n = (int)read(master, in + got, REPORT - got);
        if (n <= 0) continue;
        got += n;
        if (got < REPORT) continue;
        got = 0;

        char cmd[REPORT];
        int i = 0;
        while (i < REPORT - 1 && in[1 + i] != '\r' && in[1 + i] != 0) { cmd[i] = (char)in[1 + i]; i++; }
        cmd[i] = 0;
        memset(out, 0, sizeof out);
        n = handle(cmd, out + 1);
        print_relays(cmd);
        if (n > 0 && write(master, out, REPORT) != REPORT) perror("write");
    }

    unlink(path);
    close(slave);
    close(master);
    printf("board pulled out\n");
    fflush(stdout);
    broadcast_device_change();
    return 0;
}
