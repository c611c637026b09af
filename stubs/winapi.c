/* Stand-in for the Windows DLLs that the program's Declare lines name (HID.dll, setupapi.dll,
 * kernel32.dll, user32.dll) and for the plugged-in HID devices, so that the program runs under
 * Mono on Linux. Only the calls the program makes, working on plain files.
 *
 * Devices: each file in the folder $HID_DEVICES is one plugged-in HID device, and its path is
 * the device path. Its first line is "VVVV PPPP IN OUT [keyboard]": vendor and product ID in
 * hex, input and output report lengths in bytes; "keyboard" marks a device held as the system
 * keyboard, which opens only without read or write access. A handle is the file's descriptor.
 * An output report sent to the device is appended to its file as one line of hex bytes.
 * Notifications: from RegisterDeviceNotification until UnregisterDeviceNotification a thread
 * watches the folder and posts WM_DEVICECHANGE to the window as Mono's X11 driver posts
 * messages, a ClientMessage of the atom "_SWF_PostMessageAtom".
 * The Makefile builds it once and links it under each DLL's name. */
#define _GNU_SOURCE
#include <dirent.h>
#include <fcntl.h>
#include <poll.h>
#include <pthread.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/inotify.h>
#include <sys/mman.h>
#include <sys/stat.h>
#include <unistd.h>
#include <X11/Xlib.h>

typedef int BOOL;
typedef unsigned char BOOLEAN;
typedef struct { uint32_t Data1; uint16_t Data2, Data3; uint8_t Data4[8]; } GUID;

#define GENERIC_READ 0x80000000u
#define GENERIC_WRITE 0x40000000u
#define HIDP_STATUS_SUCCESS 0x110000
#define WM_DEVICECHANGE 0x219
#define DBT_DEVICEARRIVAL 0x8000
#define DBT_DEVICEREMOVECOMPLETE 0x8004
#define DBT_DEVTYP_DEVICEINTERFACE 5
#define MAX_HANDLES 1024

static const GUID hid_guid = {0x4D1E55B2, 0xF16F, 0x11CF, {0x88, 0xCB, 0x00, 0x11, 0x11, 0x00, 0x00, 0x30}};

/* The first line of a device file. */
typedef struct { unsigned vendor, product, in, out; int keyboard; } device;

static int read_device(int handle, device *d) {
    char line[128] = "", word[16] = "";
    if (pread(handle, line, sizeof line - 1, 0) <= 0) return 0;
    line[strcspn(line, "\n")] = 0;
    int fields = sscanf(line, "%x %x %u %u %15s", &d->vendor, &d->product, &d->in, &d->out, word);
    d->keyboard = strcmp(word, "keyboard") == 0;
    return fields >= 4;
}

/* kernel32 */

static unsigned input_buffers[MAX_HANDLES];

int CreateFileA(const char *path, unsigned access, unsigned share, void *security, unsigned disposition, unsigned flags, int template) {
    device d;
    int handle = path ? open(path, O_RDWR | O_APPEND | O_CLOEXEC) : -1;
    if (handle >= 0 && (access & (GENERIC_READ | GENERIC_WRITE)) && read_device(handle, &d) && d.keyboard) {
        close(handle);
        return -1;
    }
    if (handle >= 0 && handle < MAX_HANDLES) input_buffers[handle] = 32;
    return handle;
}

/* As on Windows, 0 is no handle: closing it fails and leaves the process's fd 0 open. */
BOOL CloseHandle(int handle) { return handle != 0 && close(handle) == 0; }

/* HID.dll */

typedef struct { uint32_t Size; uint16_t VendorID, ProductID, VersionNumber; } HIDD_ATTRIBUTES;
typedef struct {
    uint16_t Usage, UsagePage, InputReportByteLength, OutputReportByteLength, FeatureReportByteLength;
    uint16_t Reserved[17], NumberOf[10];
} HIDP_CAPS;

static int open_handle(int handle) { return handle >= 0 && handle < MAX_HANDLES && fcntl(handle, F_GETFD) >= 0; }

void HidD_GetHidGuid(GUID *guid) { *guid = hid_guid; }

