/*
 * Stand-in for the Windows DLLs that the program's Declares call (hid.dll, setupapi.dll,
 * kernel32's CreateFile, user32's RegisterDeviceNotification), for Mono on Linux.
 * It lists one HID interface, the relay board, while the board stand-in (board.c) is running
 * and has published its pseudo-terminal at $RCTRL_BOARD (default /tmp/rctrl-board).
 * Structure layouts are Windows' own, so the same VB code runs on Windows.
 */
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <termios.h>
#include <mono/jit/jit.h>
#include <mono/metadata/object.h>
#include <mono/metadata/class.h>
#include <mono/metadata/appdomain.h>

#define INVALID_HANDLE_VALUE ((intptr_t)-1)
#define HIDP_STATUS_SUCCESS 0x110000

typedef struct { uint32_t d1; uint16_t d2, d3; uint8_t d4[8]; } GUID;
typedef struct { int32_t Size; uint16_t VendorID, ProductID, VersionNumber; } HIDD_ATTRIBUTES;
typedef struct { uint16_t Usage, UsagePage, InputReportByteLength, OutputReportByteLength, FeatureReportByteLength, Rest[27]; } HIDP_CAPS;
typedef struct { int32_t cbSize; GUID InterfaceClassGuid; int32_t Flags; intptr_t Reserved; } SP_DEVICE_INTERFACE_DATA;

static const GUID hid_guid = { 0x4D1E55B2, 0xF16F, 0x11CF, { 0x88, 0xCB, 0x00, 0x11, 0x11, 0x00, 0x00, 0x30 } };
static int device_set, preparsed_data;

static const char *board_path(void)
{
    const char *p = getenv("RCTRL_BOARD");
    return p && *p ? p : "/tmp/rctrl-board";
}

/* The board is plugged in while its published path leads to a live terminal. */
static int board_present(struct stat *st)
{
    return stat(board_path(), st) == 0 && S_ISCHR(st->st_mode);
}

/* True when the handle (under Mono, a file descriptor) is open on the board. */
static int is_board(intptr_t handle)
{
    struct stat board, st;
    return handle >= 0 && board_present(&board) && fstat((int)handle, &st) == 0 && st.st_rdev == board.st_rdev;
}

void HidD_GetHidGuid(GUID *guid) { *guid = hid_guid; }

int HidD_GetAttributes(intptr_t handle, HIDD_ATTRIBUTES *attributes)
{
    if (!is_board(handle)) return 0;
    attributes->VendorID = 0x04D8;
    attributes->ProductID = 0xFE07;
    attributes->VersionNumber = 0x0102;
    return 1;
}

int HidD_GetPreparsedData(intptr_t handle, void **data)
{
    if (!is_board(handle)) return 0;
    *data = &preparsed_data;
    return 1;
}

int HidD_FreePreparsedData(void *data) { return data == &preparsed_data; }

int HidP_GetCaps(void *data, HIDP_CAPS *caps)
{
    memset(caps, 0, sizeof *caps);
    caps->Usage = 1;
    caps->UsagePage = 0xFF00; /* vendor defined */
    caps->InputReportByteLength = 65;
    caps->OutputReportByteLength = 65;
    return HIDP_STATUS_SUCCESS;
}

int HidD_GetNumInputBuffers(intptr_t handle, int32_t *count)
{
    *count = 32;
    return is_board(handle);
}

/* Drops the input the program has not read yet. */
int HidD_FlushQueue(intptr_t handle)
{
    return is_board(handle) && tcflush((int)handle, TCIFLUSH) == 0;
}

void *SetupDiGetClassDevs(const GUID *guid, void *enumerator, void *parent, int32_t flags) { return &device_set; }
void *SetupDiGetClassDevsA(const GUID *, void *, void *, int32_t) __attribute__((alias("SetupDiGetClassDevs")));

int SetupDiEnumDeviceInterfaces(void *set, void *info, const GUID *guid, int32_t index, SP_DEVICE_INTERFACE_DATA *data)
{
    struct stat st;
    if (index != 0 || memcmp(guid, &hid_guid, sizeof hid_guid) != 0 || !board_present(&st)) return 0;
    data->InterfaceClassGuid = hid_guid;
    data->Flags = 1;
    return 1;
}

/* SP_DEVICE_INTERFACE_DETAIL_DATA: cbSize, then the device path. */
int SetupDiGetDeviceInterfaceDetail(void *set, SP_DEVICE_INTERFACE_DATA *data, char *detail, int32_t size, int32_t *required, void *info)
{
    const char *path = board_path();
    int32_t needed = 4 + (int32_t)strlen(path) + 1;
    if (required) *required = needed;
    if (!detail || size < needed) return 0;
    strcpy(detail + 4, path);
    return 1;
}
int SetupDiGetDeviceInterfaceDetailA(void *, SP_DEVICE_INTERFACE_DATA *, char *, int32_t, int32_t *, void *) __attribute__((alias("SetupDiGetDeviceInterfaceDetail")));

int SetupDiDestroyDeviceInfoList(void *set) { return set == &device_set; }

/* Mono's FileStream takes only a handle that Mono opened, so Mono opens the board:
 * File.Open(path, Open, ReadWrite, ReadWrite).SafeFileHandle, whose descriptor is then left to
 * the caller alone. */
intptr_t CreateFile(const char *path, int32_t access, int32_t share, void *security, int32_t disposition, int32_t flags, intptr_t template_file)
{
    struct stat board, st;
    MonoObject *exc = NULL, *stream, *handle, *value;
    MonoImage *corlib = mono_get_corlib();
    MonoClass *safe_handle = mono_class_from_name(corlib, "System.Runtime.InteropServices", "SafeHandle");
    int32_t mode = 3, rw = 3;
    void *args[4];
    intptr_t fd;

    if (!path || !board_present(&board) || stat(path, &st) != 0 || st.st_rdev != board.st_rdev) return INVALID_HANDLE_VALUE;
    args[0] = mono_string_new(mono_domain_get(), path);
    args[1] = &mode;
    args[2] = &rw;
    args[3] = &rw;
    stream = mono_runtime_invoke(mono_class_get_method_from_name(mono_class_from_name(corlib, "System.IO", "File"), "Open", 4), NULL, args, &exc);
    if (exc || !stream) return INVALID_HANDLE_VALUE;
    handle = mono_runtime_invoke(mono_class_get_method_from_name(mono_object_get_class(stream), "get_SafeFileHandle", 0), stream, NULL, &exc);
    value = mono_runtime_invoke(mono_class_get_method_from_name(safe_handle, "DangerousGetHandle", 0), handle, NULL, &exc);
    fd = *(intptr_t *)mono_object_unbox(value);
    mono_runtime_invoke(mono_class_get_method_from_name(safe_handle, "SetHandleAsInvalid", 0), handle, NULL, &exc);
    return fd;
}
intptr_t CreateFileA(const char *, int32_t, int32_t, void *, int32_t, int32_t, intptr_t) __attribute__((alias("CreateFile")));

void *RegisterDeviceNotification(void *recipient, void *filter, int32_t flags) { return recipient ? &device_set : NULL; }
void *RegisterDeviceNotificationA(void *, void *, int32_t) __attribute__((alias("RegisterDeviceNotification")));
