/*
 * Stand-in for the native BabyLIN adapter library (BabyLIN.dll) that 010_delorrezo P/Invokes.
 * It simulates one BabyLIN adapter on port 1 with a device channel (0) and a LIN channel (1)
 * and only the BLC_* exports the project calls. In LIN direct mode every byte written goes to a
 * simulated LIN bus: each listener (the BabyLIN channel, the LOGIClink stand-in) reads back what
 * went over the bus, its own bytes included, as on a real single-wire bus.
 *
 * In LIN slave mode (the mon_* commands) the adapter answers the headers of the IDs given a
 * response and reports monitored frames through the jumbo frame callback.
 *
 * Seam for a simulated LIN device: SimLinBus_setSlave(fn) registers a function that sees every
 * break (len 0) and every block of bytes a master puts on the bus, and returns the bytes it
 * answers with, which then go over the bus as well; it runs under the bus lock and must not call
 * the bus. A simulated master sends from its own thread with SimLinBus_break/SimLinBus_write and
 * reads the bus as listener 2 (SimLinBus_attach, SimLinBus_read). Without a device the bus only
 * echoes.
 * Built by stubs/BabyLIN/BabyLIN.targets into libBabyLIN.so; de.lorrezo.dll.config maps the
 * DLL names of the code to it.
 */
#include <stdint.h>
#include <stdio.h>
#include <string.h>
#include <pthread.h>
#include <stdlib.h>
#include <time.h>

#define BLC_OK 0
#define BLC_HANDLE_INVALID (-100002)
#define BLC_NO_CONNECTION (-100003)
#define BLC_WRONG_PARAMETER (-100008)
#define BLC_TIMEOUT (-100022)
#define BLC_CMD_SYNTAX_ERROR (-100005)
#define BLC_UNKNOWN_COMMAND (-100021)

#define STUB_PORT_NR 1
#define BUS_LISTENERS 3 /* 0 BabyLIN channel, 1 LOGIClink stand-in, 2 a simulated device */
#define FIFO_SIZE 4096

typedef struct { int portNr; int type; char name[256]; char device[256]; } BLC_PORTINFO;
typedef struct { uint16_t id; uint16_t type; char name[128]; int maxbaudrate; int reserved1, reserved2, reserved3; int associatedWithSectionNr; } BLC_CHANNELINFO;
typedef struct { uint16_t type, version, build, flags; int serial, heapsize, numofchannels; char name[128]; } BLC_TARGETID;
typedef struct { uint32_t chId, timestamp; int32_t intime; uint32_t frameId, lenOfData; uint8_t frameData[1024]; int16_t frameFlags, busFlags; uint8_t checksum; } BLC_JUMBOFRAME;
typedef void (*jumbo_callback)(void *handle, BLC_JUMBOFRAME frame);
typedef int (*lin_slave)(int isBreak, const uint8_t *data, int len, uint8_t *reply, int replyMax);

/* ---- the simulated LIN bus ---- */
typedef struct { uint8_t data[FIFO_SIZE]; int head, count; } fifo_t;
static fifo_t listeners[BUS_LISTENERS];
static int attached[BUS_LISTENERS];
static lin_slave slave;
static pthread_mutex_t bus_lock = PTHREAD_MUTEX_INITIALIZER;
static pthread_cond_t bus_cond = PTHREAD_COND_INITIALIZER;

static void bus_put(const uint8_t *data, int len)
{
    for (int l = 0; l < BUS_LISTENERS; l++) {
        if (!attached[l]) continue;
        for (int i = 0; i < len && listeners[l].count < FIFO_SIZE; i++) {
            listeners[l].data[(listeners[l].head + listeners[l].count) % FIFO_SIZE] = data[i];
            listeners[l].count++;
        }
    }
}

/* LIN slave (monitor) mode of the adapter's LIN channel, set by the mon_* commands: it answers
   the headers of the IDs given a response (mon_set) and reports the frames of the IDs it
   monitors (mon_on) through the jumbo frame callback */
static struct { int active, type; uint8_t resp[64][8]; int respLen[64]; int monitored[64]; jumbo_callback cb; void *handle; } mon;
/* frame on the bus: 0 idle, 1 break seen, 2 sync seen, 3 PID seen (data follows) */
static struct { int state; uint8_t pid; uint8_t data[9]; int len; } frame;
static BLC_JUMBOFRAME report;
static int reportPending;

