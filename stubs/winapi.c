/*
 * Stand-in for the Windows DLL functions that SoftKey.cs calls: kernel32.dll (lstrlenA,
 * RtlMoveMemory, CreateFileA, CloseHandle, GetLastError, CreateSemaphoreA, WaitForSingleObject,
 * ReleaseSemaphore), HID.dll and SetupApi.dll. Built with usbkey.c into libhidkey.so;
 * ProverbTeleprompter.dll.config maps the three DLL names to it under Mono. The HID devices it
 * lists are the ones in the table below, and the key among them is answered by usbkey.c.
 * Structures follow SoftKey's declarations (Pack 4, the GUID's chars one byte each).
 */
#include <errno.h>
#include <pthread.h>
#include <stdint.h>
#include <string.h>
#include <time.h>

#define INVALID_HANDLE_VALUE ((void *)(intptr_t)-1)
#define ERROR_FILE_NOT_FOUND 2
#define ERROR_INSUFFICIENT_BUFFER 122
#define ERROR_ALREADY_EXISTS 183
#define ERROR_NO_MORE_ITEMS 259
#define ERROR_TOO_MANY_POSTS 298
#define ERROR_INVALID_USER_BUFFER 1784
#define WAIT_OBJECT_0 0
#define WAIT_TIMEOUT 0x102
#define HIDP_STATUS_SUCCESS 0x110000

int usbkey_set_feature(const unsigned char *report, int length);
void usbkey_get_feature(unsigned char *report, int length);

#pragma pack(push, 4)
typedef struct { int32_t Data1; uint16_t Data2, Data3; unsigned char Data4[8]; } GUID;
typedef struct { int32_t cbSize; GUID InterfaceClassGuid; int32_t Flags; intptr_t Reserved; } SP_INTERFACE_DEVICE_DATA;
typedef struct { int32_t cbSize; char DevicePath[256]; } SP_DEVICE_INTERFACE_DETAIL_DATA;
typedef struct { int32_t Size; uint16_t VendorID, ProductID; int16_t VersionNumber; } HIDD_ATTRIBUTES;
typedef struct {
    uint16_t Usage, UsagePage, InputReportByteLength, OutputReportByteLength, FeatureReportByteLength;
    uint16_t Reserved[17];
    uint16_t Counts[10];
} HIDP_CAPS;
#pragma pack(pop)

typedef struct {
    const char *path;
    uint16_t vendor, product, version;
    uint16_t feature_report_length;
    int is_key;
} HidDevice;

/* The HID interfaces present: a mouse, then one blank key. */
static const HidDevice devices[] = {
    { "\\\\?\\hid#vid_046d&pid_c077#6&2a1f3c&0&0000#{4d1e55b2-f16f-11cf-88cb-001111000030}", 0x046D, 0xC077, 0x0100, 8, 0 },
    { "\\\\?\\hid#vid_3689&pid_8762#6&3b2e4d&0&0000#{4d1e55b2-f16f-11cf-88cb-001111000030}", 0x3689, 0x8762, 0x0100, 256, 1 },
};
#define DEVICE_COUNT ((int)(sizeof devices / sizeof devices[0]))

static const GUID hid_guid = { 0x4D1E55B2, 0xF16F, 0x11CF, { 0x88, 0xCB, 0x00, 0x11, 0x11, 0x00, 0x00, 0x30 } };
static __thread int last_error;

/* kernel32.dll */

int GetLastError(void) { return last_error; }

int lstrlenA(const char *s) { return s ? (int)strlen(s) : 0; }

void RtlMoveMemory(void *dest, const void *source, int length) { memmove(dest, source, (size_t)length); }

void *CreateFileA(const char *name, unsigned access, unsigned share, unsigned security,
                  unsigned disposition, unsigned flags, unsigned template_file)
{
    for (int i = 0; i < DEVICE_COUNT; i++)
        if (name && strcmp(name, devices[i].path) == 0)
            return (void *)&devices[i];
    last_error = ERROR_FILE_NOT_FOUND;
    return INVALID_HANDLE_VALUE;
}

typedef struct {
    char name[64];
    int count, maximum;
    pthread_mutex_t lock;
    pthread_cond_t released;
} Semaphore;

static Semaphore semaphores[16];
static int semaphore_count;
static pthread_mutex_t semaphores_lock = PTHREAD_MUTEX_INITIALIZER;

/* Devices and named semaphores live as long as the process, so closing a handle frees nothing. */
int CloseHandle(void *handle) { return handle != NULL && handle != INVALID_HANDLE_VALUE; }

