/*
 * Stand-in for the Windows DLLs (kernel32, user32, shell32) when the program runs under Mono off
 * Windows: the <dllmap> entries in the X.dll.config files beside the built assemblies load this
 * library (libwin32.so, built by build.sh) in their place. It holds only the entry points the
 * program calls, one section a DLL.
 *
 * kernel32, the device calls of SmartReader: CreateFileW / DeviceIoControl / CloseHandle.
 * \\.\PhysicalDriveN opens while disks/PhysicalDriveN.img lies beside this library; an image is
 * the drive's IDENTIFY sector, its S.M.A.R.T. attribute sector and its threshold sector, 512 bytes
 * each, and answers SMART_GET_VERSION and SMART_RCV_DRIVE_DATA. Any other \\.\ name is a volume
 * that sits on the first drive (IOCTL_STORAGE_GET_DEVICE_NUMBER gives device 0).
 * Failures set errno to the Win32 error code, which Mono hands to Marshal.GetLastWin32Error.
 *
 * kernel32 SetProcessWorkingSetSize, user32 GetLastInputInfo and DestroyIcon, shell32 SHGetFileInfo:
 * each says below what it does on Linux.
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <libgen.h>
#include <limits.h>
#include <pthread.h>
#include <malloc.h>
#include <stdint.h>
#include <stdio.h>
#include <string.h>
#include <time.h>
#include <unistd.h>

typedef int BOOL;
typedef uint32_t DWORD;
typedef void *HANDLE;
typedef const uint16_t *LPCWSTR;

#define INVALID_HANDLE_VALUE ((HANDLE)(intptr_t)-1)
#define ERROR_INVALID_FUNCTION 1
#define ERROR_FILE_NOT_FOUND 2
#define ERROR_INVALID_HANDLE 6
#define ERROR_NOT_SUPPORTED 50
#define ERROR_INSUFFICIENT_BUFFER 122
#define ERROR_MOD_NOT_FOUND 126
#define ERROR_INVALID_CURSOR_HANDLE 1402

/* ---------------------------------------------------------------- kernel32: drive devices */

#define SMART_GET_VERSION 0x00074080
#define SMART_RCV_DRIVE_DATA 0x0007C088
#define IOCTL_STORAGE_GET_DEVICE_NUMBER 0x002D1080
#define ID_CMD 0xEC
#define SMART_CMD 0xB0
#define READ_ATTRIBUTES 0xD0
#define READ_THRESHOLDS 0xD1
#define SECTOR 512

/* Handles: 0x100 + N for \\.\PhysicalDriveN, VOLUME_HANDLE for a volume. */
#define DRIVE_HANDLE_BASE 0x100
#define VOLUME_HANDLE ((HANDLE)(intptr_t)0x200)

static void image_path(int drive, char *path, size_t size)
{
    Dl_info info;
    char self[PATH_MAX];
    dladdr((void *)image_path, &info);
    snprintf(self, sizeof self, "%s", info.dli_fname);
    snprintf(path, size, "%s/disks/PhysicalDrive%d.img", dirname(self), drive);
}

/* Copies sector 0, 1 or 2 of drive's image into buffer. */
static int read_sector(int drive, int sector, uint8_t *buffer)
{
    char path[PATH_MAX];
    FILE *image;
    size_t read;
    image_path(drive, path, sizeof path);
    image = fopen(path, "rb");
    if (image == NULL)
        return 0;
    read = fseek(image, (long)sector * SECTOR, SEEK_SET) == 0 ? fread(buffer, 1, SECTOR, image) : 0;
    fclose(image);
    return read == SECTOR;
}

HANDLE CreateFileW(LPCWSTR name, DWORD desired_access, DWORD share, void *security, DWORD creation,
                   DWORD flags, HANDLE template_file)
{
    char path[PATH_MAX], image[PATH_MAX];
    size_t i;
    int drive;
    for (i = 0; name[i] != 0 && i < sizeof path - 1; i++)
        path[i] = (char)name[i];
    path[i] = 0;
    if (sscanf(path, "\\\\.\\PhysicalDrive%d", &drive) == 1) {
        image_path(drive, image, sizeof image);
        if (drive >= 0 && access(image, R_OK) == 0)
            return (HANDLE)(intptr_t)(DRIVE_HANDLE_BASE + drive);
    } else if (strncmp(path, "\\\\.\\", 4) == 0) {
        return VOLUME_HANDLE;
    }
    errno = ERROR_FILE_NOT_FOUND;
    return INVALID_HANDLE_VALUE;
}

