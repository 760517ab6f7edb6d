/*
 * Stand-in for the FTDI USB driver FTD2XX.DLL with an OPM500 optical power meter behind it
 * (the device itself is not here). Only the functions that MOD_Communication calls.
 * Built as libFTD2XX.DLL.so, the name Mono looks for.
 *
 * Each FT_Write is one command; the answers, each ending in LF CR, wait in a receive queue
 * that FT_GetQueueStatus counts and FT_Read takes from. Settings, read at each command:
 *   OPM500_LIGHT_NW          light on the detector in nW (default 1000)
 *   OPM500_DARK_NW           dark offset of the detector in nW (default 0)
 *   OPM500_UNPLUG_FILE       while this file exists the meter is unplugged
 *   OPM500_DETECTOR_OFF_FILE while this file exists the detector is unplugged
 */
#include <math.h>
#include <pthread.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

#define FT_OK 0
#define FT_INVALID_HANDLE 1
#define FT_DEVICE_NOT_FOUND 2
#define FT_IO_ERROR 4
#define FT_PURGE_RX 1
#define QUEUE_SIZE 65536

static const double full_scale[7] = { 0, 12285, 1228.5, 122.85, 12285, 1228.5, 122.85 };
static const int detector_min = 350, detector_max = 1100, detector_peak = 950;

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static char queue[QUEUE_SIZE];
static int queued;
static int gain = 4, bandwidth = 1, inverting, autonulled;
static double dark_measured;
static int wavelength = 500, wavelength_digits = -1, entering;
static long samples;

static double setting(const char *name, double fallback)
{
    const char *value = getenv(name);
    return value && *value ? atof(value) : fallback;
}

static int file_exists(const char *name)
{
    const char *path = getenv(name);
    return path && *path && access(path, F_OK) == 0;
}

static void answer(const char *text)
{
    int length = (int)strlen(text);
    if (queued + length + 2 > QUEUE_SIZE)
        return;
    memcpy(queue + queued, text, length);
    queued += length;
    queue[queued++] = '\n';
    queue[queued++] = '\r';
}

/* relative responsivity of a silicon detector: rising to its peak, falling behind it */
static double correction(int nm)
{
    if (nm < detector_min) nm = detector_min;
    if (nm > detector_max) nm = detector_max;
    if (nm <= detector_peak)
        return 0.2 + 0.8 * (nm - detector_min) / (double)(detector_peak - detector_min);
    return 1.0 - 0.8 * (nm - detector_peak) / (double)(detector_max - detector_peak);
}

static void usable_gains(void)
{
    char text[8] = "G";
    int level, n = 1;
    for (level = 1; level <= 6; level++)
        if (dark_measured < full_scale[level] * (level <= 3 ? 1000 : 1))
            text[n++] = (char)('0' + level);
    text[n] = 0;
    answer(text);
}

static void measure(void)
{
    char text[64];
    double dark = setting("OPM500_DARK_NW", 0);
    double nW = setting("OPM500_LIGHT_NW", 1000) * correction(wavelength) + dark;
    double value;

    if (file_exists("OPM500_DETECTOR_OFF_FILE")) {
        answer("DETERR");
        return;
    }
    if (autonulled)
        nW -= dark_measured;
    nW *= 1.0 + 0.002 * sin(samples++ * 0.7);
    value = gain <= 3 ? nW / 1000 : nW;
    if (value > full_scale[gain]) value = full_scale[gain];
    if (value < -full_scale[gain]) value = -full_scale[gain];
    if (inverting)
        value = -value;
    snprintf(text, sizeof text, "I%.5f%s", value, gain <= 3 ? "uW" : "nW");
    answer(text);
}