void *CreateSemaphoreA(int attributes, int initial_count, int maximum_count, const char *name)
{
    Semaphore *s = NULL;
    pthread_mutex_lock(&semaphores_lock);
    for (int i = 0; i < semaphore_count && name; i++)
        if (strcmp(semaphores[i].name, name) == 0)
            s = &semaphores[i];
    if (s)
        last_error = ERROR_ALREADY_EXISTS;
    else if (semaphore_count < 16) {
        s = &semaphores[semaphore_count++];
        strncpy(s->name, name ? name : "", sizeof s->name - 1);
        s->count = initial_count;
        s->maximum = maximum_count;
        pthread_mutex_init(&s->lock, NULL);
        pthread_cond_init(&s->released, NULL);
        last_error = 0;
    }
    pthread_mutex_unlock(&semaphores_lock);
    return s;
}

int WaitForSingleObject(void *handle, unsigned milliseconds)
{
    Semaphore *s = handle;
    struct timespec deadline;
    clock_gettime(CLOCK_REALTIME, &deadline);
    deadline.tv_sec += milliseconds / 1000;
    deadline.tv_nsec += (long)(milliseconds % 1000) * 1000000L;
    if (deadline.tv_nsec >= 1000000000L) { deadline.tv_sec++; deadline.tv_nsec -= 1000000000L; }

    pthread_mutex_lock(&s->lock);
    while (s->count == 0)
        if (pthread_cond_timedwait(&s->released, &s->lock, &deadline) == ETIMEDOUT) {
            pthread_mutex_unlock(&s->lock);
            return WAIT_TIMEOUT;
        }
    s->count--;
    pthread_mutex_unlock(&s->lock);
    return WAIT_OBJECT_0;
}

int ReleaseSemaphore(void *handle, int release_count, int previous_count)
{
    Semaphore *s = handle;
    int ok = 0;
    pthread_mutex_lock(&s->lock);
    if (s->count + release_count <= s->maximum) {
        s->count += release_count;
        pthread_cond_broadcast(&s->released);
        ok = 1;
    } else
        last_error = ERROR_TOO_MANY_POSTS;
    pthread_mutex_unlock(&s->lock);
    return ok;
}

/* SetupApi.dll: one device information set of the HID interfaces present. */

void *SetupDiGetClassDevsA(const GUID *class_guid, int enumerator, int parent, int flags)
{
    return (void *)devices;
}

int SetupDiEnumDeviceInterfaces(void *set, int info, const GUID *class_guid, int index, SP_INTERFACE_DEVICE_DATA *data)
{
    if (index < 0 || index >= DEVICE_COUNT || memcmp(class_guid, &hid_guid, sizeof hid_guid) != 0) {
        last_error = ERROR_NO_MORE_ITEMS;
        return 0;
    }
    data->InterfaceClassGuid = *class_guid;
    data->Flags = 1;
    data->Reserved = index;
    last_error = 0;
    return 1;
}

int SetupDiGetDeviceInterfaceDetailA(void *set, const SP_INTERFACE_DEVICE_DATA *data, SP_DEVICE_INTERFACE_DETAIL_DATA *detail,
                                     int detail_size, int *required_size, int info)
{
    const char *path = devices[data->Reserved].path;
    int needed = (int)(sizeof detail->cbSize + strlen(path) + 1);
    if (required_size) *required_size = needed;
    if (detail->cbSize != (sizeof(void *) == 8 ? 8 : 5)) { last_error = ERROR_INVALID_USER_BUFFER; return 0; }
    if (detail_size < needed) { last_error = ERROR_INSUFFICIENT_BUFFER; return 0; }
    strcpy(detail->DevicePath, path);
    last_error = 0;
    return 1;
}

int SetupDiDestroyDeviceInfoList(void *set) { return 1; }

/* HID.dll: a device handle is its entry in the table, and so is its preparsed data. */

int HidD_GetHidGuid(GUID *guid) { *guid = hid_guid; return 0; }

int HidD_GetAttributes(void *device, HIDD_ATTRIBUTES *attributes)
{
    const HidDevice *d = device;
    attributes->Size = sizeof *attributes;
    attributes->VendorID = d->vendor;
    attributes->ProductID = d->product;
    attributes->VersionNumber = (int16_t)d->version;
    return 1;
}

int HidD_GetPreparsedData(void *device, void **preparsed) { *preparsed = device; return 1; }

int HidD_FreePreparsedData(void *preparsed) { return 1; }

int HidP_GetCaps(void *preparsed, HIDP_CAPS *caps)
{
    memset(caps, 0, sizeof *caps);
    caps->FeatureReportByteLength = ((const HidDevice *)preparsed)->feature_report_length;
    return HIDP_STATUS_SUCCESS;
}

/* A feature report sent to the key is one command; its answer is read back from index 0. */
int HidD_SetFeature(void *device, unsigned char *report, int length)
{
    const HidDevice *d = device;
    if (!d->is_key || length > d->feature_report_length) return 0;
    return usbkey_set_feature(report, length);
}

int HidD_GetFeature(void *device, unsigned char *report, int length)
{
    const HidDevice *d = device;
    if (!d->is_key || length > d->feature_report_length) return 0;
    usbkey_get_feature(report, length);
    return 1;
}
