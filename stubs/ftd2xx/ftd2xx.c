/*
 * Stand-in for the FTDI D2XX driver (FTD2XX.DLL) and the devices attached to it, for running
 * FTermDI where neither the driver nor a device can be had. It is not part of the program.
 *
 * The attached devices come from FTD2XX_STUB_DEVICES: entries separated by ';', each
 * "ID,serial number,description" with the ID in hex (VID in the high 16 bits, PID in the low 16).
 * Every device is a loopback: the bytes written to it wait in its receive queue until read.
 *
 * Build: gcc -shared -fPIC -o stubs/ftd2xx/FTD2XX.DLL stubs/ftd2xx/ftd2xx.c -lpthread
 * and put stubs/ftd2xx on LD_LIBRARY_PATH.
 */
#include <pthread.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>

#define FT_OK 0
#define FT_INVALID_HANDLE 1
#define FT_DEVICE_NOT_FOUND 2
#define FT_DEVICE_NOT_OPENED 3
#define FT_INSUFFICIENT_RESOURCES 5
#define FT_INVALID_PARAMETER 6
#define FT_OPEN_BY_SERIAL_NUMBER 1
#define FT_OPEN_BY_DESCRIPTION 2
#define FT_PURGE_RX 1
#define FT_FLAGS_OPENED 1
#define MAX_DEVICES 16

typedef struct {
    uint32_t id;
    char serial[16];
    char description[64];
    int open;
    uint32_t baud_rate, flow_control;
    uint8_t word_length, stop_bits, parity;
    unsigned char *queue;
    uint32_t queued, capacity;
} device;

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static device devices[MAX_DEVICES];
static uint32_t device_count;
static int loaded;

/* Reads FTD2XX_STUB_DEVICES once. Called with the lock held. */
static void load(void) {
    const char *env = getenv("FTD2XX_STUB_DEVICES");
    if (loaded) return;
    loaded = 1;
    if (env == NULL) return;
    char *list = strdup(env), *save = NULL;
    for (char *entry = strtok_r(list, ";", &save); entry != NULL && device_count < MAX_DEVICES;
         entry = strtok_r(NULL, ";", &save)) {
        char *serial = strchr(entry, ','), *description;
        if (serial == NULL || (description = strchr(serial + 1, ',')) == NULL) continue;
        *serial++ = 0;
        *description++ = 0;
        device *d = &devices[device_count++];
        d->id = (uint32_t)strtoul(entry, NULL, 16);
        strncpy(d->serial, serial, sizeof d->serial - 1);
        strncpy(d->description, description, sizeof d->description - 1);
    }
    free(list);
}

/* The open device a handle stands for, or NULL. Handles are the device's index plus one. */
static device *opened(uint64_t handle) {
    load();
    if (handle == 0 || handle > device_count || !devices[handle - 1].open) return NULL;
    return &devices[handle - 1];
}

static uint32_t open_device(uint32_t index, uint64_t *handle) {
    if (index >= device_count) return FT_DEVICE_NOT_FOUND;
    if (devices[index].open) return FT_DEVICE_NOT_OPENED;
    devices[index].open = 1;
    devices[index].queued = 0;
    *handle = index + 1;
    return FT_OK;
}

uint32_t FT_CreateDeviceInfoList(uint32_t *count) {
    pthread_mutex_lock(&lock);
    load();
    *count = device_count;
    pthread_mutex_unlock(&lock);
    return FT_OK;
}

uint32_t FT_GetDeviceInfoDetail(uint32_t index, uint32_t *flags, uint32_t *type, uint32_t *id,
                                uint32_t *loc, char *serial, char *description, uint64_t *handle) {
    uint32_t status = FT_DEVICE_NOT_FOUND;
    pthread_mutex_lock(&lock);
    load();
    if (index < device_count) {
        device *d = &devices[index];
        *flags = d->open ? FT_FLAGS_OPENED : 0;
        *type = 0;
        *id = d->id;
        *loc = 0;
        strcpy(serial, d->serial);
        strcpy(description, d->description);
        *handle = d->open ? index + 1 : 0;
        status = FT_OK;
    }
    pthread_mutex_unlock(&lock);
    return status;
}

uint32_t FT_Open(int index, uint64_t *handle) {
    pthread_mutex_lock(&lock);
    load();
    uint32_t status = index < 0 ? FT_DEVICE_NOT_FOUND : open_device((uint32_t)index, handle);
    pthread_mutex_unlock(&lock);
    return status;
}