BOOL DeviceIoControl(HANDLE device, DWORD code, void *input, DWORD input_size, void *output,
                     DWORD output_size, DWORD *returned, void *overlapped)
{
    uint8_t *in = input, *out = output;
    intptr_t handle = (intptr_t)device;
    int drive = (int)(handle - DRIVE_HANDLE_BASE), sector;
    if (device == VOLUME_HANDLE && code == IOCTL_STORAGE_GET_DEVICE_NUMBER) {
        /* STORAGE_DEVICE_NUMBER: FILE_DEVICE_DISK, device 0, partition 1 */
        DWORD number[3] = { 7, 0, 1 };
        if (output_size < sizeof number) {
            errno = ERROR_INSUFFICIENT_BUFFER;
            return 0;
        }
        memcpy(out, number, sizeof number);
        *returned = sizeof number;
        return 1;
    }
    if (handle < DRIVE_HANDLE_BASE || handle >= (intptr_t)VOLUME_HANDLE) {
        errno = ERROR_INVALID_HANDLE;
        return 0;
    }
    if (code == SMART_GET_VERSION && output_size >= 24) {
        /* GETVERSIONINPARAMS: version 1.1, device map 1, CAP_ATA_ID_CMD | CAP_SMART_CMD */
        memset(out, 0, 24);
        out[0] = 1;
        out[1] = 1;
        out[3] = 1;
        out[4] = 1 | 4;
        *returned = 24;
        return 1;
    }
    if (code == SMART_RCV_DRIVE_DATA && input_size >= 32 && output_size >= 16 + SECTOR) {
        /* SENDCMDINPARAMS: IDEREGS at 4, features register at 4, command register at 10 */
        if (in[10] == ID_CMD)
            sector = 0;
        else if (in[10] == SMART_CMD && in[4] == READ_ATTRIBUTES)
            sector = 1;
        else if (in[10] == SMART_CMD && in[4] == READ_THRESHOLDS)
            sector = 2;
        else
            sector = -1;
        /* SENDCMDOUTPARAMS: buffer size, DRIVERSTATUS, then the sector */
        memset(out, 0, 16);
        if (sector >= 0 && read_sector(drive, sector, out + 16)) {
            out[0] = SECTOR & 0xFF;
            out[1] = SECTOR >> 8;
            *returned = 16 + SECTOR;
            return 1;
        }
    }
    errno = ERROR_INVALID_FUNCTION;
    return 0;
}

BOOL CloseHandle(HANDLE handle)
{
    return 1;
}

/* ---------------------------------------------------------------- kernel32: memory */

/* ReleaseResourcesTask asks with -1, -1 to trim the working set as far as it goes (NativeMethods.cs declares
 * the sizes as int, so they come as int). Linux sets no working-set limits; what it can trim is
 * the C heap: malloc_trim hands its free pages back to the system. The trim is of this process,
 * the only one the program names. */
BOOL SetProcessWorkingSetSize(HANDLE process, int minimum, int maximum)
{
    if (minimum != -1 || maximum != -1) {
        errno = ERROR_NOT_SUPPORTED;
        return 0;
    }
    malloc_trim(0);
    return 1;
}

/* ---------------------------------------------------------------- user32: idle time, icons */

typedef struct {
    DWORD cbSize;
    DWORD dwTime;
} LASTINPUTINFO;

/* XScreenSaverInfo of the XScreenSaver extension; idle is milliseconds since the last input. */
typedef struct {
    unsigned long window;
    int state, kind;
    unsigned long til_or_since, idle, event_mask;
} XScreenSaverInfo;

/* A library opened here stays loaded (RTLD_NODELETE), so its symbols outlive dlclose. */
static void *x_symbol(const char *library, const char *name)
{
    void *handle = dlopen(library, RTLD_LAZY | RTLD_NODELETE), *symbol;
    if (handle == NULL)
        return NULL;
    symbol = dlsym(handle, name);
    dlclose(handle);
    return symbol;
}