static uint8_t lin_checksum(uint8_t pid, const uint8_t *data, int len)
{
    unsigned sum = pid;
    for (int i = 0; i < len; i++) { sum += data[i]; if (sum > 0xFF) sum -= 0xFF; }
    return (uint8_t)~sum;
}

static void frame_end(void)
{
    int id = frame.pid & 0x3F;
    if (frame.state == 3 && frame.len >= 2 && mon.active && mon.monitored[id] && mon.cb) {
        memset(&report, 0, sizeof report);
        report.chId = 1;
        report.timestamp = (uint32_t)(clock() / (CLOCKS_PER_SEC / 1000));
        report.frameId = (uint32_t)id;
        report.lenOfData = (uint32_t)(frame.len - 1);
        memcpy(report.frameData, frame.data, frame.len - 1);
        report.checksum = frame.data[frame.len - 1];
        report.frameFlags = report.checksum == lin_checksum(frame.pid, frame.data, frame.len - 1) ? 0 : 1;
        reportPending = 1;
    }
    frame.state = 0;
}

static void frame_track(int isBreak, const uint8_t *data, int len)
{
    if (isBreak) { frame_end(); frame.state = 1; return; }
    for (int i = 0; i < len; i++) {
        if (frame.state == 1) { frame.state = data[i] == 0x55 ? 2 : 0; continue; }
        if (frame.state == 2) {
            int id = data[i] & 0x3F;
            frame.pid = data[i]; frame.len = 0; frame.state = 3;
            if (mon.active && mon.respLen[id] > 0) {
                uint8_t answer[9];
                memcpy(answer, mon.resp[id], mon.respLen[id]);
                answer[mon.respLen[id]] = lin_checksum(frame.pid, answer, mon.respLen[id]);
                bus_put(answer, mon.respLen[id] + 1);
                frame_track(0, answer, mon.respLen[id] + 1);
            }
            continue;
        }
        if (frame.state == 3) { frame.data[frame.len++] = data[i]; if (frame.len == 9) frame_end(); }
    }
}

/* a break (len 0) or bytes sent by a master; the slave may answer */
static void bus_send(int isBreak, const uint8_t *data, int len)
{
    uint8_t reply[FIFO_SIZE];
    pthread_mutex_lock(&bus_lock);
    bus_put(data, len);
    frame_track(isBreak, data, len);
    int n = slave ? slave(isBreak, data, len, reply, sizeof reply) : 0;
    if (n > 0) { bus_put(reply, n); frame_track(0, reply, n); }
    BLC_JUMBOFRAME toReport = report;
    int doReport = reportPending;
    jumbo_callback cb = mon.cb;
    void *cbHandle = mon.handle;
    reportPending = 0;
    pthread_cond_broadcast(&bus_cond);
    pthread_mutex_unlock(&bus_lock);
    if (doReport && cb) cb(cbHandle, toReport);
}

/* waits up to timeout_ms until size bytes are there; returns the bytes taken (maybe fewer) */
static int bus_read(int l, uint8_t *buf, int size, int timeout_ms)
{
    struct timespec until;
    clock_gettime(CLOCK_REALTIME, &until);
    until.tv_sec += timeout_ms / 1000;
    until.tv_nsec += (long)(timeout_ms % 1000) * 1000000L;
    if (until.tv_nsec >= 1000000000L) { until.tv_sec++; until.tv_nsec -= 1000000000L; }
    pthread_mutex_lock(&bus_lock);
    while (listeners[l].count < size && timeout_ms > 0)
        if (pthread_cond_timedwait(&bus_cond, &bus_lock, &until) != 0) break;
    int n = listeners[l].count < size ? listeners[l].count : size;
    for (int i = 0; i < n; i++) buf[i] = listeners[l].data[(listeners[l].head + i) % FIFO_SIZE];
    listeners[l].head = (listeners[l].head + n) % FIFO_SIZE;
    listeners[l].count -= n;
    pthread_mutex_unlock(&bus_lock);
    return n;
}

