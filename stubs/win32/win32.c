/*
 * Stand-in for the Windows DLL entries that the project's jobs call (kernel32, wtsapi32,
 * netapi32, mpr, msi), for Mono on Linux. Built into libwin32stub.so and mapped with <dllmap> in
 * the calling assembly's .config. Each entry keeps the Windows contract (types, charset, layout,
 * error codes) and answers from this machine: sessions from systemd-logind (/run/systemd) and
 * /proc/PID/sessionid (a process outside any login session is in session 0, as a Windows
 * service), processes from /proc, full names from the passwd GECOS field, the network's
 * computers from /etc/hosts, \\host\share from a host that resolves and the folder /host/share
 * (where Mono's MONO_IOMAP=all puts that UNC path), the performance counter from the monotonic
 * clock. Mono hands CharSet.Auto/Ansi strings as UTF-8, so "A" entries take UTF-8; "W" and
 * netapi32 entries take UTF-16. Mono reads the last error from errno after the call.
 */
#define _GNU_SOURCE
#include <ctype.h>
#include <dirent.h>
#include <errno.h>
#include <netdb.h>
#include <pthread.h>
#include <pwd.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sys/stat.h>
#include <sys/utsname.h>
#include <time.h>
#include <unistd.h>

#define EXPORT __attribute__((visibility("default")))
typedef uint32_t DWORD;
typedef int32_t BOOL;
typedef uint16_t WCHAR;

#define NO_ERROR 0
#define ERROR_INVALID_HANDLE 6
#define ERROR_NO_MORE_FILES 18
#define ERROR_BAD_LENGTH 24
#define ERROR_BAD_NETPATH 53
#define ERROR_BAD_DEV_TYPE 66
#define ERROR_BAD_NET_NAME 67
#define ERROR_INVALID_PARAMETER 87
#define ERROR_INVALID_LEVEL 124
#define ERROR_BAD_DEVICE 1200
#define ERROR_NOT_CONNECTED 2250
#define NERR_UserNotFound 2221
#define INVALID_HANDLE_VALUE ((void *)(intptr_t)-1)

static BOOL fail(DWORD code) { errno = (int)code; return 0; }

/* ---- buffers and handles handed out: only these are freed or closed ---- */
typedef struct rec { struct rec *next; void *p; int kind; } rec;
enum { K_BUFFER = 1, K_SNAPSHOT, K_SERVER };
static rec *recs;
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;

static void *track(void *p, int kind)
{
    rec *r = malloc(sizeof *r);
    if (!p || !r) { free(r); free(p); return NULL; }
    r->p = p; r->kind = kind;
    pthread_mutex_lock(&lock); r->next = recs; recs = r; pthread_mutex_unlock(&lock);
    return p;
}
static int known(void *p, int kind)
{
    int found = 0;
    pthread_mutex_lock(&lock);
    for (rec *r = recs; r; r = r->next) if (r->p == p && r->kind == kind) { found = 1; break; }
    pthread_mutex_unlock(&lock);
    return found;
}
static int untrack(void *p, int kind)
{
    int found = 0;
    pthread_mutex_lock(&lock);
    for (rec **pr = &recs; *pr; pr = &(*pr)->next)
        if ((*pr)->p == p && (*pr)->kind == kind) { rec *r = *pr; *pr = r->next; free(r); found = 1; break; }
    pthread_mutex_unlock(&lock);
    return found;
}
static void *buffer(size_t n) { return track(calloc(1, n ? n : 1), K_BUFFER); }

