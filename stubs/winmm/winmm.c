/*
 * Stand-in for Windows' multimedia library winmm.dll, which can't be had here.
 *
 * IXRAVEL reaches winmm.dll through VB "Declare ... Lib" statements; under Mono on
 * Linux those resolve to this shared library (build/libwinmm.so, plus the alias
 * build/libWinmm.so for the one Declare that spells it "Winmm.dll").  Only the
 * entry points the program uses are provided:
 *
 *   timeSetEvent / timeKillEvent      multimedia timer, one thread per timer
 *   midiOut*                          one output device; every short message is
 *                                     appended as a text line to $IXRAVEL_MIDI_OUT
 *   midiIn*                           one input device; messages are read as text
 *                                     lines from $IXRAVEL_MIDI_IN (file or FIFO)
 *   mciSendStringA / mciGetErrorStringA
 *                                     a MIDI-file sequencer ("open/play/pause/stop/
 *                                     close/status ... mode") that plays standard
 *                                     MIDI files into the same MIDI-out text log
 *
 * Text formats
 *   $IXRAVEL_MIDI_OUT, one line per message:  "<ms> <status> <data1> <data2>\n"
 *     ms = whole milliseconds since this library was loaded (monotonic clock),
 *     the three bytes as two-digit uppercase hex, e.g. "1532 90 3C 64".
 *     Without the variable, messages are dropped.
 *   $IXRAVEL_MIDI_IN, one message per line: 1 to 3 hex bytes, e.g. "90 3C 64".
 *     Blank lines are skipped, '#' starts a comment.  A regular file is read from
 *     the start and then watched for appended lines; a FIFO is reopened after each
 *     writer closes it.
 *
 * Handles handed out by the open functions are small numbers (below 2^31) and are
 * written to the caller's handle variable as 32 bits, so the caller may declare
 * the handle either "ByRef Integer" or "ByRef IntPtr" (initialised to zero).
 * Threads that call back into the program are waited for by the stop functions
 * only for a bounded time (see STOP_WAIT_MS) so a callback that is itself waiting
 * for the stopping thread cannot deadlock it; no new callback starts once a stop
 * function has returned.
 */
#define _GNU_SOURCE
#include <ctype.h>
#include <errno.h>
#include <fcntl.h>
#include <poll.h>
#include <pthread.h>
#include <stdarg.h>
#include <stdatomic.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sys/stat.h>
#include <time.h>
#include <unistd.h>

#define WINAPI __attribute__((visibility("default")))

typedef uint8_t BYTE;
typedef uint16_t WORD;
typedef uint32_t UINT;
typedef uint32_t DWORD;
typedef uint32_t MMRESULT;
typedef uintptr_t DWORD_PTR;
typedef uintptr_t UINT_PTR;
typedef uintptr_t HANDLE_PTR;   /* HMIDIOUT, HMIDIIN, HWND */

/* Result codes (mmsystem.h values). */
#define MMSYSERR_NOERROR      0
#define MMSYSERR_ERROR        1
#define MMSYSERR_BADDEVICEID  2
#define MMSYSERR_ALLOCATED    4
#define MMSYSERR_INVALHANDLE  5
#define MMSYSERR_NOMEM        7
#define MMSYSERR_INVALFLAG   10
#define MMSYSERR_INVALPARAM  11
#define TIMERR_NOCANDO       97

#define TIME_PERIODIC            0x0001
#define TIME_CALLBACK_EVENT_SET  0x0010
#define TIME_CALLBACK_EVENT_PULSE 0x0020
#define TIME_KILL_SYNCHRONOUS    0x0100

#define CALLBACK_TYPEMASK  0x00070000u
#define CALLBACK_NULL      0x00000000u
#define CALLBACK_FUNCTION  0x00030000u

#define MIM_OPEN   0x3C1
#define MIM_CLOSE  0x3C2
#define MIM_DATA   0x3C3
#define MOM_OPEN   0x3C7
#define MOM_CLOSE  0x3C8

#define MIDI_MAPPER 0xFFFFFFFFu

/* How long a stop function waits for a thread that may be inside a callback. */
#define STOP_WAIT_MS 200
/* Longest single sleep of a worker thread, so a stop request is seen quickly. */
#define SLICE_NS (10 * 1000000LL)

/* ------------------------------------------------------------------------ */
/* Clock                                                                    */

static int64_t g_load_ns;

static int64_t now_ns(void)
{
    struct timespec ts;
    clock_gettime(CLOCK_MONOTONIC, &ts);
    return (int64_t)ts.tv_sec * 1000000000LL + ts.tv_nsec;
}

__attribute__((constructor)) static void winmm_loaded(void)
{
    g_load_ns = now_ns();
}

static struct timespec ns_to_ts(int64_t ns)
{
    struct timespec ts;
    ts.tv_sec = ns / 1000000000LL;
    ts.tv_nsec = ns % 1000000000LL;
    return ts;
}

/* Sleeps until the monotonic time 'until_ns' or until *stop is set, whichever
 * comes first; returns nonzero when stopped. */
static int sleep_until(int64_t until_ns, atomic_int *stop)
{
    for (;;) {
        if (atomic_load(stop))
            return 1;
        int64_t now = now_ns();
        if (now >= until_ns)
            return 0;
        int64_t target = until_ns - now > SLICE_NS ? now + SLICE_NS : until_ns;
        struct timespec ts = ns_to_ts(target);
        clock_nanosleep(CLOCK_MONOTONIC, TIMER_ABSTIME, &ts, NULL);
    }
}

static void copy_cstr(char *dst, size_t cap, const char *src)
{
    if (!dst || cap == 0)
        return;
    size_t n = strlen(src);
    if (n >= cap)
        n = cap - 1;
    memcpy(dst, src, n);
    dst[n] = '\0';
}

/* Writes a handle value into the caller's handle variable (see the header). */
static void store_handle(void *out, UINT value)
{
    memcpy(out, &value, sizeof value);
}

/* ------------------------------------------------------------------------ */
/* Worker threads                                                           */
/*
 * A job is a thread owned by some object.  The owner stops it with job_stop(),
 * after which the owner no longer holds the job: either the thread was joined
 * and the job destroyed, or (stopped from its own thread, or the wait timed out)
 * the thread destroys the job itself when its body returns.
 */
struct job {
    pthread_t thread;
    atomic_int stop;
    int finished;   /* body returned; whoever holds the job destroys it */
    int orphaned;   /* nobody holds the job; the thread destroys it     */
    void (*destroy)(struct job *);
};

static pthread_mutex_t g_job_lock = PTHREAD_MUTEX_INITIALIZER;
static __thread struct job *t_current_job;

static int job_start(struct job *j, void *(*body)(void *), void (*destroy)(struct job *))
{
    atomic_init(&j->stop, 0);
    j->finished = 0;
    j->orphaned = 0;
    j->destroy = destroy;
    return pthread_create(&j->thread, NULL, body, j);
}

