/*
 * Stand-in for the few Windows DLL calls that the project makes (kernel32.dll and
 * comdlg32.dll), for Linux under Mono and .NET 10. It is not Windows: it does the same work
 * with Unix means.
 *   - Named pipes (Highlander): a pipe name maps to a Unix domain socket file in the
 *     temporary folder; handles are file descriptors.
 *   - Serial ports (Medo.IO.Com): "COMn" or "\\.\COMn" opens the terminal device named by the
 *     environment variable COMn, else /dev/ttyS(n-1), for one user at a time (flock); settings
 *     go through termios.
 *   - The open-file dialog (Medo.Windows.Forms.OpenFileDialog): no dialog is shown; the
 *     environment variable OPENFILENAME holds the user's choice, and without it the dialog
 *     is cancelled; OPENFILENAME_READONLY set ticks the read-only box where it is shown.
 * Built by stubs/build.sh as libkernel32.dll.so.
 */
#include <errno.h>
#include <fcntl.h>
#include <poll.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/file.h>
#include <sys/ioctl.h>
#include <sys/socket.h>
#include <sys/un.h>
#include <termios.h>
#include <time.h>
#include <unistd.h>

#define API __attribute__((visibility("default")))

enum { KIND_NONE, KIND_PIPE_SERVER, KIND_SERIAL };

static struct {
    int kind;
    int client;           /* pipe server: the connected client, or -1 */
    char path[108];       /* pipe server: its socket file */
    int read_timeout;     /* serial: total constants of SetCommTimeouts, in ms */
    int write_timeout;
    int mask;             /* serial: SetCommMask */
} handles[1024];

static int valid(int h) { return h >= 0 && h < 1024; }

/* UTF-16 (as both runtimes pass CharSet.Unicode strings) to UTF-8. */
static void utf16_to_utf8(const uint16_t *s, char *out, size_t size) {
    size_t n = 0;
    for (; *s && n + 4 < size; s++) {
        uint32_t c = *s;
        if (c >= 0xD800 && c < 0xDC00 && s[1] >= 0xDC00 && s[1] < 0xE000) {
            c = 0x10000 + ((c - 0xD800) << 10) + (s[1] - 0xDC00);
            s++;
        }
        if (c < 0x80) out[n++] = (char)c;
        else if (c < 0x800) { out[n++] = 0xC0 | (c >> 6); out[n++] = 0x80 | (c & 0x3F); }
        else if (c < 0x10000) { out[n++] = 0xE0 | (c >> 12); out[n++] = 0x80 | ((c >> 6) & 0x3F); out[n++] = 0x80 | (c & 0x3F); }
        else { out[n++] = 0xF0 | (c >> 18); out[n++] = 0x80 | ((c >> 12) & 0x3F); out[n++] = 0x80 | ((c >> 6) & 0x3F); out[n++] = 0x80 | (c & 0x3F); }
    }
    out[n] = 0;
}

static const char PIPE_PREFIX[] = "\\\\.\\pipe\\";

/* A pipe name becomes a short socket file name: socket paths are limited to 108 bytes. */
static int pipe_address(const char *fullName, struct sockaddr_un *addr) {
    if (strncmp(fullName, PIPE_PREFIX, sizeof PIPE_PREFIX - 1) != 0) return 0;
    uint64_t hash = 14695981039346656037ULL;
    for (const unsigned char *p = (const unsigned char *)fullName + sizeof PIPE_PREFIX - 1; *p; p++)
        hash = (hash ^ *p) * 1099511628211ULL;
    const char *tmp = getenv("TMPDIR");
    memset(addr, 0, sizeof *addr);
    addr->sun_family = AF_UNIX;
    snprintf(addr->sun_path, sizeof addr->sun_path, "%s/pipe-%016llx", tmp && *tmp ? tmp : "/tmp", (unsigned long long)hash);
    return 1;
}

static long long now_ms(void) {
    struct timespec t;
    clock_gettime(CLOCK_MONOTONIC, &t);
    return t.tv_sec * 1000LL + t.tv_nsec / 1000000;
}