/* ---- UTF-16 <-> UTF-8 ---- */
static size_t wlen(const WCHAR *s) { size_t n = 0; while (s[n]) n++; return n; }
static char *w2u(const WCHAR *s)
{
    if (!s) return NULL;
    size_t n = wlen(s), o = 0;
    char *out = malloc(n * 3 + 1);
    for (size_t i = 0; i < n; i++) {
        uint32_t c = s[i];
        if (c >= 0xD800 && c < 0xDC00 && i + 1 < n && s[i + 1] >= 0xDC00 && s[i + 1] < 0xE000)
            c = 0x10000 + ((c - 0xD800) << 10) + (s[++i] - 0xDC00);
        if (c < 0x80) out[o++] = (char)c;
        else if (c < 0x800) { out[o++] = 0xC0 | c >> 6; out[o++] = 0x80 | (c & 0x3F); }
        else if (c < 0x10000) { out[o++] = 0xE0 | c >> 12; out[o++] = 0x80 | (c >> 6 & 0x3F); out[o++] = 0x80 | (c & 0x3F); }
        else { out[o++] = 0xF0 | c >> 18; out[o++] = 0x80 | (c >> 12 & 0x3F); out[o++] = 0x80 | (c >> 6 & 0x3F); out[o++] = 0x80 | (c & 0x3F); }
    }
    out[o] = 0;
    return out;
}
/* Writes s as UTF-16 at dst (room for strlen(s)+1 units) and returns the units written, NUL included. */
static size_t u2w(const char *s, WCHAR *dst)
{
    const unsigned char *p = (const unsigned char *)s;
    size_t o = 0;
    while (*p) {
        uint32_t c = *p++;
        int more = c >= 0xF0 ? 3 : c >= 0xE0 ? 2 : c >= 0xC0 ? 1 : 0;
        if (more) c &= 0x3F >> more;
        while (more-- && (*p & 0xC0) == 0x80) c = c << 6 | (*p++ & 0x3F);
        if (c >= 0x10000) { c -= 0x10000; dst[o++] = 0xD800 | c >> 10; dst[o++] = 0xDC00 | (c & 0x3FF); }
        else dst[o++] = (WCHAR)c;
    }
    dst[o++] = 0;
    return o;
}

/* ---- this machine ---- */
static int read_file(const char *path, char *buf, size_t n)
{
    FILE *f = fopen(path, "r");
    if (!f) return -1;
    size_t r = fread(buf, 1, n - 1, f);
    fclose(f);
    buf[r] = 0;
    return (int)r;
}
/* Value of KEY= in a key=value file such as those under /run/systemd. */
static int kv(const char *text, const char *key, char *out, size_t n)
{
    size_t kl = strlen(key);
    for (const char *l = text; l && *l; l = strchr(l, '\n') ? strchr(l, '\n') + 1 : NULL)
        if (!strncmp(l, key, kl) && l[kl] == '=') {
            const char *v = l + kl + 1;
            size_t m = strcspn(v, "\n");
            if (m >= n) m = n - 1;
            memcpy(out, v, m); out[m] = 0;
            return 1;
        }
    out[0] = 0;
    return 0;
}
static int is_local_name(const char *name)
{
    char host[256] = "";
    if (!name) return 1;
    while (*name == '\\') name++;
    gethostname(host, sizeof host - 1);
    return !*name || !strcmp(name, ".") || !strcasecmp(name, "localhost") || !strcasecmp(name, host) ||
           !strcmp(name, "127.0.0.1") || !strcmp(name, "::1");
}
static int resolves(const char *host, unsigned char ipv4[4])
{
    struct addrinfo hints = {0}, *res = NULL;
    hints.ai_family = ipv4 ? AF_INET : AF_UNSPEC;
    if (getaddrinfo(host, NULL, &hints, &res) || !res) return 0;
    if (ipv4) memcpy(ipv4, &((struct sockaddr_in *)res->ai_addr)->sin_addr, 4);
    freeaddrinfo(res);
    return 1;
}

/* ================= kernel32 ================= */
EXPORT DWORD GetCurrentProcessId(void) { return (DWORD)getpid(); }

/* The audit session of the process (the logind session id); none means session 0. */
EXPORT BOOL ProcessIdToSessionId(DWORD pid, DWORD *session)
{
    char path[64], buf[32];
    snprintf(path, sizeof path, "/proc/%u/sessionid", pid);
    if (!session || read_file(path, buf, sizeof buf) <= 0) return fail(ERROR_INVALID_PARAMETER);
    unsigned long v = strtoul(buf, NULL, 10);
    *session = v >= 0xFFFFFFFFul ? 0 : (DWORD)v;
    return 1;
}