/* Last thing a job body calls. */
static void job_finish(struct job *j)
{
    pthread_mutex_lock(&g_job_lock);
    int orphaned = j->orphaned;
    if (!orphaned)
        j->finished = 1;
    pthread_mutex_unlock(&g_job_lock);
    if (orphaned)
        j->destroy(j);
}

/* Detaches a job nobody will stop (its thread will destroy it). */
static void job_disown(struct job *j)
{
    pthread_mutex_lock(&g_job_lock);
    /* Read under the lock: once orphaned, j may be freed at any moment. */
    pthread_t thread = (t_current_job == j) ? pthread_self() : j->thread;
    int finished = j->finished;
    if (!finished)
        j->orphaned = 1;
    pthread_mutex_unlock(&g_job_lock);
    pthread_detach(thread);
    if (finished)
        j->destroy(j);
}

/* Stops a job.  wait_ms < 0 waits as long as it takes. */
static void job_stop(struct job *j, int wait_ms)
{
    atomic_store(&j->stop, 1);
    if (t_current_job == j) {           /* called from the job's own callback */
        job_disown(j);
        return;
    }
    if (wait_ms < 0) {
        pthread_join(j->thread, NULL);
        j->destroy(j);
        return;
    }
    struct timespec deadline;
    clock_gettime(CLOCK_REALTIME, &deadline);
    deadline.tv_sec += wait_ms / 1000;
    deadline.tv_nsec += (long)(wait_ms % 1000) * 1000000L;
    if (deadline.tv_nsec >= 1000000000L) {
        deadline.tv_sec++;
        deadline.tv_nsec -= 1000000000L;
    }
    if (pthread_timedjoin_np(j->thread, NULL, &deadline) == 0) {
        j->destroy(j);
        return;
    }
    job_disown(j);
}

static void job_free(struct job *j)
{
    free(j);
}

/* ------------------------------------------------------------------------ */
/* Multimedia timers                                                        */

typedef void (*TIMECALLBACK)(UINT id, UINT msg, DWORD_PTR user, DWORD_PTR dw1, DWORD_PTR dw2);

struct mm_timer {
    struct job job;             /* first member: a job pointer is a timer pointer */
    struct mm_timer *next;
    UINT id;
    UINT delay_ms;
    UINT flags;
    TIMECALLBACK fn;
    DWORD_PTR user;
};

static pthread_mutex_t g_timer_lock = PTHREAD_MUTEX_INITIALIZER;
static struct mm_timer *g_timers;
static UINT g_next_timer_id = 1;

/* Unlinks the timer with this id; returns it or NULL.  Caller holds g_timer_lock. */
static struct mm_timer *timer_unlink(UINT id)
{
    for (struct mm_timer **p = &g_timers; *p; p = &(*p)->next) {
        if ((*p)->id == id) {
            struct mm_timer *t = *p;
            *p = t->next;
            return t;
        }
    }
    return NULL;
}

static void *timer_thread(void *arg)
{
    struct mm_timer *t = arg;
    t_current_job = &t->job;
    int64_t period = (int64_t)t->delay_ms * 1000000LL;
    int64_t due = now_ns();
    for (;;) {
        /* The schedule is absolute: a late tick is still delivered, right away,
         * and the ones after it keep their original times. */
        due += period;
        if (sleep_until(due, &t->job.stop))
            break;
        t->fn(t->id, 0, t->user, 0, 0);
        if (!(t->flags & TIME_PERIODIC))
            break;
    }
    if (!(t->flags & TIME_PERIODIC)) {
        /* A one-shot timer is gone once it has fired. */
        pthread_mutex_lock(&g_timer_lock);
        struct mm_timer *self = timer_unlink(t->id);
        pthread_mutex_unlock(&g_timer_lock);
        if (self)
            job_disown(&t->job);
    }
    job_finish(&t->job);
    return NULL;
}

WINAPI UINT timeSetEvent(UINT uDelay, UINT uResolution, TIMECALLBACK fptc, DWORD_PTR dwUser, UINT fuEvent)
{
    (void)uResolution;
    if (!fptc || uDelay < 1 || uDelay > 1000000)
        return 0;
    if (fuEvent & (TIME_CALLBACK_EVENT_SET | TIME_CALLBACK_EVENT_PULSE))
        return 0;   /* event-handle timers are not supported, only callbacks */
    struct mm_timer *t = calloc(1, sizeof *t);
    if (!t)
        return 0;
    t->delay_ms = uDelay;
    t->flags = fuEvent;
    t->fn = fptc;
    t->user = dwUser;

    pthread_mutex_lock(&g_timer_lock);
    t->id = g_next_timer_id++;
    if (g_next_timer_id == 0 || g_next_timer_id > 0x7FFFFFFF)
        g_next_timer_id = 1;
    t->next = g_timers;
    g_timers = t;
    /* Started under the lock so the thread cannot unlink itself before it is listed. */
    if (job_start(&t->job, timer_thread, job_free) != 0) {
        g_timers = t->next;
        pthread_mutex_unlock(&g_timer_lock);
        free(t);
        return 0;
    }
    UINT id = t->id;
    pthread_mutex_unlock(&g_timer_lock);
    return id;
}

WINAPI MMRESULT timeKillEvent(UINT uTimerID)
{
    pthread_mutex_lock(&g_timer_lock);
    struct mm_timer *t = timer_unlink(uTimerID);
    pthread_mutex_unlock(&g_timer_lock);
    if (!t)
        return TIMERR_NOCANDO;
    job_stop(&t->job, (t->flags & TIME_KILL_SYNCHRONOUS) ? -1 : STOP_WAIT_MS);
    return MMSYSERR_NOERROR;
}

/* ------------------------------------------------------------------------ */
/* MIDI-out text log                                                        */

static pthread_mutex_t g_out_lock = PTHREAD_MUTEX_INITIALIZER;
static char *g_out_path;
static int g_out_fd = -1;

/* Appends one short message to $IXRAVEL_MIDI_OUT (reopened if the variable changes). */
static void midi_log(DWORD msg)
{
    int64_t ms = (now_ns() - g_load_ns) / 1000000LL;
    char line[64];
    int n = snprintf(line, sizeof line, "%lld %02X %02X %02X\n", (long long)ms,
                     (unsigned)(msg & 0xFF), (unsigned)((msg >> 8) & 0xFF),
                     (unsigned)((msg >> 16) & 0xFF));

    pthread_mutex_lock(&g_out_lock);
    const char *path = getenv("IXRAVEL_MIDI_OUT");
    if (!path || !*path) {
        pthread_mutex_unlock(&g_out_lock);
        return;
    }
    if (g_out_fd < 0 || !g_out_path || strcmp(g_out_path, path) != 0) {
        if (g_out_fd >= 0)
            close(g_out_fd);
        free(g_out_path);
        g_out_path = strdup(path);
        g_out_fd = open(path, O_WRONLY | O_CREAT | O_APPEND | O_CLOEXEC, 0644);
        if (g_out_fd < 0)
            fprintf(stderr, "winmm stand-in: cannot open IXRAVEL_MIDI_OUT %s: %s\n", path, strerror(errno));
    }
    if (g_out_fd >= 0) {
        /* One write per line; O_APPEND keeps lines whole even with other writers. */
        ssize_t done = 0;
        while (done < n) {
            ssize_t w = write(g_out_fd, line + done, (size_t)(n - done));
            if (w < 0) {
                if (errno == EINTR)
                    continue;
                break;
            }
            done += w;
        }
    }
    pthread_mutex_unlock(&g_out_lock);
}