static void bus_attach(int l, int on)
{
    pthread_mutex_lock(&bus_lock);
    attached[l] = on;
    listeners[l].head = listeners[l].count = 0;
    pthread_mutex_unlock(&bus_lock);
}

/* exports for the simulated slave and the LOGIClink stand-in */
void SimLinBus_setSlave(lin_slave fn) { pthread_mutex_lock(&bus_lock); slave = fn; pthread_mutex_unlock(&bus_lock); }
void SimLinBus_attach(int listener, int on) { if (listener >= 0 && listener < BUS_LISTENERS) bus_attach(listener, on); }
void SimLinBus_break(void) { bus_send(1, NULL, 0); }
void SimLinBus_write(const uint8_t *data, int len) { bus_send(0, data, len); }
int SimLinBus_read(int listener, uint8_t *buf, int size, int timeout_ms)
{
    return (listener >= 0 && listener < BUS_LISTENERS) ? bus_read(listener, buf, size, timeout_ms) : -1;
}

/* ---- the adapter ---- */
typedef struct { int id; int type; const char *name; int dm; int baud; int prepared; int reportTimeout, reportBytes; } channel_t;
static struct { int open; channel_t ch[2]; } adapter = { 0, { { 0, 99, "Device" }, { 1, 0, "LIN" } } };
#define PORT_HANDLE ((void *)&adapter)
#define BUS_BABYLIN 0

static channel_t *lin_channel(void *handle)
{
    if (!adapter.open) return NULL;
    for (int i = 0; i < 2; i++) if (handle == (void *)&adapter.ch[i]) return &adapter.ch[i];
    return NULL;
}

static int port_ok(void *handle) { return adapter.open && handle == PORT_HANDLE; }

void BLC_getExtendedVersion(int *major, int *minor, int *patch, int *build) { *major = 2; *minor = 5; *patch = 0; *build = 0; }
const char *BLC_getVersionString(void) { return "BabyLIN library stand-in 2.5.0"; }

static void fill_port(BLC_PORTINFO *p, int type)
{
    memset(p, 0, sizeof *p);
    p->portNr = STUB_PORT_NR;
    p->type = type;
    snprintf(p->name, sizeof p->name, "BabyLIN");
    snprintf(p->device, sizeof p->device, "stub%d", STUB_PORT_NR);
}

int BLC_getBabyLinPortsTimout(BLC_PORTINFO *ports, int *count, int timeoutms)
{
    (void)timeoutms;
    if (!ports || !count || *count < 1) return BLC_WRONG_PARAMETER;
    /* SIM_NO_LIN_ADAPTERS set: a PC with no BabyLIN (and no LOGIClink dongle) plugged in */
    if (getenv("SIM_NO_LIN_ADAPTERS")) { *count = 0; return 0; }
    fill_port(&ports[0], 0);
    *count = 1;
    return 1;
}

/* no BabyLIN answers on the network here */
int BLC_convertUrl(const char *url, BLC_PORTINFO *port)
{
    memset(port, 0, sizeof *port);
    if (!url || strncmp(url, "tcp://", 6) != 0) return BLC_WRONG_PARAMETER;
    port->type = 1;
    snprintf(port->device, sizeof port->device, "%s", url + 6);
    return BLC_OK;
}

void *BLC_openPort(BLC_PORTINFO port)
{
    if (port.portNr != STUB_PORT_NR || port.type == 1 || adapter.open) return NULL;
    adapter.open = 1;
    return PORT_HANDLE;
}

void *BLC_open(int portNr)
{
    BLC_PORTINFO p;
    fill_port(&p, 0);
    p.portNr = portNr;
    return BLC_openPort(p);
}

static void stop_dm(channel_t *c)
{
    if (c->dm) bus_attach(BUS_BABYLIN, 0);
    c->dm = 0;
    c->prepared = 0;
    if (c->type == 0) { pthread_mutex_lock(&bus_lock); memset(&mon, 0, sizeof mon); pthread_mutex_unlock(&bus_lock); }
}

int BLC_close(void *handle)
{
    if (!port_ok(handle)) return BLC_HANDLE_INVALID;
    for (int i = 0; i < 2; i++) stop_dm(&adapter.ch[i]);
    adapter.open = 0;
    return BLC_OK;
}