/* Waits for fd until the deadline (-1: for ever); 1 when it is ready. */
static int wait_fd(int fd, short events, long long deadline) {
    for (;;) {
        int timeout = -1;
        if (deadline >= 0) {
            long long left = deadline - now_ms();
            if (left <= 0) return 0;
            timeout = (int)left;
        }
        struct pollfd p = { fd, events, 0 };
        int r = poll(&p, 1, timeout);
        if (r > 0) return 1;
        if (r < 0 && errno != EINTR) return 0;
    }
}

/* ---- named pipes ---- */

static int create_named_pipe(const char *name) {
    struct sockaddr_un addr;
    if (!pipe_address(name, &addr)) return -1;
    int fd = socket(AF_UNIX, SOCK_STREAM, 0);
    if (fd < 0) return -1;
    unlink(addr.sun_path);
    if (!valid(fd) || bind(fd, (struct sockaddr *)&addr, sizeof addr) != 0 || listen(fd, 16) != 0) {
        close(fd);
        return -1;
    }
    handles[fd].kind = KIND_PIPE_SERVER;
    handles[fd].client = -1;
    strcpy(handles[fd].path, addr.sun_path);
    return fd;
}

API int CreateNamedPipe(const uint16_t *name, int openMode, int pipeMode, int maxInstances,
                        int outSize, int inSize, int timeout, int security) {
    char buffer[1024];
    utf16_to_utf8(name, buffer, sizeof buffer);
    return create_named_pipe(buffer);
}

API int ConnectNamedPipe(int h, int overlapped) {
    if (!valid(h) || handles[h].kind != KIND_PIPE_SERVER) return 0;
    /* A signal (the runtime stopping this thread) ends the wait with FALSE, as a cancelled
       call does on Windows. */
    int client = accept(h, NULL, NULL);
    if (client < 0) return 0;
    handles[h].client = client;
    return 1;
}

API int DisconnectNamedPipe(int h) {
    if (!valid(h) || handles[h].kind != KIND_PIPE_SERVER || handles[h].client < 0) return 0;
    close(handles[h].client);
    handles[h].client = -1;
    return 1;
}

/* ---- files: pipe clients and serial ports ---- */

static int open_file(const char *name) {
    struct sockaddr_un addr;
    if (pipe_address(name, &addr)) {
        int fd = socket(AF_UNIX, SOCK_STREAM, 0);
        if (fd < 0) return -1;
        if (connect(fd, (struct sockaddr *)&addr, sizeof addr) != 0) {
            close(fd);
            return -1;
        }
        return fd;
    }
    int port;
    char device[64];
    if (strncmp(name, "\\\\.\\", 4) == 0) name += 4;   /* the device namespace, \\.\COMn */
    if (strncasecmp(name, "COM", 3) != 0 || sscanf(name + 3, "%d", &port) != 1 || port < 1) return -1;
    char variable[16];
    snprintf(variable, sizeof variable, "COM%d", port);
    const char *path = getenv(variable);
    if (!path || !*path) {
        snprintf(device, sizeof device, "/dev/ttyS%d", port - 1);
        path = device;
    }
    int fd = open(path, O_RDWR | O_NOCTTY | O_NONBLOCK);
    if (fd < 0) return -1;
    /* A serial port is opened for one user at a time. */
    if (!valid(fd) || !isatty(fd) || flock(fd, LOCK_EX | LOCK_NB) != 0) {
        close(fd);
        return -1;
    }
    handles[fd].kind = KIND_SERIAL;
    handles[fd].read_timeout = handles[fd].write_timeout = 0;
    handles[fd].mask = 0;
    return fd;
}

API int CreateFileA(const char *name, int access, int share, int security, int disposition,
                    int flags, int templateFile) {
    return open_file(name);
}

API int CreateFile(const uint16_t *name, int access, int share, int security, int disposition,
                   int flags, int templateFile) {
    char buffer[1024];
    utf16_to_utf8(name, buffer, sizeof buffer);
    return open_file(buffer);
}