/* ------------------------------------------------------------------------ */
/* MIDI out                                                                 */

typedef struct {
    WORD wMid;
    WORD wPid;
    UINT vDriverVersion;
    char szPname[32];
    WORD wTechnology;
    WORD wVoices;
    WORD wNotes;
    WORD wChannelMask;
    DWORD dwSupport;
} MIDIOUTCAPSA;

typedef struct {
    WORD wMid;
    WORD wPid;
    UINT vDriverVersion;
    char szPname[32];
    DWORD dwSupport;
} MIDIINCAPSA;

_Static_assert(sizeof(MIDIOUTCAPSA) == 52, "MIDIOUTCAPSA layout");
_Static_assert(sizeof(MIDIINCAPSA) == 44, "MIDIINCAPSA layout");

typedef void (*MIDICALLBACK)(HANDLE_PTR h, UINT msg, DWORD_PTR instance, DWORD_PTR p1, DWORD_PTR p2);

#define MAX_OUT_OPEN 16

struct midi_out {
    UINT handle;            /* 0 = slot free */
    MIDICALLBACK cb;        /* only for CALLBACK_FUNCTION */
    DWORD_PTR instance;
};

static pthread_mutex_t g_midi_lock = PTHREAD_MUTEX_INITIALIZER;
static struct midi_out g_outs[MAX_OUT_OPEN];
static UINT g_out_serial;
static DWORD g_out_volume = 0xFFFFFFFFu;

static struct midi_out *out_find(HANDLE_PTR h)
{
    UINT v = (UINT)h;
    if (v == 0)
        return NULL;
    for (int i = 0; i < MAX_OUT_OPEN; i++)
        if (g_outs[i].handle == v)
            return &g_outs[i];
    return NULL;
}

WINAPI UINT midiOutGetNumDevs(void)
{
    return 1;
}

WINAPI MMRESULT midiOutGetDevCapsA(UINT_PTR uDeviceID, MIDIOUTCAPSA *pmoc, UINT cbmoc)
{
    UINT dev = (UINT)uDeviceID;
    if (dev != 0 && dev != MIDI_MAPPER)
        return MMSYSERR_BADDEVICEID;
    if (!pmoc)
        return MMSYSERR_INVALPARAM;
    MIDIOUTCAPSA caps;
    memset(&caps, 0, sizeof caps);
    caps.wMid = 1;                  /* MM_MICROSOFT */
    caps.wPid = 102;
    caps.vDriverVersion = 0x0100;
    copy_cstr(caps.szPname, sizeof caps.szPname, "Microsoft GS Wavetable Synth");
    caps.wTechnology = 7;           /* MOD_SWSYNTH */
    caps.wVoices = 32;
    caps.wNotes = 32;
    caps.wChannelMask = 0xFFFF;
    caps.dwSupport = 0x0001;        /* MIDICAPS_VOLUME */
    memcpy(pmoc, &caps, cbmoc < sizeof caps ? cbmoc : sizeof caps);
    return MMSYSERR_NOERROR;
}

WINAPI MMRESULT midiOutOpen(void *phmo, UINT uDeviceID, DWORD_PTR dwCallback, DWORD_PTR dwInstance, DWORD fdwOpen)
{
    if (!phmo)
        return MMSYSERR_INVALPARAM;
    if (uDeviceID != 0 && uDeviceID != MIDI_MAPPER)
        return MMSYSERR_BADDEVICEID;
    DWORD type = fdwOpen & CALLBACK_TYPEMASK;
    if (type != CALLBACK_NULL && type != CALLBACK_FUNCTION)
        return MMSYSERR_INVALFLAG;

    pthread_mutex_lock(&g_midi_lock);
    struct midi_out *slot = NULL;
    for (int i = 0; i < MAX_OUT_OPEN; i++)
        if (g_outs[i].handle == 0) {
            slot = &g_outs[i];
            break;
        }
    if (!slot) {
        pthread_mutex_unlock(&g_midi_lock);
        return MMSYSERR_ALLOCATED;
    }
    g_out_serial = (g_out_serial + 1) & 0xFFFF;
    slot->handle = 0x10000u | g_out_serial;
    slot->cb = (type == CALLBACK_FUNCTION) ? (MIDICALLBACK)dwCallback : NULL;
    slot->instance = dwInstance;
    UINT handle = slot->handle;
    MIDICALLBACK cb = slot->cb;
    pthread_mutex_unlock(&g_midi_lock);

    store_handle(phmo, handle);
    if (cb)
        cb(handle, MOM_OPEN, dwInstance, 0, 0);
    return MMSYSERR_NOERROR;
}

WINAPI MMRESULT midiOutShortMsg(HANDLE_PTR hmo, DWORD dwMsg)
{
    pthread_mutex_lock(&g_midi_lock);
    int ok = out_find(hmo) != NULL;
    pthread_mutex_unlock(&g_midi_lock);
    if (!ok)
        return MMSYSERR_INVALHANDLE;
    midi_log(dwMsg);
    return MMSYSERR_NOERROR;
}

WINAPI MMRESULT midiOutReset(HANDLE_PTR hmo)
{
    pthread_mutex_lock(&g_midi_lock);
    int ok = out_find(hmo) != NULL;
    pthread_mutex_unlock(&g_midi_lock);
    return ok ? MMSYSERR_NOERROR : MMSYSERR_INVALHANDLE;
}

WINAPI MMRESULT midiOutClose(HANDLE_PTR hmo)
{
    pthread_mutex_lock(&g_midi_lock);
    struct midi_out *o = out_find(hmo);
    if (!o) {
        pthread_mutex_unlock(&g_midi_lock);
        return MMSYSERR_INVALHANDLE;
    }
    MIDICALLBACK cb = o->cb;
    DWORD_PTR instance = o->instance;
    UINT handle = o->handle;
    memset(o, 0, sizeof *o);
    pthread_mutex_unlock(&g_midi_lock);
    if (cb)
        cb(handle, MOM_CLOSE, instance, 0, 0);
    return MMSYSERR_NOERROR;
}