int BLC_closeAll(void) { if (adapter.open) BLC_close(PORT_HANDLE); return BLC_OK; }

int BLC_getChannelCount(void *handle) { return port_ok(handle) ? 2 : BLC_HANDLE_INVALID; }

void *BLC_getChannelHandle(void *handle, int channelId)
{
    return (port_ok(handle) && channelId >= 0 && channelId < 2) ? (void *)&adapter.ch[channelId] : NULL;
}

int BLC_getChannelInfo(void *handle, BLC_CHANNELINFO *info)
{
    channel_t *c = lin_channel(handle);
    if (!c) return BLC_HANDLE_INVALID;
    memset(info, 0, sizeof *info);
    info->id = (uint16_t)c->id;
    info->type = (uint16_t)c->type;
    snprintf(info->name, sizeof info->name, "%s", c->name);
    info->maxbaudrate = c->type == 0 ? 115200 : 0;
    return BLC_OK;
}

int BLC_getTargetID(void *handle, BLC_TARGETID *target)
{
    if (!port_ok(handle)) return BLC_HANDLE_INVALID;
    memset(target, 0, sizeof *target);
    target->type = 0x102;
    target->version = 250;
    target->serial = 1000 + STUB_PORT_NR;
    target->numofchannels = 2;
    snprintf(target->name, sizeof target->name, "BabyLIN stand-in");
    return BLC_OK;
}

int BLC_flush(void *handle)
{
    channel_t *c = lin_channel(handle);
    if (!c && !port_ok(handle)) return BLC_HANDLE_INVALID;
    if (c && c->dm) bus_attach(BUS_BABYLIN, 1);
    return BLC_OK;
}

int BLC_Reset(void *handle)
{
    if (!port_ok(handle) && !lin_channel(handle)) return BLC_HANDLE_INVALID;
    for (int i = 0; i < 2; i++) stop_dm(&adapter.ch[i]);
    return BLC_OK;
}

/* the monitor commands of the LIN channel: "mon_set 0x10 0x01 0x02;" and so on */
int BLC_sendCommand(void *handle, const char *command)
{
    channel_t *c = lin_channel(handle);
    if (!c) return port_ok(handle) ? BLC_WRONG_PARAMETER : BLC_HANDLE_INVALID;
    if (!command || c->type != 0) return BLC_WRONG_PARAMETER;
    char buf[512], *tok[12];
    int n = 0;
    snprintf(buf, sizeof buf, "%s", command);
    char *save = NULL;
    for (char *t = strtok_r(buf, " ;\t\r\n", &save); t && n < 12; t = strtok_r(NULL, " ;\t\r\n", &save)) tok[n++] = t;
    if (n == 0) return BLC_CMD_SYNTAX_ERROR;
    long arg[11];
    for (int i = 1; i < n; i++) {
        char *end;
        arg[i - 1] = strtol(tok[i], &end, 0);
        if (*end) return BLC_CMD_SYNTAX_ERROR;
    }
    int args = n - 1, id = args > 0 ? (int)(arg[0] & 0x3F) : 0;
    int rc = BLC_OK, wake = 0;
    pthread_mutex_lock(&bus_lock);
    if (!strcmp(tok[0], "mon_init")) mon.active = 1;
    else if (!strcmp(tok[0], "mon_type")) { if (args < 1) rc = BLC_CMD_SYNTAX_ERROR; else mon.type = (int)arg[0]; }
    else if (!strcmp(tok[0], "mon_set")) {
        if (args < 1 || args > 9) rc = BLC_CMD_SYNTAX_ERROR;
        else { mon.respLen[id] = args - 1; for (int i = 1; i < args; i++) mon.resp[id][i - 1] = (uint8_t)arg[i]; }
    }
    else if (!strcmp(tok[0], "mon_unset")) { if (args < 1) rc = BLC_CMD_SYNTAX_ERROR; else mon.respLen[id] = 0; }
    else if (!strcmp(tok[0], "mon_on") || !strcmp(tok[0], "mon_off")) {
        int on = tok[0][5] == 'n';
        if (args < 1) rc = BLC_CMD_SYNTAX_ERROR;
        else if (arg[0] == 0xFF) for (int i = 0; i < 64; i++) mon.monitored[i] = on;
        else mon.monitored[id] = on;
    }
    else if (!strcmp(tok[0], "mon_reset")) { jumbo_callback cb = mon.cb; void *h = mon.handle; memset(&mon, 0, sizeof mon); mon.cb = cb; mon.handle = h; }
    else if (!strcmp(tok[0], "mon_xmit")) wake = 1;
    else if (strcmp(tok[0], "disframe")) rc = BLC_UNKNOWN_COMMAND;
    pthread_mutex_unlock(&bus_lock);
    if (wake) bus_send(1, NULL, 0);
    return rc;
}