EXPORT BOOL QueryPerformanceCounter(int64_t *count)
{
    struct timespec ts;
    if (!count) return fail(ERROR_INVALID_PARAMETER);
    clock_gettime(CLOCK_MONOTONIC, &ts);
    *count = (int64_t)ts.tv_sec * 1000000000 + ts.tv_nsec;
    return 1;
}
EXPORT BOOL QueryPerformanceFrequency(int64_t *freq)
{
    if (!freq) return fail(ERROR_INVALID_PARAMETER);
    *freq = 1000000000;
    return 1;
}

/* Toolhelp: a snapshot of /proc taken at CreateToolhelp32Snapshot. */
#define TH32CS_SNAPPROCESS 0x2
typedef struct {
    DWORD dwSize, cntUsage, th32ProcessID;
    uintptr_t th32DefaultHeapID;
    DWORD th32ModuleID, cntThreads, th32ParentProcessID;
    int32_t pcPriClassBase;
    DWORD dwFlags;
    char szExeFile[260];
} PROCESSENTRY32;
typedef struct { int count, next; PROCESSENTRY32 *e; } snapshot;

/* The file name of the program: the executable, or for a Mono program the .exe it runs. */
static void exe_name(unsigned pid, char *out, size_t n)
{
    char path[64], link[4096], cmd[4096];
    snprintf(path, sizeof path, "/proc/%u/exe", pid);
    ssize_t l = readlink(path, link, sizeof link - 1);
    if (l > 0) {
        link[l] = 0;
        if (l > 10 && !strcmp(link + l - 10, " (deleted)")) link[l - 10] = 0;
        snprintf(out, n, "%s", strrchr(link, '/') ? strrchr(link, '/') + 1 : link);
    } else {
        snprintf(path, sizeof path, "/proc/%u/comm", pid);
        if (read_file(path, out, n) > 0) out[strcspn(out, "\n")] = 0;
    }
    snprintf(path, sizeof path, "/proc/%u/cmdline", pid);
    if (strncmp(out, "mono", 4)) return;
    FILE *f = fopen(path, "r");
    if (!f) return;
    size_t r = fread(cmd, 1, sizeof cmd - 1, f);
    fclose(f);
    cmd[r] = 0;
    for (size_t i = 0; i < r; i += strlen(cmd + i) + 1) {
        size_t al = strlen(cmd + i);
        if (al > 4 && !strcasecmp(cmd + i + al - 4, ".exe")) {
            const char *b = strrchr(cmd + i, '/');
            snprintf(out, n, "%s", b ? b + 1 : cmd + i);
            return;
        }
    }
}