/* hmo may be an open handle or a device id, as on Windows. */
WINAPI MMRESULT midiOutSetVolume(HANDLE_PTR hmo, DWORD dwVolume)
{
    (void)hmo;
    pthread_mutex_lock(&g_midi_lock);
    g_out_volume = dwVolume;
    pthread_mutex_unlock(&g_midi_lock);
    return MMSYSERR_NOERROR;
}

WINAPI MMRESULT midiOutGetVolume(HANDLE_PTR hmo, DWORD *pdwVolume)
{
    (void)hmo;
    if (!pdwVolume)
        return MMSYSERR_INVALPARAM;
    pthread_mutex_lock(&g_midi_lock);
    *pdwVolume = g_out_volume;
    pthread_mutex_unlock(&g_midi_lock);
    return MMSYSERR_NOERROR;
}

/* ------------------------------------------------------------------------ */
/* MIDI in                                                                  */

struct midi_in_reader {
    struct job job;             /* first member */
    char *path;                 /* NULL: no input configured */
    int64_t start_ns;
    UINT handle;
    MIDICALLBACK cb;
    DWORD_PTR instance;
};

static struct {
    UINT handle;                /* 0 = closed */
    MIDICALLBACK cb;
    DWORD_PTR instance;
    struct midi_in_reader *reader;
} g_in;
static UINT g_in_serial;

static void reader_free(struct job *j)
{
    struct midi_in_reader *r = (struct midi_in_reader *)j;
    free(r->path);
    free(r);
}

/* One MIDI-in message on its way into the program. */
struct in_call {
    struct midi_in_reader *r;
    DWORD msg, stamp;
};

static void *in_call_thread(void *arg)
{
    struct in_call *c = arg;
    c->r->cb(c->r->handle, MIM_DATA, c->r->instance, c->msg, c->stamp);
    return NULL;
}

/* Parses one input line and delivers it.  Each message is delivered on a thread of
 * its own that ends with the callback: Mono's exit waits for every thread that has
 * called into the program, and the reader lives on until the device is closed. */
static void reader_line(struct midi_in_reader *r, char *line)
{
    char *hash = strchr(line, '#');
    if (hash)
        *hash = '\0';
    BYTE bytes[3];
    int count = 0, bad = 0;
    char *save = NULL;
    for (char *tok = strtok_r(line, " \t\r\n,", &save); tok; tok = strtok_r(NULL, " \t\r\n,", &save)) {
        if (tok[0] == '0' && (tok[1] == 'x' || tok[1] == 'X'))
            tok += 2;
        char *end;
        unsigned long v = strtoul(tok, &end, 16);
        if (*tok == '\0' || *end != '\0' || v > 0xFF || count == 3) {
            bad = 1;
            break;
        }
        bytes[count++] = (BYTE)v;
    }
    if (count == 0 && !bad)
        return;                 /* blank or comment */
    if (bad || count == 0) {
        fprintf(stderr, "winmm stand-in: IXRAVEL_MIDI_IN line ignored (want 1-3 hex bytes)\n");
        return;
    }
    DWORD msg = bytes[0];
    if (count > 1)
        msg |= (DWORD)bytes[1] << 8;
    if (count > 2)
        msg |= (DWORD)bytes[2] << 16;
    DWORD stamp = (DWORD)((now_ns() - r->start_ns) / 1000000LL);
    struct in_call call = { r, msg, stamp };
    pthread_t t;
    if (r->cb && !atomic_load(&r->job.stop) && pthread_create(&t, NULL, in_call_thread, &call) == 0)
        pthread_join(t, NULL);
}

static void *reader_thread(void *arg)
{
    struct midi_in_reader *r = arg;
    t_current_job = &r->job;
    char buf[4096];
    char line[1024];
    size_t len = 0;
    int overlong = 0;
    int fd = -1, fifo = 0;
    dev_t dev = 0;
    ino_t ino = 0;
    int64_t last_data = 0, last_check = 0;

    while (!atomic_load(&r->job.stop)) {
        if (!r->path) {
            sleep_until(now_ns() + SLICE_NS, &r->job.stop);
            continue;
        }
        if (fd < 0) {
            fd = open(r->path, O_RDONLY | O_NONBLOCK | O_CLOEXEC);
            if (fd < 0) {           /* not there yet: try again shortly */
                sleep_until(now_ns() + 5 * SLICE_NS, &r->job.stop);
                continue;
            }
            struct stat st;
            fstat(fd, &st);
            fifo = S_ISFIFO(st.st_mode);
            dev = st.st_dev;
            ino = st.st_ino;
            len = 0;
            overlong = 0;
        }
        if (fifo) {
            struct pollfd p = { .fd = fd, .events = POLLIN };
            if (poll(&p, 1, (int)(SLICE_NS / 1000000LL)) <= 0)
                continue;
        }
        ssize_t n = read(fd, buf, sizeof buf);
        if (n < 0 && (errno == EINTR || errno == EAGAIN)) {
            if (!fifo)
                sleep_until(now_ns() + SLICE_NS, &r->job.stop);
            continue;
        }
        if (n > 0) {
            last_data = now_ns();
            for (ssize_t i = 0; i < n; i++) {
                char c = buf[i];
                if (c == '\n') {
                    line[len] = '\0';
                    if (!overlong)
                        reader_line(r, line);
                    len = 0;
                    overlong = 0;
                } else if (len + 1 < sizeof line) {
                    line[len++] = c;
                } else {
                    overlong = 1;
                }
            }
            continue;
        }
        /* End of data.  A last line without a newline counts once the source is
         * closed (FIFO) or has been quiet for a while (regular file). */
        int64_t now = now_ns();
        if (len > 0 && (fifo || n < 0 || now - last_data > 10 * SLICE_NS)) {
            line[len] = '\0';
            if (!overlong)
                reader_line(r, line);
            len = 0;
            overlong = 0;
        }
        if (fifo || n < 0) {        /* writer went away: wait for the next one */
            close(fd);
            fd = -1;
            continue;
        }
        /* Regular file at its end: watch for appends, truncation or replacement. */
        if (now - last_check > 10 * SLICE_NS) {
            last_check = now;
            struct stat st;
            off_t pos = lseek(fd, 0, SEEK_CUR);
            if (stat(r->path, &st) != 0 || st.st_dev != dev || st.st_ino != ino) {
                close(fd);
                fd = -1;
                continue;
            }
            if (st.st_size < pos)
                lseek(fd, 0, SEEK_SET);
        }
        sleep_until(now + SLICE_NS, &r->job.stop);
    }
    if (fd >= 0)
        close(fd);
    job_finish(&r->job);
    return NULL;
}

/* Takes the running reader away from the device; caller holds g_midi_lock. */
static struct midi_in_reader *in_take_reader(void)
{
    struct midi_in_reader *r = g_in.reader;
    g_in.reader = NULL;
    return r;
}