API int ReadFile(int h, uint8_t *buffer, int size, int *done, int overlapped) {
    *done = 0;
    if (!valid(h)) return 0;
    if (handles[h].kind == KIND_PIPE_SERVER) {
        /* The whole message: the client writes it and closes its end. */
        int fd = handles[h].client;
        while (*done < size) {
            ssize_t n = recv(fd, buffer + *done, size - *done, 0);
            if (n < 0 && errno == EINTR) continue;
            if (n < 0) return 0;
            if (n == 0) break;
            *done += (int)n;
        }
        return 1;
    }
    if (handles[h].kind == KIND_SERIAL) {
        /* What arrives within the total time-out, up to size bytes. */
        long long deadline = handles[h].read_timeout > 0 ? now_ms() + handles[h].read_timeout : -1;
        while (*done < size && wait_fd(h, POLLIN, deadline)) {
            ssize_t n = read(h, buffer + *done, size - *done);
            if (n < 0 && errno != EAGAIN && errno != EINTR) return 0;
            if (n > 0) *done += (int)n;
        }
        return 1;
    }
    ssize_t n;
    do n = read(h, buffer, size); while (n < 0 && errno == EINTR);
    if (n < 0) return 0;
    *done = (int)n;
    return 1;
}

API int WriteFile(int h, const uint8_t *buffer, int size, int *written, int overlapped) {
    *written = 0;
    if (!valid(h)) return 0;
    int fd = handles[h].kind == KIND_PIPE_SERVER ? handles[h].client : h;
    long long deadline = handles[h].kind == KIND_SERIAL && handles[h].write_timeout > 0
        ? now_ms() + handles[h].write_timeout : -1;
    while (*written < size) {
        if (handles[h].kind == KIND_SERIAL && !wait_fd(fd, POLLOUT, deadline)) return 0;
        ssize_t n = write(fd, buffer + *written, size - *written);
        if (n < 0 && errno != EAGAIN && errno != EINTR) return 0;
        if (n > 0) *written += (int)n;
    }
    return 1;
}

API int CloseHandle(int h) {
    if (!valid(h)) return 0;
    if (handles[h].kind == KIND_PIPE_SERVER) {
        if (handles[h].client >= 0) close(handles[h].client);
        unlink(handles[h].path);
    }
    handles[h].kind = KIND_NONE;
    return close(h) == 0;
}

/* ---- serial port ---- */

#pragma pack(push, 1)
typedef struct {
    int32_t DCBlength, BaudRate, Bits1;
    int16_t wReserved, XonLim, XoffLim;
    uint8_t ByteSize, Parity, StopBits, XonChar, XoffChar, ErrorChar, EofChar, EvtChar;
    int16_t wReserved2;
} DCB;

typedef struct {
    int32_t ReadIntervalTimeout, ReadTotalTimeoutMultiplier, ReadTotalTimeoutConstant,
            WriteTotalTimeoutMultiplier, WriteTotalTimeoutConstant;
} COMMTIMEOUTS;
#pragma pack(pop)

static const struct { int baud; speed_t speed; } speeds[] = {
    {110, B110}, {300, B300}, {600, B600}, {1200, B1200}, {2400, B2400}, {4800, B4800},
    {9600, B9600}, {19200, B19200}, {38400, B38400}, {57600, B57600}, {115200, B115200},
    {230400, B230400}, {460800, B460800}, {921600, B921600},
};
#define SPEEDS (sizeof speeds / sizeof speeds[0])

static int serial(int h) { return valid(h) && handles[h].kind == KIND_SERIAL; }

API int ClearCommError(int h, int errors, int status) { return serial(h); }

API int SetupComm(int h, int inQueue, int outQueue) { return serial(h); }

API int PurgeComm(int h, int flags) {
    if (!serial(h)) return 0;
    if (flags & 8) tcflush(h, TCIFLUSH);   /* PURGE_RXCLEAR */
    if (flags & 4) tcflush(h, TCOFLUSH);   /* PURGE_TXCLEAR */
    return 1;
}