EXPORT void *CreateToolhelp32Snapshot(DWORD flags, DWORD pid)
{
    (void)pid;
    snapshot *s = calloc(1, sizeof *s);
    DIR *d = (flags & TH32CS_SNAPPROCESS) ? opendir("/proc") : NULL;
    struct dirent *de;
    int cap = 0;
    while (d && (de = readdir(d))) {
        char *end, path[64], stat[1024];
        unsigned long id = strtoul(de->d_name, &end, 10);
        if (*end || !*de->d_name) continue;
        snprintf(path, sizeof path, "/proc/%lu/stat", id);
        if (read_file(path, stat, sizeof stat) <= 0) continue;
        if (s->count == cap) s->e = realloc(s->e, (cap = cap ? cap * 2 : 256) * sizeof *s->e);
        PROCESSENTRY32 *e = &s->e[s->count++];
        memset(e, 0, sizeof *e);
        e->dwSize = sizeof *e;
        e->th32ProcessID = (DWORD)id;
        /* fields after the ")" that closes the command: state ppid ... nice(17th) threads(18th) */
        char *p = strrchr(stat, ')');
        long v[20] = {0};
        char st;
        if (p) sscanf(p + 2, "%c %ld %ld %ld %ld %ld %ld %ld %ld %ld %ld %ld %ld %ld %ld %ld %ld %ld", &st,
                      &v[0], &v[1], &v[2], &v[3], &v[4], &v[5], &v[6], &v[7], &v[8], &v[9], &v[10], &v[11],
                      &v[12], &v[13], &v[14], &v[15], &v[16]);
        e->th32ParentProcessID = (DWORD)v[0];
        e->pcPriClassBase = v[15] < 0 ? 13 : v[15] > 0 ? 4 : 8;
        e->cntThreads = (DWORD)v[16];
        exe_name((unsigned)id, e->szExeFile, sizeof e->szExeFile);
    }
    if (d) closedir(d);
    return track(s, K_SNAPSHOT) ? s : INVALID_HANDLE_VALUE;
}
static BOOL process_walk(void *h, PROCESSENTRY32 *pe, int first)
{
    snapshot *s = h;
    if (!known(h, K_SNAPSHOT)) return fail(ERROR_INVALID_HANDLE);
    if (!pe || pe->dwSize < sizeof *pe) return fail(ERROR_BAD_LENGTH);
    if (first) s->next = 0;
    if (s->next >= s->count) return fail(ERROR_NO_MORE_FILES);
    *pe = s->e[s->next++];
    return 1;
}
EXPORT BOOL Process32First(void *h, PROCESSENTRY32 *pe) { return process_walk(h, pe, 1); }
EXPORT BOOL Process32Next(void *h, PROCESSENTRY32 *pe) { return process_walk(h, pe, 0); }

EXPORT BOOL CloseHandle(void *h)
{
    if (!untrack(h, K_SNAPSHOT)) return fail(ERROR_INVALID_HANDLE);
    free(((snapshot *)h)->e);
    free(h);
    return 1;
}

/* ================= wtsapi32 (and kernel32's console session) ================= */
enum { WTSActive, WTSConnected, WTSConnectQuery, WTSShadow, WTSDisconnected, WTSIdle };
typedef struct { DWORD id; int state, remote; char station[64], user[64], host[256]; } session;

/* Session 0 (processes outside any login) and each numbered logind session. */
static int sessions(session *out, int max)
{
    int n = 1;
    memset(out, 0, sizeof *out);
    strcpy(out->station, "Services");
    out->state = WTSDisconnected;
    DIR *d = opendir("/run/systemd/sessions");
    struct dirent *de;
    while (d && n < max && (de = readdir(d))) {
        char *end, path[300], text[4096], v[64];
        unsigned long id = strtoul(de->d_name, &end, 10);
        if (*end || !*de->d_name) continue;
        snprintf(path, sizeof path, "/run/systemd/sessions/%s", de->d_name);
        if (read_file(path, text, sizeof text) <= 0) continue;
        session *s = &out[n++];
        memset(s, 0, sizeof *s);
        s->id = (DWORD)id;
        kv(text, "USER", s->user, sizeof s->user);
        kv(text, "REMOTE_HOST", s->host, sizeof s->host);
        kv(text, "REMOTE", v, sizeof v);
        s->remote = v[0] == '1';
        if (!kv(text, "TTY", s->station, sizeof s->station)) kv(text, "SERVICE", s->station, sizeof s->station);
        kv(text, "STATE", v, sizeof v);
        s->state = !strcmp(v, "active") ? WTSActive : !strcmp(v, "online") ? WTSConnected : WTSDisconnected;
    }
    if (d) closedir(d);
    return n;
}

EXPORT DWORD WTSGetActiveConsoleSessionId(void)
{
    char text[4096], v[64], *end;
    if (read_file("/run/systemd/seats/seat0", text, sizeof text) <= 0 || !kv(text, "ACTIVE", v, sizeof v))
        return 0xFFFFFFFF;
    unsigned long id = strtoul(v, &end, 10);
    return *end || !*v ? 0xFFFFFFFF : (DWORD)id;
}