WINAPI UINT midiInGetNumDevs(void)
{
    return 1;
}

WINAPI MMRESULT midiInGetDevCapsA(UINT_PTR uDeviceID, MIDIINCAPSA *pmic, UINT cbmic)
{
    if ((UINT)uDeviceID != 0)
        return MMSYSERR_BADDEVICEID;
    if (!pmic)
        return MMSYSERR_INVALPARAM;
    MIDIINCAPSA caps;
    memset(&caps, 0, sizeof caps);
    caps.wMid = 0xFF;
    caps.wPid = 0xFF;
    caps.vDriverVersion = 0x0100;
    copy_cstr(caps.szPname, sizeof caps.szPname, "USB Midi Cable");
    caps.dwSupport = 0;
    memcpy(pmic, &caps, cbmic < sizeof caps ? cbmic : sizeof caps);
    return MMSYSERR_NOERROR;
}

WINAPI MMRESULT midiInOpen(void *phmi, UINT uDeviceID, DWORD_PTR dwCallback, DWORD_PTR dwInstance, DWORD fdwOpen)
{
    if (!phmi)
        return MMSYSERR_INVALPARAM;
    if (uDeviceID != 0)
        return MMSYSERR_BADDEVICEID;
    DWORD type = fdwOpen & CALLBACK_TYPEMASK;
    if (type != CALLBACK_NULL && type != CALLBACK_FUNCTION)
        return MMSYSERR_INVALFLAG;

    pthread_mutex_lock(&g_midi_lock);
    if (g_in.handle != 0) {
        pthread_mutex_unlock(&g_midi_lock);
        return MMSYSERR_ALLOCATED;
    }
    g_in_serial = (g_in_serial + 1) & 0xFFFF;
    g_in.handle = 0x20000u | g_in_serial;
    g_in.cb = (type == CALLBACK_FUNCTION) ? (MIDICALLBACK)dwCallback : NULL;
    g_in.instance = dwInstance;
    g_in.reader = NULL;
    UINT handle = g_in.handle;
    MIDICALLBACK cb = g_in.cb;
    pthread_mutex_unlock(&g_midi_lock);

    store_handle(phmi, handle);
    if (cb)
        cb(handle, MIM_OPEN, dwInstance, 0, 0);
    return MMSYSERR_NOERROR;
}

WINAPI MMRESULT midiInStart(HANDLE_PTR hmi)
{
    pthread_mutex_lock(&g_midi_lock);
    if (g_in.handle == 0 || (UINT)hmi != g_in.handle) {
        pthread_mutex_unlock(&g_midi_lock);
        return MMSYSERR_INVALHANDLE;
    }
    if (g_in.reader) {
        pthread_mutex_unlock(&g_midi_lock);
        return MMSYSERR_NOERROR;
    }
    struct midi_in_reader *r = calloc(1, sizeof *r);
    if (!r) {
        pthread_mutex_unlock(&g_midi_lock);
        return MMSYSERR_NOMEM;
    }
    const char *path = getenv("IXRAVEL_MIDI_IN");
    r->path = (path && *path) ? strdup(path) : NULL;
    r->start_ns = now_ns();
    r->handle = g_in.handle;
    r->cb = g_in.cb;
    r->instance = g_in.instance;
    if (job_start(&r->job, reader_thread, reader_free) != 0) {
        pthread_mutex_unlock(&g_midi_lock);
        reader_free(&r->job);
        return MMSYSERR_NOMEM;
    }
    g_in.reader = r;
    pthread_mutex_unlock(&g_midi_lock);
    return MMSYSERR_NOERROR;
}

static MMRESULT in_stop(HANDLE_PTR hmi)
{
    pthread_mutex_lock(&g_midi_lock);
    if (g_in.handle == 0 || (UINT)hmi != g_in.handle) {
        pthread_mutex_unlock(&g_midi_lock);
        return MMSYSERR_INVALHANDLE;
    }
    struct midi_in_reader *r = in_take_reader();
    pthread_mutex_unlock(&g_midi_lock);
    if (r)
        job_stop(&r->job, STOP_WAIT_MS);
    return MMSYSERR_NOERROR;
}

WINAPI MMRESULT midiInStop(HANDLE_PTR hmi)
{
    return in_stop(hmi);
}

WINAPI MMRESULT midiInReset(HANDLE_PTR hmi)
{
    return in_stop(hmi);
}

WINAPI MMRESULT midiInClose(HANDLE_PTR hmi)
{
    pthread_mutex_lock(&g_midi_lock);
    if (g_in.handle == 0 || (UINT)hmi != g_in.handle) {
        pthread_mutex_unlock(&g_midi_lock);
        return MMSYSERR_INVALHANDLE;
    }
    struct midi_in_reader *r = in_take_reader();
    UINT handle = g_in.handle;
    MIDICALLBACK cb = g_in.cb;
    DWORD_PTR instance = g_in.instance;
    g_in.handle = 0;
    g_in.cb = NULL;
    g_in.instance = 0;
    pthread_mutex_unlock(&g_midi_lock);
    if (r)
        job_stop(&r->job, STOP_WAIT_MS);
    if (cb)
        cb(handle, MIM_CLOSE, instance, 0, 0);
    return MMSYSERR_NOERROR;
}

/* ------------------------------------------------------------------------ */
/* Standard MIDI file                                                       */

struct smf_event {
    uint64_t tick;
    uint32_t seq;               /* file order, breaks ties between equal ticks */
    uint32_t tempo;             /* for tempo events: microseconds per quarter note */
    DWORD msg;                  /* channel message, packed as for midiOutShortMsg */
    int is_tempo;
    int64_t time_us;            /* filled in after sorting */
};

struct smf {
    struct smf_event *ev;
    size_t count, cap;
};

static int smf_push(struct smf *s, const struct smf_event *e)
{
    if (s->count == s->cap) {
        size_t cap = s->cap ? s->cap * 2 : 256;
        struct smf_event *n = realloc(s->ev, cap * sizeof *n);
        if (!n)
            return -1;
        s->ev = n;
        s->cap = cap;
    }
    s->ev[s->count++] = *e;
    return 0;
}

static uint32_t be32(const BYTE *p) { return (uint32_t)p[0] << 24 | (uint32_t)p[1] << 16 | (uint32_t)p[2] << 8 | p[3]; }
static uint32_t be16(const BYTE *p) { return (uint32_t)p[0] << 8 | p[1]; }
static uint32_t le32(const BYTE *p) { return (uint32_t)p[3] << 24 | (uint32_t)p[2] << 16 | (uint32_t)p[1] << 8 | p[0]; }