/* dwTime is the tick count of the last input: now minus X's idle time, on the clock of Mono's
 * Environment.TickCount (CLOCK_MONOTONIC_COARSE in milliseconds), so that TickCount - dwTime is
 * the idle time. libX11 and libXss are opened at run time; without a display or the extension
 * the call fails, as on Windows. The display stays open: an X server that loses its last client
 * resets, and its idle time with it. */
BOOL GetLastInputInfo(LASTINPUTINFO *info)
{
    static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
    static void *display;
    void *(*open_display)(const char *) = x_symbol("libX11.so.6", "XOpenDisplay");
    unsigned long (*root_window)(void *) = x_symbol("libX11.so.6", "XDefaultRootWindow");
    int (*x_free)(void *) = x_symbol("libX11.so.6", "XFree");
    int (*query_extension)(void *, int *, int *) = x_symbol("libXss.so.1", "XScreenSaverQueryExtension");
    XScreenSaverInfo *(*alloc_info)(void) = x_symbol("libXss.so.1", "XScreenSaverAllocInfo");
    int (*query_info)(void *, unsigned long, XScreenSaverInfo *) = x_symbol("libXss.so.1", "XScreenSaverQueryInfo");
    XScreenSaverInfo *saver = NULL;
    struct timespec now;
    int event_base, error_base, queried = 0;
    if (open_display == NULL || query_info == NULL) {
        errno = ERROR_MOD_NOT_FOUND;
        return 0;
    }
    pthread_mutex_lock(&lock);
    if (display == NULL)
        display = open_display(NULL);
    if (display != NULL && query_extension(display, &event_base, &error_base))
        saver = alloc_info();
    if (saver != NULL && query_info(display, root_window(display), saver)) {
        clock_gettime(CLOCK_MONOTONIC_COARSE, &now);
        info->dwTime = (DWORD)(now.tv_sec * 1000 + now.tv_nsec / 1000000 - (long)saver->idle);
        queried = 1;
    }
    pthread_mutex_unlock(&lock);
    if (saver != NULL)
        x_free(saver);
    if (!queried)
        errno = ERROR_NOT_SUPPORTED;
    return queried;
}

/* Under Mono an HICON is what Bitmap.GetHicon gives: libgdiplus's GdipCreateHICONFromBitmap, a
 * copy of the bitmap that libgdiplus allocated. Mono never frees it off Windows (Icon.Dispose
 * destroys the handle only on Windows; Icon.FromHandle keeps its own copy from Bitmap.FromHicon,
 * and the X11 tray never reads the handle), so destroying the icon disposes that copy through
 * the libgdiplus Mono has loaded. Without libgdiplus loaded there is no icon to destroy. */
BOOL DestroyIcon(HANDLE icon)
{
    void *gdiplus = dlopen("libgdiplus.so.0", RTLD_LAZY | RTLD_NOLOAD);
    int (*dispose_image)(void *) = gdiplus != NULL ? dlsym(gdiplus, "GdipDisposeImage") : NULL;
    int status = dispose_image != NULL && icon != NULL ? dispose_image(icon) : -1;
    if (gdiplus != NULL)
        dlclose(gdiplus);
    if (status != 0) {
        errno = ERROR_INVALID_CURSOR_HANDLE;
        return 0;
    }
    return 1;
}

/* ---------------------------------------------------------------- shell32: file icons */

/* ShellIcons asks for nothing but a file's icon (SHGFI_ICON with SHGFI_USEFILEATTRIBUTES). Linux
 * keeps no shell icon for a Windows file, so the call gives no information, as Windows does when
 * it has none: hIcon, the first field of SHFILEINFO, stays zero and the result is 0; ShellIcons
 * then returns Nothing (Icon.FromHandle throws on a zero handle, which it catches). */
uintptr_t SHGetFileInfo(const char *path, DWORD attributes, HANDLE *file_info, unsigned size,
                        unsigned flags)
{
    if (file_info != NULL && size >= sizeof *file_info)
        *file_info = NULL;
    return 0;
}