uint32_t FT_OpenEx(const char *arg, uint32_t flags, uint64_t *handle) {
    uint32_t status = FT_DEVICE_NOT_FOUND, i;
    if (arg == NULL || (flags != FT_OPEN_BY_SERIAL_NUMBER && flags != FT_OPEN_BY_DESCRIPTION))
        return FT_INVALID_PARAMETER;
    pthread_mutex_lock(&lock);
    load();
    for (i = 0; i < device_count; i++)
        if (strcmp(flags == FT_OPEN_BY_SERIAL_NUMBER ? devices[i].serial : devices[i].description, arg) == 0) {
            status = open_device(i, handle);
            break;
        }
    pthread_mutex_unlock(&lock);
    return status;
}

uint32_t FT_Close(uint64_t handle) {
    pthread_mutex_lock(&lock);
    device *d = opened(handle);
    if (d != NULL) d->open = 0;
    pthread_mutex_unlock(&lock);
    return d != NULL ? FT_OK : FT_INVALID_HANDLE;
}

uint32_t FT_GetQueueStatus(uint64_t handle, uint32_t *queued) {
    pthread_mutex_lock(&lock);
    device *d = opened(handle);
    if (d != NULL) *queued = d->queued;
    pthread_mutex_unlock(&lock);
    return d != NULL ? FT_OK : FT_INVALID_HANDLE;
}

uint32_t FT_Read(uint64_t handle, void *buffer, uint32_t count, uint32_t *returned) {
    pthread_mutex_lock(&lock);
    device *d = opened(handle);
    if (d != NULL) {
        uint32_t n = count < d->queued ? count : d->queued;
        memcpy(buffer, d->queue, n);
        memmove(d->queue, d->queue + n, d->queued - n);
        d->queued -= n;
        *returned = n;
    }
    pthread_mutex_unlock(&lock);
    return d != NULL ? FT_OK : FT_INVALID_HANDLE;
}

uint32_t FT_Write(uint64_t handle, const void *buffer, uint32_t count, uint32_t *written) {
    uint32_t status = FT_INVALID_HANDLE;
    pthread_mutex_lock(&lock);
    device *d = opened(handle);
    if (d != NULL) {
        status = FT_OK;
        if (d->queued + count > d->capacity) {
            unsigned char *grown = realloc(d->queue, d->queued + count);
            if (grown == NULL) status = FT_INSUFFICIENT_RESOURCES;
            else { d->queue = grown; d->capacity = d->queued + count; }
        }
        if (status == FT_OK) {
            memcpy(d->queue + d->queued, buffer, count);
            d->queued += count;
            *written = count;
        }
    }
    pthread_mutex_unlock(&lock);
    return status;
}

uint32_t FT_Purge(uint64_t handle, uint32_t mask) {
    pthread_mutex_lock(&lock);
    device *d = opened(handle);
    if (d != NULL && (mask & FT_PURGE_RX)) d->queued = 0;
    pthread_mutex_unlock(&lock);
    return d != NULL ? FT_OK : FT_INVALID_HANDLE;
}

uint32_t FT_ResetDevice(uint64_t handle) {
    return FT_Purge(handle, FT_PURGE_RX);
}

uint32_t FT_SetBaudRate(uint64_t handle, uint32_t baud_rate) {
    pthread_mutex_lock(&lock);
    device *d = opened(handle);
    if (d != NULL) d->baud_rate = baud_rate;
    pthread_mutex_unlock(&lock);
    return d != NULL ? FT_OK : FT_INVALID_HANDLE;
}

uint32_t FT_SetDataCharacteristics(uint64_t handle, uint8_t word_length, uint8_t stop_bits, uint8_t parity) {
    pthread_mutex_lock(&lock);
    device *d = opened(handle);
    if (d != NULL) { d->word_length = word_length; d->stop_bits = stop_bits; d->parity = parity; }
    pthread_mutex_unlock(&lock);
    return d != NULL ? FT_OK : FT_INVALID_HANDLE;
}

uint32_t FT_SetFlowControl(uint64_t handle, uint16_t flow_control, uint8_t xon, uint8_t xoff) {
    (void)xon; (void)xoff;
    pthread_mutex_lock(&lock);
    device *d = opened(handle);
    if (d != NULL) d->flow_control = flow_control;
    pthread_mutex_unlock(&lock);
    return d != NULL ? FT_OK : FT_INVALID_HANDLE;
}