/* Reads a variable-length quantity; returns -1 if it runs off the end. */
static int read_vlq(const BYTE *p, size_t end, size_t *pos, uint32_t *out)
{
    uint32_t v = 0;
    for (int i = 0; i < 4; i++) {
        if (*pos >= end)
            return -1;
        BYTE b = p[(*pos)++];
        v = (v << 7) | (b & 0x7F);
        if (!(b & 0x80)) {
            *out = v;
            return 0;
        }
    }
    return -1;
}

/* Adds one track's events, starting at tick 'base'; returns the track's last tick. */
static uint64_t smf_track(struct smf *s, const BYTE *p, size_t start, size_t end, uint64_t base, uint32_t *seq)
{
    size_t pos = start;
    uint64_t tick = base;
    BYTE running = 0;
    while (pos < end) {
        uint32_t delta;
        if (read_vlq(p, end, &pos, &delta) != 0)
            break;
        tick += delta;
        if (pos >= end)
            break;
        BYTE st = p[pos];
        if (st >= 0x80)
            pos++;
        else if (running)
            st = running;
        else
            break;                  /* data byte with no status to run on */

        struct smf_event e;
        memset(&e, 0, sizeof e);
        e.tick = tick;
        if (st < 0xF0) {
            int ndata = (st & 0xE0) == 0xC0 ? 1 : 2;   /* Cx, Dx carry one data byte */
            if (pos + (size_t)ndata > end)
                break;
            running = st;
            e.msg = st | (DWORD)p[pos] << 8;
            if (ndata == 2)
                e.msg |= (DWORD)p[pos + 1] << 16;
            pos += (size_t)ndata;
            e.seq = (*seq)++;
            if (smf_push(s, &e) != 0)
                break;
        } else if (st == 0xF0 || st == 0xF7) {
            uint32_t n;
            if (read_vlq(p, end, &pos, &n) != 0 || n > end - pos)
                break;
            pos += n;               /* system exclusive: not a short message, skipped */
        } else if (st == 0xFF) {
            if (pos >= end)
                break;
            BYTE type = p[pos++];
            uint32_t n;
            if (read_vlq(p, end, &pos, &n) != 0 || n > end - pos)
                break;
            if (type == 0x2F)
                break;              /* end of track */
            if (type == 0x51 && n >= 3) {
                e.is_tempo = 1;
                e.tempo = (uint32_t)p[pos] << 16 | (uint32_t)p[pos + 1] << 8 | p[pos + 2];
                e.seq = (*seq)++;
                if (e.tempo > 0 && smf_push(s, &e) != 0)
                    break;
            }
            pos += n;
        } else {
            break;                  /* F1-F6, F8-FE never appear in a file */
        }
    }
    return tick;
}

static int smf_cmp(const void *a, const void *b)
{
    const struct smf_event *x = a, *y = b;
    if (x->tick != y->tick)
        return x->tick < y->tick ? -1 : 1;
    return x->seq < y->seq ? -1 : x->seq > y->seq;
}

/* Parses a standard MIDI file (or RIFF RMID) into events with times; 0 on success. */
static int smf_load(const BYTE *data, size_t size, struct smf *out)
{
    memset(out, 0, sizeof *out);
    if (size >= 12 && memcmp(data, "RIFF", 4) == 0 && memcmp(data + 8, "RMID", 4) == 0) {
        size_t pos = 12;
        int found = 0;
        while (pos + 8 <= size) {
            uint32_t n = le32(data + pos + 4);
            if (memcmp(data + pos, "data", 4) == 0) {
                data += pos + 8;
                size = n < size - pos - 8 ? n : size - pos - 8;
                found = 1;
                break;
            }
            pos += 8 + (size_t)n + (n & 1);
        }
        if (!found)
            return -1;
    }
    if (size < 14 || memcmp(data, "MThd", 4) != 0)
        return -1;
    uint32_t hlen = be32(data + 4);
    if (hlen < 6 || hlen > size - 8)
        return -1;
    uint32_t format = be16(data + 8);
    uint32_t division = be16(data + 12);
    if (format > 2 || division == 0)
        return -1;

    uint32_t seq = 0;
    uint64_t base = 0;
    size_t pos = 8 + hlen;
    while (pos + 8 <= size) {
        uint32_t n = be32(data + pos + 4);
        size_t start = pos + 8;
        size_t end = n > size - start ? size : start + n;
        if (memcmp(data + pos, "MTrk", 4) == 0) {
            uint64_t last = smf_track(out, data, start, end, base, &seq);
            if (format == 2)
                base = last;        /* format 2: independent songs, one after another */
        }
        pos = end;
    }
    if (out->count > 1)
        qsort(out->ev, out->count, sizeof *out->ev, smf_cmp);

    if (division & 0x8000) {
        /* SMPTE time: frames per second times ticks per frame. */
        int fps = -(int)(int8_t)(division >> 8);
        int tpf = (int)(division & 0xFF);
        double per_sec = (fps == 29 ? 29.97 : (double)fps) * (tpf ? tpf : 1);
        for (size_t i = 0; i < out->count; i++)
            out->ev[i].time_us = (int64_t)((double)out->ev[i].tick * 1e6 / per_sec);
    } else {
        /* Musical time: accumulate microseconds*division to avoid rounding drift. */
        uint64_t tempo = 500000, last_tick = 0;
        unsigned __int128 acc = 0;
        for (size_t i = 0; i < out->count; i++) {
            struct smf_event *e = &out->ev[i];
            acc += (unsigned __int128)(e->tick - last_tick) * tempo;
            last_tick = e->tick;
            e->time_us = (int64_t)(acc / division);
            if (e->is_tempo)
                tempo = e->tempo;
        }
    }
    return 0;
}

/* ------------------------------------------------------------------------ */
/* MCI sequencer                                                            */

/* MCI error codes (MCIERR_BASE = 256). */
#define MCIERR_INVALID_DEVICE_ID        257
#define MCIERR_UNRECOGNIZED_KEYWORD     259
#define MCIERR_UNRECOGNIZED_COMMAND     261
#define MCIERR_INVALID_DEVICE_NAME      263
#define MCIERR_OUT_OF_MEMORY            264
#define MCIERR_MISSING_COMMAND_STRING   267
#define MCIERR_PARAM_OVERFLOW           268
#define MCIERR_MISSING_STRING_ARGUMENT  269
#define MCIERR_MISSING_PARAMETER        273
#define MCIERR_FILE_NOT_FOUND           275
#define MCIERR_DUPLICATE_ALIAS          289
#define MCIERR_INVALID_FILE             296