typedef struct { int remote; } server;
EXPORT void *WTSOpenServerA(const char *name)
{
    server *s = calloc(1, sizeof *s);
    s->remote = !is_local_name(name);
    return track(s, K_SERVER);
}
EXPORT void WTSCloseServer(void *h) { if (untrack(h, K_SERVER)) free(h); }
EXPORT void WTSFreeMemory(void *p) { if (untrack(p, K_BUFFER)) free(p); }

/* The local server is WTS_CURRENT_SERVER_HANDLE (0, some callers pass it as a 32-bit value) or an open local handle. */
static int local_server(void *h)
{
    if ((uint32_t)(uintptr_t)h == 0) return 1;
    if (!known(h, K_SERVER)) return fail(ERROR_INVALID_HANDLE), -1;
    return ((server *)h)->remote ? (errno = 1722 /* RPC_S_SERVER_UNAVAILABLE */, -1) : 1;
}

typedef struct { DWORD SessionId; char *pWinStationName; int State; } WTS_SESSION_INFOA;
EXPORT BOOL WTSEnumerateSessionsA(void *h, DWORD reserved, DWORD version, WTS_SESSION_INFOA **info, DWORD *count)
{
    session ss[64];
    if (local_server(h) < 0) return 0;
    if (reserved != 0 || version != 1 || !info || !count) return fail(ERROR_INVALID_PARAMETER);
    int n = sessions(ss, 64);
    WTS_SESSION_INFOA *a = buffer(n * (sizeof *a + sizeof ss[0].station));
    char *names = (char *)(a + n);
    for (int i = 0; i < n; i++) {
        a[i].SessionId = ss[i].id;
        a[i].State = ss[i].state;
        a[i].pWinStationName = strcpy(names + i * sizeof ss[0].station, ss[i].station);
    }
    *info = a;
    *count = (DWORD)n;
    return 1;
}

enum { WTSSessionId = 4, WTSUserName = 5, WTSClientName = 10, WTSClientAddress = 14, WTSClientProtocolType = 16 };
EXPORT BOOL WTSQuerySessionInformationA(void *h, DWORD id, int cls, void **out, DWORD *bytes)
{
    session ss[64], *s = NULL;
    if (local_server(h) < 0) return 0;
    if (!out || !bytes) return fail(ERROR_INVALID_PARAMETER);
    if (id == 0xFFFFFFFF && !ProcessIdToSessionId((DWORD)getpid(), &id)) return 0;
    int n = sessions(ss, 64);
    for (int i = 0; i < n; i++) if (ss[i].id == id) s = &ss[i];
    if (!s) return fail(ERROR_INVALID_PARAMETER);
    const char *text = NULL;
    switch (cls) {
    case WTSSessionId: *out = buffer(4); *(DWORD *)*out = s->id; *bytes = 4; return 1;
    case WTSClientProtocolType: *out = buffer(4); *(uint16_t *)*out = s->remote ? 2 : 0; *bytes = 2; return 1;
    case WTSClientAddress: {
        unsigned char *a = buffer(24);
        if (s->remote && *s->host && resolves(s->host, a + 6)) *(DWORD *)a = 2; /* AF_INET, address in bytes 2..5 */
        else memset(a, 0, 24);
        *out = a; *bytes = 24;
        return 1;
    }
    case WTSUserName: text = s->user; break;
    case WTSClientName: text = s->remote ? s->host : ""; break;
    default: return fail(ERROR_INVALID_PARAMETER);
    }
    *bytes = (DWORD)strlen(text) + 1;
    *out = strcpy(buffer(*bytes), text);
    return 1;
}