BOOLEAN HidD_GetAttributes(int handle, HIDD_ATTRIBUTES *attributes) {
    device d;
    if (!read_device(handle, &d)) return 0;
    attributes->VendorID = d.vendor;
    attributes->ProductID = d.product;
    attributes->VersionNumber = 0;
    return 1;
}

BOOLEAN HidD_GetPreparsedData(int handle, device **data) {
    device d;
    if (!read_device(handle, &d) || !(*data = malloc(sizeof d))) return 0;
    **data = d;
    return 1;
}

BOOLEAN HidD_FreePreparsedData(device *data) {
    free(data);
    return 1;
}

int HidP_GetCaps(device *data, HIDP_CAPS *caps) {
    memset(caps, 0, sizeof *caps);
    caps->UsagePage = data->keyboard ? 0x01 : 0xFF00;
    caps->Usage = data->keyboard ? 0x06 : 0x01;
    caps->InputReportByteLength = data->in;
    caps->OutputReportByteLength = data->out;
    return HIDP_STATUS_SUCCESS;
}

BOOLEAN HidD_GetNumInputBuffers(int handle, unsigned *number) {
    if (!open_handle(handle)) return 0;
    *number = input_buffers[handle];
    return 1;
}

BOOLEAN HidD_SetNumInputBuffers(int handle, unsigned number) {
    if (!open_handle(handle)) return 0;
    input_buffers[handle] = number;
    return 1;
}

BOOLEAN HidD_FlushQueue(int handle) { return open_handle(handle); }

/* Fails once the device file is gone, and for a report of another length than the device's. */
BOOLEAN HidD_SetOutputReport(int handle, const uint8_t *report, unsigned length) {
    device d;
    struct stat st;
    if (fstat(handle, &st) || st.st_nlink == 0 || !read_device(handle, &d) || length == 0 || length != d.out) return 0;
    char line[3 * length + 1];
    for (unsigned i = 0; i < length; i++) sprintf(line + 3 * i, i + 1 < length ? "%02X " : "%02X\n", report[i]);
    return write(handle, line, 3 * length) == (ssize_t)(3 * length);
}

/* setupapi.dll: a device information set is the sorted list of the device files' paths. */

typedef struct { int count; char **paths; } device_list;
typedef struct { uint32_t cbSize; GUID InterfaceClassGuid; uint32_t Flags; uintptr_t Reserved; } SP_DEVICE_INTERFACE_DATA;

static int visible(const struct dirent *entry) { return entry->d_name[0] != '.'; }

device_list *SetupDiGetClassDevsA(const GUID *guid, const char *enumerator, void *parent, unsigned flags) {
    const char *folder = getenv("HID_DEVICES");
    struct dirent **names;
    device_list *list = calloc(1, sizeof *list);
    int count = folder && !memcmp(guid, &hid_guid, sizeof hid_guid) ? scandir(folder, &names, visible, alphasort) : -1;
    if (count <= 0) return list;
    list->paths = calloc(count, sizeof *list->paths);
    for (int i = 0; i < count; i++) {
        if (asprintf(&list->paths[list->count], "%s/%s", folder, names[i]->d_name) >= 0) list->count++;
        free(names[i]);
    }
    free(names);
    return list;
}

BOOL SetupDiEnumDeviceInterfaces(device_list *list, void *info, const GUID *guid, unsigned index, SP_DEVICE_INTERFACE_DATA *data) {
    if (index >= (unsigned)list->count) return 0;
    data->InterfaceClassGuid = *guid;
    data->Flags = 1;
    data->Reserved = index;
    return 1;
}

/* The detail is a 4-byte cbSize followed by the path. */
BOOL SetupDiGetDeviceInterfaceDetailA(device_list *list, SP_DEVICE_INTERFACE_DATA *data, char *detail, unsigned size, unsigned *required, void *info) {
    const char *path = list->paths[data->Reserved];
    unsigned needed = 4 + strlen(path) + 1;
    if (required) *required = needed;
    if (!detail || size < needed) return 0;
    strcpy(detail + 4, path);
    return 1;
}