static const struct {
    DWORD code;
    const char *text;
} g_mci_errors[] = {
    { 0, "The command completed without error." },
    { MCIERR_INVALID_DEVICE_ID, "The device identifier is not valid." },
    { MCIERR_UNRECOGNIZED_KEYWORD, "The command contains a keyword this device does not know." },
    { MCIERR_UNRECOGNIZED_COMMAND, "The command is not one this device knows." },
    { MCIERR_INVALID_DEVICE_NAME, "No open device has that name (open it first, or check the alias)." },
    { MCIERR_OUT_OF_MEMORY, "Not enough memory to carry out the command." },
    { MCIERR_MISSING_COMMAND_STRING, "No command was given." },
    { MCIERR_PARAM_OVERFLOW, "The reply does not fit in the buffer given for it." },
    { MCIERR_MISSING_STRING_ARGUMENT, "The command needs a string argument that is missing." },
    { MCIERR_MISSING_PARAMETER, "The command needs a parameter that is missing." },
    { MCIERR_FILE_NOT_FOUND, "The file could not be found; check its path and name." },
    { MCIERR_DUPLICATE_ALIAS, "That alias is already used by another open device." },
    { MCIERR_INVALID_FILE, "The file is not a standard MIDI file this sequencer can play." },
};

enum seq_mode { MODE_STOPPED, MODE_PLAYING, MODE_PAUSED };

struct seq_player {
    struct job job;             /* first member */
    const struct smf *song;
    size_t next;                /* index of the next event to send */
    int64_t pos_us;             /* song position when the thread stopped */
    atomic_int done;            /* reached the end of the song */
    BYTE sounding[16][16];      /* note-on bitmap per channel (128 bits) */
};

struct mci_device {
    struct mci_device *next;
    char *alias;
    struct smf song;
    enum seq_mode mode;         /* MODE_PLAYING may have ended: see player->done */
    size_t resume;              /* index of the event to play from */
    int64_t pos_us;
    struct seq_player *player;
    unsigned serial;            /* identifies the device across unlocked waits */
};

static pthread_mutex_t g_mci_lock = PTHREAD_MUTEX_INITIALIZER;
static struct mci_device *g_devices;
static unsigned g_device_serial;

static void send_note_offs(struct seq_player *p)
{
    for (int ch = 0; ch < 16; ch++)
        for (int note = 0; note < 128; note++)
            if (p->sounding[ch][note >> 3] & (1u << (note & 7))) {
                midi_log((DWORD)(0x80 | ch) | (DWORD)note << 8);
                p->sounding[ch][note >> 3] &= (BYTE)~(1u << (note & 7));
            }
}

static void *player_thread(void *arg)
{
    struct seq_player *p = arg;
    const struct smf *s = p->song;
    int64_t t0 = now_ns() - p->pos_us * 1000LL;
    size_t i = p->next;
    for (; i < s->count; i++) {
        const struct smf_event *e = &s->ev[i];
        if (sleep_until(t0 + e->time_us * 1000LL, &p->job.stop))
            break;
        if (e->is_tempo)
            continue;
        DWORD m = e->msg;
        BYTE kind = m & 0xF0, ch = m & 0x0F, note = (m >> 8) & 0x7F, vel = (m >> 16) & 0x7F;
        if (kind == 0x90 && vel > 0)
            p->sounding[ch][note >> 3] |= (BYTE)(1u << (note & 7));
        else if (kind == 0x80 || kind == 0x90)
            p->sounding[ch][note >> 3] &= (BYTE)~(1u << (note & 7));
        midi_log(m);
    }
    p->next = i;
    p->pos_us = (now_ns() - t0) / 1000LL;
    send_note_offs(p);          /* nothing left hanging when stopped early */
    if (i >= s->count)
        atomic_store(&p->done, 1);
    job_finish(&p->job);
    return NULL;
}

static void player_free(struct job *j)
{
    free(j);
}

/* Stops the device's player (if any) and keeps its position.  Holds g_mci_lock. */
static void device_halt(struct mci_device *d)
{
    struct seq_player *p = d->player;
    if (!p)
        return;
    d->player = NULL;
    atomic_store(&p->job.stop, 1);
    pthread_join(p->job.thread, NULL);  /* never calls into the program: safe to wait */
    d->resume = p->next;
    d->pos_us = p->pos_us;
    if (atomic_load(&p->done))
        d->mode = MODE_STOPPED;
    player_free(&p->job);
}

static int device_play(struct mci_device *d)
{
    if (d->mode == MODE_PLAYING && d->player && !atomic_load(&d->player->done))
        return 0;               /* already playing */
    device_halt(d);
    if (d->resume >= d->song.count) {   /* at the end: start over */
        d->resume = 0;
        d->pos_us = 0;
    }
    struct seq_player *p = calloc(1, sizeof *p);
    if (!p)
        return MCIERR_OUT_OF_MEMORY;
    p->song = &d->song;
    p->next = d->resume;
    p->pos_us = d->pos_us;
    atomic_init(&p->done, 0);
    if (job_start(&p->job, player_thread, player_free) != 0) {
        free(p);
        return MCIERR_OUT_OF_MEMORY;
    }
    d->player = p;
    d->mode = MODE_PLAYING;
    return 0;
}

static const char *device_mode(struct mci_device *d)
{
    if (d->mode == MODE_PLAYING && d->player && atomic_load(&d->player->done))
        device_halt(d);         /* finished on its own */
    switch (d->mode) {
    case MODE_PLAYING: return "playing";
    case MODE_PAUSED:  return "paused";
    default:           return "stopped";
    }
}

static void device_close(struct mci_device *d)
{
    device_halt(d);
    for (struct mci_device **pp = &g_devices; *pp; pp = &(*pp)->next)
        if (*pp == d) {
            *pp = d->next;
            break;
        }
    free(d->song.ev);
    free(d->alias);
    free(d);
}

static struct mci_device *device_find(const char *name)
{
    for (struct mci_device *d = g_devices; d; d = d->next)
        if (strcasecmp(d->alias, name) == 0)
            return d;
    return NULL;
}

static struct mci_device *device_find_serial(unsigned serial)
{
    for (struct mci_device *d = g_devices; d; d = d->next)
        if (d->serial == serial)
            return d;
    return NULL;
}

#define MAX_TOKENS 16

/* Splits a command into words; "double quotes" group a word with spaces. */
static int tokenize(char *s, char **tok)
{
    int n = 0;
    while (*s) {
        while (*s && isspace((unsigned char)*s))
            s++;
        if (!*s)
            break;
        if (n == MAX_TOKENS)
            return -1;
        if (*s == '"') {
            tok[n++] = ++s;
            while (*s && *s != '"')
                s++;
        } else {
            tok[n++] = s;
            while (*s && !isspace((unsigned char)*s))
                s++;
        }
        if (*s)
            *s++ = '\0';
    }
    return n;
}

static int reply(char *ret, UINT len, const char *text)
{
    if (!ret || len == 0)
        return 0;
    copy_cstr(ret, len, text);
    return strlen(text) >= len ? MCIERR_PARAM_OVERFLOW : 0;
}