API int BuildCommDCB(const char *definition, DCB *dcb) {
    char text[256];
    snprintf(text, sizeof text, "%s", definition);
    for (char *save, *token = strtok_r(text, " ", &save); token; token = strtok_r(NULL, " ", &save)) {
        char *value = strchr(token, '=');
        if (!value) return 0;
        *value++ = 0;
        if (!strcasecmp(token, "baud")) dcb->BaudRate = atoi(value);
        else if (!strcasecmp(token, "data")) dcb->ByteSize = (uint8_t)atoi(value);
        else if (!strcasecmp(token, "stop")) dcb->StopBits = !strcmp(value, "2") ? 2 : !strcmp(value, "1.5") ? 1 : 0;
        else if (!strcasecmp(token, "parity")) {
            const char *letters = "NOEMS", *at = strchr(letters, value[0] & ~0x20);
            if (!value[0] || !at) return 0;
            dcb->Parity = (uint8_t)(at - letters);
        } else return 0;
    }
    dcb->DCBlength = sizeof *dcb;
    return 1;
}

API int SetCommState(int h, const DCB *dcb) {
    struct termios t;
    if (!serial(h) || tcgetattr(h, &t) != 0) return 0;
    size_t i = 0;
    while (i < SPEEDS && speeds[i].baud != dcb->BaudRate) i++;
    if (i == SPEEDS || dcb->ByteSize < 5 || dcb->ByteSize > 8 || dcb->Parity > 4) return 0;
    cfmakeraw(&t);
    cfsetispeed(&t, speeds[i].speed);
    cfsetospeed(&t, speeds[i].speed);
    static const tcflag_t sizes[] = {CS5, CS6, CS7, CS8};
    static const tcflag_t parities[] = {0, PARENB | PARODD, PARENB, PARENB | CMSPAR | PARODD, PARENB | CMSPAR};
    t.c_cflag &= ~(CSIZE | PARENB | PARODD | CMSPAR | CSTOPB);
    t.c_cflag |= CLOCAL | CREAD | sizes[dcb->ByteSize - 5] | parities[dcb->Parity] | (dcb->StopBits == 2 ? CSTOPB : 0);
    t.c_cc[VMIN] = 0;
    t.c_cc[VTIME] = 0;
    return tcsetattr(h, TCSANOW, &t) == 0;
}

API int GetCommState(int h, DCB *dcb) {
    struct termios t;
    if (!serial(h) || tcgetattr(h, &t) != 0) return 0;
    speed_t speed = cfgetospeed(&t);
    for (size_t i = 0; i < SPEEDS; i++)
        if (speeds[i].speed == speed) dcb->BaudRate = speeds[i].baud;
    switch (t.c_cflag & CSIZE) {
        case CS5: dcb->ByteSize = 5; break;
        case CS6: dcb->ByteSize = 6; break;
        case CS7: dcb->ByteSize = 7; break;
        default: dcb->ByteSize = 8; break;
    }
    if (!(t.c_cflag & PARENB)) dcb->Parity = 0;
    else if (t.c_cflag & CMSPAR) dcb->Parity = t.c_cflag & PARODD ? 3 : 4;
    else dcb->Parity = t.c_cflag & PARODD ? 1 : 2;
    dcb->StopBits = t.c_cflag & CSTOPB ? 2 : 0;
    dcb->DCBlength = sizeof *dcb;
    return 1;
}

API int SetCommTimeouts(int h, const COMMTIMEOUTS *timeouts) {
    if (!serial(h)) return 0;
    handles[h].read_timeout = timeouts->ReadTotalTimeoutConstant;
    handles[h].write_timeout = timeouts->WriteTotalTimeoutConstant;
    return 1;
}