/* ================= netapi32 (UTF-16) ================= */
typedef struct { WCHAR *name, *comment, *usr_comment, *full_name; } USER_INFO_10;
EXPORT DWORD NetUserGetInfo(const WCHAR *server, const WCHAR *user, DWORD level, void **bufptr)
{
    char *s = w2u(server), *u = w2u(user);
    int local = is_local_name(s);
    struct passwd *pw = u ? getpwnam(u) : NULL;
    free(s); free(u);
    if (!user || !bufptr) return ERROR_INVALID_PARAMETER;
    if (!local) return ERROR_BAD_NETPATH;
    if (level != 10) return ERROR_INVALID_LEVEL;
    if (!pw) return NERR_UserNotFound;
    char full[256];
    snprintf(full, sizeof full, "%s", pw->pw_gecos ? pw->pw_gecos : "");
    full[strcspn(full, ",")] = 0;
    size_t units = strlen(pw->pw_name) + strlen(full) + 4;
    USER_INFO_10 *ui = buffer(sizeof *ui + units * sizeof(WCHAR));
    WCHAR *w = (WCHAR *)(ui + 1);
    ui->name = w; w += u2w(pw->pw_name, w);
    ui->comment = w; w += u2w("", w);
    ui->usr_comment = w; w += u2w("", w);
    ui->full_name = w; u2w(full, w);
    *bufptr = ui;
    return NO_ERROR;
}
EXPORT DWORD NetApiBufferFree(void *p)
{
    if (!p || !untrack(p, K_BUFFER)) return ERROR_INVALID_PARAMETER;
    free(p);
    return NO_ERROR;
}

/* The computers of the network: the first name of each line of /etc/hosts (not ff../fe00:: lines). */
typedef struct { DWORD platform_id; WCHAR *name; DWORD version_major, version_minor, type; WCHAR *comment; } SERVER_INFO_101;
#define SV_TYPE_NT_HOST 0x1003 /* SV_TYPE_WORKSTATION | SV_TYPE_SERVER | SV_TYPE_NT */
EXPORT DWORD NetServerEnum(const WCHAR *server, DWORD level, void **bufptr, DWORD prefmaxlen, DWORD *read,
                           DWORD *total, DWORD type, const WCHAR *domain, DWORD *resume)
{
    (void)prefmaxlen; (void)domain;
    char *s = w2u(server), line[1024], names[256][256], me[256] = "";
    int local = is_local_name(s), n = 0;
    free(s);
    if (!bufptr || !read || !total) return ERROR_INVALID_PARAMETER;
    if (!local) return ERROR_BAD_NETPATH;
    if (level != 100 && level != 101) return ERROR_INVALID_LEVEL;
    gethostname(me, sizeof me - 1);
    FILE *f = (type & SV_TYPE_NT_HOST) ? fopen("/etc/hosts", "r") : NULL;
    while (f && n < 256 && fgets(line, sizeof line, f)) {
        line[strcspn(line, "#\n")] = 0;
        char *addr = strtok(line, " \t"), *name = strtok(NULL, " \t");
        if (!addr || !name || !strncasecmp(addr, "ff", 2) || !strncasecmp(addr, "fe00:", 5)) continue;
        int dup = 0;
        for (int i = 0; i < n; i++) dup |= !strcasecmp(names[i], name);
        if (!dup) snprintf(names[n++], sizeof names[0], "%s", name);
    }
    if (f) fclose(f);
    size_t sz = level == 100 ? 16 : sizeof(SERVER_INFO_101), units = 0;
    for (int i = 0; i < n; i++) units += strlen(names[i]) + 2;
    unsigned char *buf = buffer(n * sz + units * sizeof(WCHAR));
    WCHAR *w = (WCHAR *)(buf + n * sz);
    struct utsname un;
    uname(&un);
    for (int i = 0; i < n; i++) {
        SERVER_INFO_101 *e = (SERVER_INFO_101 *)(buf + i * sz); /* SERVER_INFO_100 is its first two fields */
        e->platform_id = 500; /* PLATFORM_ID_NT */
        e->name = w; w += u2w(names[i], w);
        if (level == 101) {
            e->type = SV_TYPE_NT_HOST;
            e->comment = w; w += u2w("", w);
            if (is_local_name(names[i]) || !strcasecmp(names[i], me))
                sscanf(un.release, "%u.%u", &e->version_major, &e->version_minor);
        }
    }
    *bufptr = buf;
    *read = *total = (DWORD)n;
    if (resume) *resume = 0;
    return NO_ERROR;
}