static int mci_open(char **tok, int n, char *ret, UINT len)
{
    if (n < 2)
        return MCIERR_MISSING_PARAMETER;
    char *file = tok[1];
    for (char *c = file; *c; c++)      /* Windows path separators, as the program writes them */
        if (*c == '\\')
            *c = '/';
    const char *alias = file;
    for (int i = 2; i < n; i++) {
        if (strcasecmp(tok[i], "alias") == 0 || strcasecmp(tok[i], "type") == 0) {
            if (i + 1 >= n)
                return MCIERR_MISSING_STRING_ARGUMENT;
            if (strcasecmp(tok[i], "alias") == 0)
                alias = tok[i + 1];
            i++;                /* "type sequencer": the only device here */
        } else if (strcasecmp(tok[i], "shareable") == 0 || strcasecmp(tok[i], "notify") == 0 ||
                   strcasecmp(tok[i], "wait") == 0) {
            /* accepted; opening is synchronous anyway */
        } else {
            return MCIERR_UNRECOGNIZED_KEYWORD;
        }
    }
    if (device_find(alias))
        return MCIERR_DUPLICATE_ALIAS;

    FILE *f = fopen(file, "rb");
    if (!f)
        return MCIERR_FILE_NOT_FOUND;
    BYTE *data = NULL;
    size_t size = 0, cap = 0;
    for (;;) {
        if (size == cap) {
            cap = cap ? cap * 2 : 65536;
            if (cap > (size_t)64 << 20) {
                free(data);
                fclose(f);
                return MCIERR_INVALID_FILE;
            }
            BYTE *nd = realloc(data, cap);
            if (!nd) {
                free(data);
                fclose(f);
                return MCIERR_OUT_OF_MEMORY;
            }
            data = nd;
        }
        size_t got = fread(data + size, 1, cap - size, f);
        if (got == 0)
            break;
        size += got;
    }
    fclose(f);

    struct mci_device *d = calloc(1, sizeof *d);
    if (!d) {
        free(data);
        return MCIERR_OUT_OF_MEMORY;
    }
    int bad = smf_load(data, size, &d->song);
    free(data);
    if (bad) {
        free(d->song.ev);
        free(d);
        return MCIERR_INVALID_FILE;
    }
    d->alias = strdup(alias);
    d->serial = ++g_device_serial;
    d->mode = MODE_STOPPED;
    d->next = g_devices;
    g_devices = d;
    return reply(ret, len, "1");
}

static int mci_command(const char *command, char *ret, UINT len)
{
    if (!command)
        return MCIERR_MISSING_COMMAND_STRING;
    char *copy = strdup(command);
    if (!copy)
        return MCIERR_OUT_OF_MEMORY;
    char *tok[MAX_TOKENS];
    int n = tokenize(copy, tok);
    int rc = 0;
    if (n < 0) {
        rc = MCIERR_UNRECOGNIZED_KEYWORD;
    } else if (n == 0) {
        rc = MCIERR_MISSING_COMMAND_STRING;
    } else if (strcasecmp(tok[0], "open") == 0) {
        rc = mci_open(tok, n, ret, len);
    } else if (n < 2) {
        rc = MCIERR_MISSING_PARAMETER;
    } else {
        const char *verb = tok[0];
        int all = strcasecmp(tok[1], "all") == 0;
        struct mci_device *d = device_find(tok[1]);
        int extra_ok = 1;
        for (int i = 2; i < n; i++)
            if (strcasecmp(tok[i], "wait") != 0 && strcasecmp(tok[i], "notify") != 0)
                extra_ok = 0;

        if (strcasecmp(verb, "close") == 0) {
            if (all) {
                while (g_devices)
                    device_close(g_devices);
            } else if (!d) {
                rc = MCIERR_INVALID_DEVICE_NAME;
            } else {
                device_close(d);
            }
        } else if (strcasecmp(verb, "status") == 0) {
            if (!d)
                rc = MCIERR_INVALID_DEVICE_NAME;
            else if (n < 3)
                rc = MCIERR_MISSING_PARAMETER;
            else if (n > 3 || strcasecmp(tok[2], "mode") != 0)
                rc = MCIERR_UNRECOGNIZED_KEYWORD;
            else
                rc = reply(ret, len, device_mode(d));
        } else if (strcasecmp(verb, "play") == 0 || strcasecmp(verb, "resume") == 0) {
            if (!d)
                rc = MCIERR_INVALID_DEVICE_NAME;
            else if (!extra_ok)
                rc = MCIERR_UNRECOGNIZED_KEYWORD;
            else {
                int wait = 0;
                for (int i = 2; i < n; i++)
                    if (strcasecmp(tok[i], "wait") == 0)
                        wait = 1;
                rc = device_play(d);
                if (rc == 0 && wait) {
                    /* "wait": return once the song is over or the device is stopped,
                     * paused or closed by another caller. */
                    unsigned serial = d->serial;
                    for (;;) {
                        pthread_mutex_unlock(&g_mci_lock);
                        struct timespec ts = ns_to_ts(SLICE_NS);
                        nanosleep(&ts, NULL);
                        pthread_mutex_lock(&g_mci_lock);
                        struct mci_device *again = device_find_serial(serial);
                        if (!again || strcmp(device_mode(again), "playing") != 0)
                            break;
                    }
                }
            }
        } else if (strcasecmp(verb, "pause") == 0 || strcasecmp(verb, "stop") == 0) {
            if (!d)
                rc = MCIERR_INVALID_DEVICE_NAME;
            else if (!extra_ok)
                rc = MCIERR_UNRECOGNIZED_KEYWORD;
            else {
                int was_playing = strcmp(device_mode(d), "playing") == 0;
                device_halt(d);
                if (strcasecmp(verb, "pause") == 0)
                    d->mode = (was_playing || d->mode == MODE_PAUSED) ? MODE_PAUSED : MODE_STOPPED;
                else
                    d->mode = MODE_STOPPED;
            }
        } else {
            rc = MCIERR_UNRECOGNIZED_COMMAND;
        }
    }
    free(copy);
    return rc;
}

WINAPI DWORD mciSendStringA(const char *lpszCommand, char *lpszReturnString, UINT cchReturn, HANDLE_PTR hwndCallback)
{
    (void)hwndCallback;
    pthread_mutex_lock(&g_mci_lock);
    int rc = mci_command(lpszCommand, lpszReturnString, cchReturn);
    pthread_mutex_unlock(&g_mci_lock);
    return (DWORD)rc;
}

WINAPI int mciGetErrorStringA(DWORD fdwError, char *lpszErrorText, UINT cchErrorText)
{
    for (size_t i = 0; i < sizeof g_mci_errors / sizeof g_mci_errors[0]; i++)
        if (g_mci_errors[i].code == fdwError) {
            copy_cstr(lpszErrorText, cchErrorText, g_mci_errors[i].text);
            return 1;
        }
    char text[64];
    snprintf(text, sizeof text, "Unknown MCI error %u.", (unsigned)fdwError);
    copy_cstr(lpszErrorText, cchErrorText, text);
    return 0;
}