API int EscapeCommFunction(int h, int function) {
    if (!serial(h)) return 0;
    int dtr = TIOCM_DTR, rts = TIOCM_RTS;
    switch (function) {
        case 3: return ioctl(h, TIOCMBIS, &rts) == 0;   /* SETRTS */
        case 4: return ioctl(h, TIOCMBIC, &rts) == 0;   /* CLRRTS */
        case 5: return ioctl(h, TIOCMBIS, &dtr) == 0;   /* SETDTR */
        case 6: return ioctl(h, TIOCMBIC, &dtr) == 0;   /* CLRDTR */
        case 8: return ioctl(h, TIOCSBRK) == 0;         /* SETBREAK */
        case 9: return ioctl(h, TIOCCBRK) == 0;         /* CLRBREAK */
    }
    return 0;
}

API int GetCommModemStatus(int h, int *status) {
    int lines;
    if (!serial(h) || ioctl(h, TIOCMGET, &lines) != 0) return 0;
    *status = (lines & TIOCM_CTS ? 0x10 : 0) | (lines & TIOCM_DSR ? 0x20 : 0) |
              (lines & TIOCM_RI ? 0x40 : 0) | (lines & TIOCM_CD ? 0x80 : 0);
    return 1;
}

API int GetCommMask(int h, int *mask) {
    if (!serial(h)) return 0;
    *mask = handles[h].mask;
    return 1;
}

API int SetCommMask(int h, int mask) {
    if (!serial(h)) return 0;
    handles[h].mask = mask;
    return 1;
}

/* Only EV_RXCHAR is watched: the call returns once a byte can be read. */
API int WaitCommEvent(int h, int *events, int overlapped) {
    if (!serial(h) || !(handles[h].mask & 1) || !wait_fd(h, POLLIN, -1)) return 0;
    *events = 1;
    return 1;
}

/* ---- open-file dialog ---- */

typedef struct {
    int structSize;
    void *dlgOwner, *instance;
    const char *filter, *customFilter;
    int maxCustFilter, filterIndex;
    char *file;
    int maxFile;
    const char *fileTitle;
    int maxFileTitle;
    const char *initialDir, *title;
    int flags;
    short fileOffset, fileExtension;
    const char *defExt;
    void *custData, *hook;
    const char *templateName;
    void *reservedPtr;
    int reservedInt, flagsEx;
} OPENFILENAME;

static char *last_separator(char *path) {
    char *slash = strrchr(path, '/'), *backslash = strrchr(path, '\\');
    return !slash || (backslash && backslash > slash) ? backslash : slash;
}

API void RtlZeroMemory(void *memory, int size) { memset(memory, 0, size); }

/* One path, or with OFN_ALLOWMULTISELECT paths in one folder separated by "|" (with "/" or
   "\\" between folder and name): the folder, each name, each ending in NUL, and a closing NUL. */
API int GetOpenFileName(OPENFILENAME *ofn) {
    const char *choice = getenv("OPENFILENAME");
    if (!choice || !*choice) return 0;
    size_t length = strlen(choice), n = 0;
    char *text = strdup(choice), *out = calloc(length + 3, 1);
    if (!(ofn->flags & 0x200) || !strchr(text, '|')) {
        text[strcspn(text, "|")] = 0;
        n = strlen(text) + 1;
        memcpy(out, text, n);
    } else {
        char *save, *path = strtok_r(text, "|", &save), *slash = last_separator(path);
        if (slash) {
            memcpy(out, path, (size_t)(slash - path));
            n = (size_t)(slash - path) + 1;
        }
        for (; slash && path; path = strtok_r(NULL, "|", &save)) {
            char *name = last_separator(path);
            name = name ? name + 1 : path;
            strcpy(out + n, name);
            n += strlen(name) + 1;
        }
    }
    int chosen = n > 0 && (int)n + 1 <= ofn->maxFile;
    if (chosen) memcpy(ofn->file, out, n + 1);
    /* OPENFILENAME_READONLY: the user ticks the read-only box, where it is shown. */
    if (chosen && !(ofn->flags & 0x4) && getenv("OPENFILENAME_READONLY")) ofn->flags |= 0x1;
    free(text);
    free(out);
    return chosen;
}