/* ================= mpr ================= */
typedef struct { DWORD dwScope, dwType, dwDisplayType, dwUsage; char *lpLocalName, *lpRemoteName, *lpComment, *lpProvider; } NETRESOURCEA;
typedef struct { DWORD dwScope, dwType, dwDisplayType, dwUsage; WCHAR *lpLocalName, *lpRemoteName, *lpComment, *lpProvider; } NETRESOURCEW;
static char *connections[64];

static DWORD add_connection(DWORD type, const char *local, const char *remote)
{
    char host[256], dir[4096];
    if (!remote) return ERROR_INVALID_PARAMETER;
    if (type > 1) return ERROR_BAD_DEV_TYPE; /* RESOURCETYPE_ANY / RESOURCETYPE_DISK */
    if (local && *local) return ERROR_BAD_DEVICE; /* no drive letters here */
    if (strncmp(remote, "\\\\", 2)) return ERROR_BAD_NET_NAME;
    size_t hl = strcspn(remote + 2, "\\");
    if (!hl || hl >= sizeof host || !remote[2 + hl] || !remote[3 + hl]) return ERROR_BAD_NET_NAME;
    memcpy(host, remote + 2, hl); host[hl] = 0;
    if (!resolves(host, NULL)) return ERROR_BAD_NETPATH;
    snprintf(dir, sizeof dir, "%s", remote + 1);
    for (char *p = dir; *p; p++) if (*p == '\\') *p = '/';
    struct stat st;
    if (stat(dir, &st) || !S_ISDIR(st.st_mode)) return ERROR_BAD_NET_NAME;
    pthread_mutex_lock(&lock);
    int slot = -1;
    for (int i = 0; i < 64; i++) {
        if (connections[i] && !strcasecmp(connections[i], remote)) { slot = -2; break; }
        if (!connections[i] && slot == -1) slot = i;
    }
    if (slot >= 0) connections[slot] = strdup(remote);
    pthread_mutex_unlock(&lock);
    return slot == -1 ? 8 /* ERROR_NOT_ENOUGH_MEMORY */ : NO_ERROR;
}
static DWORD cancel_connection(const char *name)
{
    DWORD r = ERROR_NOT_CONNECTED;
    pthread_mutex_lock(&lock);
    for (int i = 0; name && i < 64; i++)
        if (connections[i] && !strcasecmp(connections[i], name)) { free(connections[i]); connections[i] = NULL; r = NO_ERROR; }
    pthread_mutex_unlock(&lock);
    return r;
}
static DWORD set_last(DWORD r) { errno = (int)r; return r; }

EXPORT DWORD WNetAddConnection2A(NETRESOURCEA *nr, const char *password, const char *user, DWORD flags)
{
    (void)password; (void)user; (void)flags;
    return set_last(nr ? add_connection(nr->dwType, nr->lpLocalName, nr->lpRemoteName) : ERROR_INVALID_PARAMETER);
}
EXPORT DWORD WNetAddConnection2W(NETRESOURCEW *nr, const WCHAR *password, const WCHAR *user, DWORD flags)
{
    (void)password; (void)user; (void)flags;
    if (!nr) return set_last(ERROR_INVALID_PARAMETER);
    char *l = w2u(nr->lpLocalName), *r = w2u(nr->lpRemoteName);
    DWORD res = add_connection(nr->dwType, l, r);
    free(l); free(r);
    return set_last(res);
}
EXPORT DWORD WNetCancelConnection2A(const char *name, DWORD flags, BOOL force)
{
    (void)flags; (void)force;
    return set_last(cancel_connection(name));
}
EXPORT DWORD WNetCancelConnection2W(const WCHAR *name, DWORD flags, BOOL force)
{
    (void)flags; (void)force;
    char *n = w2u(name);
    DWORD r = cancel_connection(n);
    free(n);
    return set_last(r);
}

/* ================= msi ================= */
/* The WindowsInstaller.Installer stand-in holds no MSI handles open between calls: none to close. */
EXPORT DWORD MsiCloseAllHandles(void) { return 0; }