BOOL SetupDiDestroyDeviceInfoList(device_list *list) {
    for (int i = 0; i < list->count; i++) free(list->paths[i]);
    free(list->paths);
    free(list);
    return 1;
}

/* user32.dll: a notification handle is 1 + the index of its watch. */

typedef struct { char *folder; unsigned long window; Display *display; int inotify; volatile int stop; pthread_t thread; } watch;
#define WATCHES 16
static watch watches[WATCHES];

/* Messages carry lParam in 32 bits, so the DEV_BROADCAST_DEVICEINTERFACE they point to lies in
 * slots of one mapping below 2 GiB; a slot is reused only after SLOTS later messages. */
#define SLOTS 16
#define SLOT_SIZE 4096
static char *broadcasts;
static unsigned next_slot;

static void *watch_folder(void *argument) {
    watch *w = argument;
    Atom post_message = XInternAtom(w->display, "_SWF_PostMessageAtom", False);
    char buffer[4096] __attribute__((aligned(8)));
    struct pollfd inotify = {w->inotify, POLLIN, 0};
    while (!w->stop) {
        ssize_t length = poll(&inotify, 1, 100) > 0 ? read(w->inotify, buffer, sizeof buffer) : 0;
        for (char *p = buffer; p < buffer + length; p += sizeof(struct inotify_event) + ((struct inotify_event *)p)->len) {
            struct inotify_event *event = (struct inotify_event *)p;
            uint32_t *broadcast = (uint32_t *)(broadcasts + __sync_fetch_and_add(&next_slot, 1) % SLOTS * SLOT_SIZE);
            broadcast[1] = DBT_DEVTYP_DEVICEINTERFACE;
            memcpy(broadcast + 3, &hid_guid, sizeof hid_guid);
            broadcast[0] = 28 + snprintf((char *)(broadcast + 7), SLOT_SIZE - 28, "%s/%s", w->folder, event->name) + 1;
            XEvent message = {.xclient = {.type = ClientMessage, .window = w->window, .message_type = post_message, .format = 32}};
            message.xclient.data.l[0] = w->window;
            message.xclient.data.l[1] = WM_DEVICECHANGE;
            message.xclient.data.l[2] = event->mask & (IN_DELETE | IN_MOVED_FROM) ? DBT_DEVICEREMOVECOMPLETE : DBT_DEVICEARRIVAL;
            message.xclient.data.l[3] = (long)broadcast;
            XSendEvent(w->display, w->window, False, NoEventMask, &message);
            XFlush(w->display);
        }
    }
    return NULL;
}

static void release(watch *w) {
    if (w->display) XCloseDisplay(w->display);
    close(w->inotify);
    free(w->folder);
    memset(w, 0, sizeof *w);
}

BOOL UnregisterDeviceNotification(uintptr_t handle) {
    if (handle < 1 || handle > WATCHES || !watches[handle - 1].folder) return 0;
    watches[handle - 1].stop = 1;
    pthread_join(watches[handle - 1].thread, NULL);
    release(&watches[handle - 1]);
    return 1;
}

uintptr_t RegisterDeviceNotificationA(unsigned long window, void *filter, unsigned flags) {
    const char *folder = getenv("HID_DEVICES");
    int i = 0;
    while (i < WATCHES && watches[i].folder) i++;
    if (!broadcasts) {
        broadcasts = mmap((void *)0x10000000, SLOTS * SLOT_SIZE, PROT_READ | PROT_WRITE, MAP_PRIVATE | MAP_ANONYMOUS | MAP_FIXED_NOREPLACE, -1, 0);
        if (broadcasts == MAP_FAILED) broadcasts = NULL;
    }
    if (i == WATCHES || !folder || !broadcasts) return 0;
    watch *w = &watches[i];
    w->folder = strdup(folder);
    w->window = window;
    w->display = XOpenDisplay(NULL);
    w->inotify = inotify_init1(IN_CLOEXEC);
    if (!w->display || inotify_add_watch(w->inotify, folder, IN_CREATE | IN_MOVED_TO | IN_DELETE | IN_MOVED_FROM) < 0 || pthread_create(&w->thread, NULL, watch_folder, w)) {
        release(w);
        return 0;
    }
    return i + 1;
}