int BLC_registerJumboFrameCallback(void *handle, jumbo_callback cb)
{
    channel_t *c = lin_channel(handle);
    if (!c) return BLC_HANDLE_INVALID;
    pthread_mutex_lock(&bus_lock);
    mon.cb = cb;
    mon.handle = handle;
    pthread_mutex_unlock(&bus_lock);
    return BLC_OK;
}

const char *BLC_getErrorString(int code)
{
    switch (code) {
    case BLC_OK: return "No error.";
    case BLC_HANDLE_INVALID: return "Specified handle invalid.";
    case BLC_NO_CONNECTION: return "There is no connection open.";
    case BLC_WRONG_PARAMETER: return "Wrong parameter given to function.";
    case BLC_TIMEOUT: return "Timeout.";
    default: return code >= 0 ? "No error." : "Unknown error.";
    }
}

/* ---- LIN direct mode: raw bytes on the bus ---- */
static channel_t *dm_channel(void *handle, int *err)
{
    channel_t *c = lin_channel(handle);
    *err = !c ? BLC_HANDLE_INVALID : (c->type != 0 || !c->dm) ? BLC_NO_CONNECTION : BLC_OK;
    return *err ? NULL : c;
}

int BLC_dmStart(void *handle, int baudrate, int bitwidth, int stopbits, int parity)
{
    (void)bitwidth; (void)stopbits; (void)parity;
    channel_t *c = lin_channel(handle);
    if (!c) return BLC_HANDLE_INVALID;
    if (c->type != 0 || baudrate <= 0) return BLC_WRONG_PARAMETER;
    c->baud = baudrate;
    if (!c->dm) bus_attach(BUS_BABYLIN, 1);
    c->dm = 1;
    return BLC_OK;
}

int BLC_dmStop(void *handle) { int err; channel_t *c = dm_channel(handle, &err); if (c) stop_dm(c); return err; }

int BLC_dmReportConfig(void *handle, int timeout, int bytes)
{
    int err; channel_t *c = dm_channel(handle, &err);
    if (c) { c->reportTimeout = timeout; c->reportBytes = bytes; }
    return err;
}

int BLC_dmPrepare(void *handle, uint8_t mode) { int err; channel_t *c = dm_channel(handle, &err); if (c) c->prepared = mode; return err; }

int BLC_dmPulse(void *handle, uint32_t lowtime_us, uint32_t paddingtime_us)
{
    (void)paddingtime_us;
    int err; channel_t *c = dm_channel(handle, &err);
    if (!c) return err;
    if (!c->prepared || lowtime_us == 0) return BLC_WRONG_PARAMETER;
    bus_send(1, NULL, 0);
    return BLC_OK;
}

int BLC_dmWrite(void *handle, const uint8_t *data, uint32_t size)
{
    int err; channel_t *c = dm_channel(handle, &err);
    if (!c) return err;
    if (!data) return BLC_WRONG_PARAMETER;
    bus_send(0, data, (int)size);
    return BLC_OK;
}

int BLC_dmRead(void *handle, uint8_t *buf, uint32_t size)
{
    int err; channel_t *c = dm_channel(handle, &err);
    return c ? bus_read(BUS_BABYLIN, buf, (int)size, 0) : err;
}

int BLC_dmReadTimeout(void *handle, uint8_t *buf, uint32_t size, uint32_t timeout_ms)
{
    int err; channel_t *c = dm_channel(handle, &err);
    if (!c) return err;
    int n = bus_read(BUS_BABYLIN, buf, (int)size, (int)timeout_ms);
    return n > 0 ? n : BLC_TIMEOUT;
}