static void command(const char *text)
{
    char reply[64];

    /* the four digits after "L" are the wavelength; other commands may come between them */
    if (wavelength_digits >= 0 && strlen(text) == 1 && text[0] >= '0' && text[0] <= '9') {
        entering = entering * 10 + (text[0] - '0');
        if (++wavelength_digits == 4) {
            wavelength = entering;
            wavelength_digits = -1;
            snprintf(reply, sizeof reply, "KOK%.4f", correction(wavelength));
            answer(reply);
        }
        return;
    }

    if (strcmp(text, "L") == 0) {
        wavelength_digits = 0;
        entering = 0;
    } else if (strcmp(text, "$E") == 0) {
        measure();
    } else if (strcmp(text, "$U") == 0) {
        usable_gains();
    } else if (strcmp(text, "V?") == 0) {
        snprintf(reply, sizeof reply, "V%d", gain);
        answer(reply);
    } else if (text[0] == 'V' && text[1] >= '1' && text[1] <= '6' && text[2] == 0) {
        gain = text[1] - '0';
        snprintf(reply, sizeof reply, "V%dOK", gain);
        answer(reply);
    } else if (strcmp(text, "B?") == 0) {
        snprintf(reply, sizeof reply, "B%d", bandwidth);
        answer(reply);
    } else if (text[0] == 'B' && text[1] >= '1' && text[1] <= '4' && text[2] == 0) {
        bandwidth = text[1] - '0';
        snprintf(reply, sizeof reply, "B%dOK", bandwidth);
        answer(reply);
    } else if (strcmp(text, "$F") == 0) {
        answer(inverting ? "F1" : "F0");
    } else if (strcmp(text, "$C") == 0) {
        inverting = 1;
        answer("COK");
    } else if (strcmp(text, "$N") == 0) {
        inverting = 0;
        answer("NOK");
    } else if (strcmp(text, "$A") == 0) {
        autonulled = 1;
        dark_measured = setting("OPM500_DARK_NW", 0);
        answer("AOK");
        usable_gains();
    } else if (strcmp(text, "$R") == 0) {
        autonulled = 0;
        dark_measured = 0;
        answer("ROK");
    } else if (strcmp(text, "$I") == 0) {
        answer("OPM500");
        answer("Serial:12345");
        answer("DateofManufacturing:2024-03-15");
        snprintf(reply, sizeof reply, "Detector:%dnm-%dnm", detector_min, detector_max);
        answer(reply);
    }
}

int FT_OpenEx(const char *description, int flags, int *handle)
{
    if (flags != 2 || strcmp(description, "OPM500") != 0 || file_exists("OPM500_UNPLUG_FILE"))
        return FT_DEVICE_NOT_FOUND;
    *handle = 1;
    return FT_OK;
}

static int device_call(int handle)
{
    if (handle != 1)
        return FT_INVALID_HANDLE;
    return file_exists("OPM500_UNPLUG_FILE") ? FT_IO_ERROR : FT_OK;
}

int FT_SetBaudRate(int handle, int baud) { (void)baud; return device_call(handle); }
int FT_SetDataCharacteristics(int handle, unsigned char bits, unsigned char stop, unsigned char parity) { (void)bits; (void)stop; (void)parity; return device_call(handle); }
int FT_SetFlowControl(int handle, int flow, unsigned char xon, unsigned char xoff) { (void)flow; (void)xon; (void)xoff; return device_call(handle); }
int FT_SetTimeouts(int handle, int read_timeout, int write_timeout) { (void)read_timeout; (void)write_timeout; return device_call(handle); }
int FT_SetChars(int handle, unsigned char event, unsigned char event_on, unsigned char error, unsigned char error_on) { (void)event; (void)event_on; (void)error; (void)error_on; return device_call(handle); }
int FT_Close(int handle) { return handle == 1 ? FT_OK : FT_INVALID_HANDLE; }

int FT_Purge(int handle, int mask)
{
    int status = device_call(handle);
    pthread_mutex_lock(&lock);
    if (status == FT_OK && (mask & FT_PURGE_RX))
        queued = 0;
    pthread_mutex_unlock(&lock);
    return status;
}

int FT_ResetDevice(int handle)
{
    return FT_Purge(handle, FT_PURGE_RX);
}

int FT_Write(int handle, const char *buffer, int size, int *written)
{
    char text[64];
    int status = device_call(handle);
    *written = 0;
    if (status != FT_OK)
        return status;
    if (size > (int)sizeof text - 1)
        size = sizeof text - 1;
    memcpy(text, buffer, size);
    text[size] = 0;
    pthread_mutex_lock(&lock);
    command(text);
    pthread_mutex_unlock(&lock);
    *written = size;
    return FT_OK;
}

int FT_GetQueueStatus(int handle, int *rx_bytes)
{
    int status = device_call(handle);
    pthread_mutex_lock(&lock);
    *rx_bytes = status == FT_OK ? queued : 0;
    pthread_mutex_unlock(&lock);
    return status;
}

int FT_Read(int handle, char *buffer, int size, int *returned)
{
    int status = device_call(handle);
    int n = 0;
    pthread_mutex_lock(&lock);
    if (status == FT_OK) {
        n = size < queued ? size : queued;
        memcpy(buffer, queue, n);
        memmove(queue, queue + n, queued - n);
        queued -= n;
    }
    pthread_mutex_unlock(&lock);
    *returned = n;
    return status;
}
