/*
 * Stand-in for the native BabyLIN adapter library (BabyLIN.dll) that 010_delorrezo P/Invokes.
 * It simulates one BabyLIN adapter on port 1 with a device channel (0) and a LIN channel (1)
 * and only the BLC_* exports the project calls. In LIN direct mode every byte written goes to a
 * simulated LIN bus: each listener (the BabyLIN channel, the LOGIClink stand-in) reads back what
 * went over the bus, its own bytes included, as on a real single-wire bus.
 *
 * Seam for a simulated LIN slave: SimLinBus_setSlave(fn) registers a function that sees every
 * break (len 0) and every block of bytes put on the bus, and returns the bytes it answers with,
 * which then go over the bus as well. Without a slave the bus only echoes.
 * Built by stubs/BabyLIN/BabyLIN.targets into libBabyLIN.so; de.lorrezo.dll.config maps the
 * DLL names of the code to it.
 */
#include <stdint.h>
#include <stdio.h>
#include <string.h>
#include <pthread.h>
#include <time.h>

#define BLC_OK 0
#define BLC_HANDLE_INVALID (-100002)
#define BLC_NO_CONNECTION (-100003)
#define BLC_WRONG_PARAMETER (-100008)
#define BLC_TIMEOUT (-100022)

#define STUB_PORT_NR 1
#define BUS_LISTENERS 2
#define FIFO_SIZE 4096

typedef struct { int portNr; int type; char name[256]; char device[256]; } BLC_PORTINFO;
typedef struct { uint16_t id; uint16_t type; char name[128]; int maxbaudrate; int reserved1, reserved2, reserved3; int associatedWithSectionNr; } BLC_CHANNELINFO;
typedef struct { uint16_t type, version, build, flags; int serial, heapsize, numofchannels; char name[128]; } BLC_TARGETID;
typedef void (*jumbo_callback)(void *handle, void *frame);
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

/* a break (len 0) or bytes sent by a master; the slave may answer */
static void bus_send(int isBreak, const uint8_t *data, int len)
{
    uint8_t reply[FIFO_SIZE];
    pthread_mutex_lock(&bus_lock);
    bus_put(data, len);
    int n = slave ? slave(isBreak, data, len, reply, sizeof reply) : 0;
    if (n > 0) bus_put(reply, n);
    pthread_cond_broadcast(&bus_cond);
    pthread_mutex_unlock(&bus_lock);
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
typedef struct { int id; int type; const char *name; int dm; int baud; int prepared; int reportTimeout, reportBytes; jumbo_callback jumbo; } channel_t;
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

static void stop_dm(channel_t *c) { if (c->dm) bus_attach(BUS_BABYLIN, 0); c->dm = 0; c->prepared = 0; c->jumbo = NULL; }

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

/* the adapter knows no commands in this stand-in */
int BLC_sendCommand(void *handle, const char *command)
{
    if (!lin_channel(handle) && !port_ok(handle)) return BLC_HANDLE_INVALID;
    return (command && *command) ? -100021 /* BLC_UNKNOWN_COMMAND */ : BLC_WRONG_PARAMETER;
}

int BLC_registerJumboFrameCallback(void *handle, jumbo_callback cb)
{
    channel_t *c = lin_channel(handle);
    if (!c) return BLC_HANDLE_INVALID;
    c->jumbo = cb;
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
