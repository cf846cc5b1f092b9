/*
 * Stand-in for the Pocket PC that YaTM runs on: the calls it makes into the device's coredll.dll,
 * toolhelp.dll and note_prj.dll (all three are built from this file), answered from this Linux
 * machine.
 *
 * - Processes and threads come from /proc; a process that Mono runs is named after its .exe.
 * - Memory comes from /proc/meminfo, disk space from statvfs ("\" is the root), storage cards are
 *   the volumes mounted under /media or /mnt.
 * - Power comes from /sys/class/power_supply, or from the folder that WINCE_POWER_SUPPLY names.
 * - Windows are the top-level windows of the X display. As the device's shell does, the stand-in
 *   brings a newly shown window to the foreground, and the topmost one when the foreground
 *   window goes; the foreground window is the X focus and the root's _NET_ACTIVE_WINDOW, which
 *   Mono's Windows Forms follows as a window manager's.
 * - The registry and the special folders are kept in the folder that WINCE_ROOT names
 *   (~/.wince when it is not set).
 * - The shell's tray shows each icon as a small window at the top right of the display, named
 *   after the icon ("tray #102"); a click on it reaches the icon's window as the tray's
 *   callback message.
 * - Reset and power off print what the device would do and return: this machine keeps running.
 */
#include <ctype.h>
#include <dirent.h>
#include <errno.h>
#include <poll.h>
#include <pthread.h>
#include <signal.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <sys/statvfs.h>
#include <unistd.h>
#include <X11/Xatom.h>
#include <X11/Xlib.h>
#include <X11/Xutil.h>
#include <X11/extensions/XRes.h>

typedef int BOOL;
typedef intptr_t HANDLE;
#define TRUE 1
#define FALSE 0
#define MAX_PATH 260
#define INVALID_HANDLE_VALUE ((HANDLE)-1)
#define ERROR_SUCCESS 0
#define ERROR_FILE_NOT_FOUND 2
#define ERROR_MORE_DATA 234

/* ---------------------------------------------------------------- the device's own folder */

static const char *device_root(void)
{
    static char home[MAX_PATH];
    const char *root = getenv("WINCE_ROOT");
    if (root && *root)
        return root;
    snprintf(home, sizeof home, "%s/.wince", getenv("HOME") ? getenv("HOME") : "/tmp");
    return home;
}

static int make_folders(const char *path)
{
    char tmp[PATH_MAX];
    snprintf(tmp, sizeof tmp, "%s", path);
    for (char *p = tmp + 1; *p; p++)
        if (*p == '/') {
            *p = 0;
            mkdir(tmp, 0755);
            *p = '/';
        }
    return mkdir(tmp, 0755) == 0 || errno == EEXIST;
}

static void backslashes_to_slashes(char *s)
{
    for (; *s; s++)
        if (*s == '\\')
            *s = '/';
}

/* ---------------------------------------------------------------- registry */
/* A key is a folder, a value a file in it: the value's type (4 bytes), then its data. */

typedef struct { char path[PATH_MAX]; } REGKEY;

static const char *root_key_name(HANDLE key)
{
    switch ((uint32_t)key) {
    case 0x80000000: return "HKEY_CLASSES_ROOT";
    case 0x80000001: return "HKEY_CURRENT_USER";
    case 0x80000002: return "HKEY_LOCAL_MACHINE";
    case 0x80000003: return "HKEY_USERS";
    }
    return NULL;
}

static void key_path(HANDLE key, char *out, size_t size)
{
    const char *root = root_key_name(key);
    if (root)
        snprintf(out, size, "%s/registry/%s", device_root(), root);
    else
        snprintf(out, size, "%s", ((REGKEY *)key)->path);
}

static void value_path(HANDLE key, const char *name, char *out, size_t size)
{
    char folder[PATH_MAX];
    key_path(key, folder, sizeof folder);
    snprintf(out, size, "%s/%s.value", folder, name && *name ? name : "@");
}

long RegCreateKeyEx(HANDLE key, const char *subKey, uint32_t reserved, const char *keyClass,
                    uint32_t options, uint32_t sam, void *security, HANDLE *result, uint32_t *disposition)
{
    REGKEY *created = malloc(sizeof *created);
    char sub[PATH_MAX];
    key_path(key, created->path, sizeof created->path);
    snprintf(sub, sizeof sub, "%s", subKey ? subKey : "");
    backslashes_to_slashes(sub);
    if (*sub)
        snprintf(created->path + strlen(created->path), sizeof created->path - strlen(created->path), "/%s", sub);
    struct stat st;
    BOOL existed = stat(created->path, &st) == 0;
    if (!make_folders(created->path)) {
        free(created);
        return errno;
    }
    if (disposition)
        *disposition = existed ? 2 : 1; /* REG_OPENED_EXISTING_KEY : REG_CREATED_NEW_KEY */
    *result = (HANDLE)created;
    return ERROR_SUCCESS;
}

long RegSetValueEx(HANDLE key, const char *name, uint32_t reserved, uint32_t type,
                   const unsigned char *data, uint32_t size)
{
    char path[PATH_MAX];
    value_path(key, name, path, sizeof path);
    FILE *f = fopen(path, "wb");
    if (!f)
        return errno;
    BOOL written = fwrite(&type, sizeof type, 1, f) == 1 && fwrite(data, 1, size, f) == size;
    return fclose(f) == 0 && written ? ERROR_SUCCESS : EIO;
}

long RegQueryValueEx(HANDLE key, const char *name, uint32_t *reserved, uint32_t *type,
                     unsigned char *data, uint32_t *size)
{
    char path[PATH_MAX];
    value_path(key, name, path, sizeof path);
    FILE *f = fopen(path, "rb");
    if (!f)
        return ERROR_FILE_NOT_FOUND;
    uint32_t stored_type = 0;
    unsigned char buffer[4096];
    size_t length = fread(&stored_type, sizeof stored_type, 1, f) == 1 ? fread(buffer, 1, sizeof buffer, f) : 0;
    fclose(f);
    if (type)
        *type = stored_type;
    long status = ERROR_SUCCESS;
    if (data && size && *size < length)
        status = ERROR_MORE_DATA;
    else if (data)
        memcpy(data, buffer, length);
    if (size)
        *size = length;
    return status;
}

long RegFlushKey(HANDLE key)
{
    return ERROR_SUCCESS; /* every value is written to its file at once */
}

long RegCloseKey(HANDLE key)
{
    if (!root_key_name(key))
        free((REGKEY *)key);
    return ERROR_SUCCESS;
}

/* ---------------------------------------------------------------- special folders, shortcuts */

BOOL SHGetSpecialFolderPath(HANDLE owner, char *path, int folder, BOOL create)
{
    const char *name;
    switch (folder) {
    case 7: name = "Windows/StartUp"; break; /* CSIDL_STARTUP */
    default: return FALSE;
    }
    snprintf(path, MAX_PATH, "%s/%s", device_root(), name);
    return !create || make_folders(path);
}

/* A shortcut of the device is a text file: the length of the target, '#', the target. */
BOOL SHCreateShortcut(const char *shortcut, const char *target)
{
    FILE *f = fopen(shortcut, "w");
    if (!f)
        return FALSE;
    fprintf(f, "%d#%s", (int)strlen(target), target);
    return fclose(f) == 0;
}

/* ---------------------------------------------------------------- processes and threads */

#define TH32CS_SNAPPROCESS 2
#define TH32CS_SNAPTHREAD 4

typedef struct {
    uint32_t dwSize, cntUsage, th32ProcessID, th32DefaultHeapID, th32ModuleID, cntThreads, th32ParentProcessID;
    int32_t pcPriClassBase;
    uint32_t dwFlags;
    char szExeFile[MAX_PATH];
    uint32_t th32MemoryBase, th32AccessKey;
} PROCESSENTRY32;

typedef struct {
    uint32_t dwSize, cntUsage, th32ThreadID, th32OwnerProcessID;
    int32_t tpBasePri, tpDeltaPri;
    uint32_t dwFlags, th32AccessKey, th32CurrentProcessID;
} THREADENTRY32;

typedef struct { int count, next; int ids[][2]; } SNAPSHOT; /* [pid, tid] */

static BOOL is_number(const char *s)
{
    if (!*s)
        return FALSE;
    for (; *s; s++)
        if (!isdigit((unsigned char)*s))
            return FALSE;
    return TRUE;
}

/* Reads a small file of /proc whole; returns its length, or -1. */
static int read_proc(const char *path, char *buffer, int size)
{
    FILE *f = fopen(path, "r");
    if (!f)
        return -1;
    int length = fread(buffer, 1, size - 1, f);
    fclose(f);
    buffer[length] = 0;
    return length;
}

/* The state letter of a process or thread, or 0 when it is gone. */
static char task_state(int id)
{
    char path[64], stat[1024];
    snprintf(path, sizeof path, "/proc/%d/stat", id);
    if (read_proc(path, stat, sizeof stat) < 0 || !strrchr(stat, ')'))
        return 0;
    return strrchr(stat, ')')[2];
}

static void add_id(SNAPSHOT **snap, int *capacity, int pid, int tid)
{
    if ((*snap)->count == *capacity) {
        *capacity *= 2;
        *snap = realloc(*snap, sizeof(SNAPSHOT) + *capacity * sizeof(int[2]));
    }
    (*snap)->ids[(*snap)->count][0] = pid;
    (*snap)->ids[(*snap)->count][1] = tid;
    (*snap)->count++;
}

HANDLE CreateToolhelp32Snapshot(uint32_t flags, uint32_t processId)
{
    int capacity = 256;
    SNAPSHOT *snap = calloc(1, sizeof(SNAPSHOT) + capacity * sizeof(int[2]));
    DIR *proc = opendir("/proc");
    struct dirent *entry;
    while (proc && (entry = readdir(proc))) {
        if (!is_number(entry->d_name))
            continue;
        int pid = atoi(entry->d_name);
        char state = task_state(pid);
        if (!state || state == 'Z') /* a zombie has ended already */
            continue;
        if (flags & TH32CS_SNAPPROCESS)
            add_id(&snap, &capacity, pid, 0);
        if (flags & TH32CS_SNAPTHREAD) {
            char path[64];
            snprintf(path, sizeof path, "/proc/%d/task", pid);
            DIR *tasks = opendir(path);
            struct dirent *task;
            while (tasks && (task = readdir(tasks)))
                if (is_number(task->d_name))
                    add_id(&snap, &capacity, pid, atoi(task->d_name));
            if (tasks)
                closedir(tasks);
        }
    }
    if (proc)
        closedir(proc);
    return (HANDLE)snap;
}

BOOL CloseToolhelp32Snapshot(HANDLE snapshot)
{
    free((SNAPSHOT *)snapshot);
    return TRUE;
}

/* The name the task list shows: the .exe that Mono runs, else the process's own name. */
static void process_name(int pid, char *name, size_t size)
{
    char path[64], cmdline[4096], comm[256];
    snprintf(path, sizeof path, "/proc/%d/cmdline", pid);
    int length = read_proc(path, cmdline, sizeof cmdline);
    if (length > 0) {
        const char *program = strrchr(cmdline, '/') ? strrchr(cmdline, '/') + 1 : cmdline;
        for (const char *arg = cmdline; strncmp(program, "mono", 4) == 0 && arg < cmdline + length; arg += strlen(arg) + 1) {
            size_t n = strlen(arg);
            if (n > 4 && strcasecmp(arg + n - 4, ".exe") == 0) {
                snprintf(name, size, "%s", strrchr(arg, '/') ? strrchr(arg, '/') + 1 : arg);
                return;
            }
        }
    }
    snprintf(path, sizeof path, "/proc/%d/comm", pid);
    if (read_proc(path, comm, sizeof comm) < 0)
        comm[0] = 0;
    comm[strcspn(comm, "\n")] = 0;
    snprintf(name, size, "%s", comm);
}

static uint32_t status_field(int pid, const char *field)
{
    char path[64], status[4096];
    snprintf(path, sizeof path, "/proc/%d/status", pid);
    if (read_proc(path, status, sizeof status) < 0)
        return 0;
    char *line = strstr(status, field);
    return line ? strtoul(line + strlen(field), NULL, 10) : 0;
}

static BOOL next_process(SNAPSHOT *snap, PROCESSENTRY32 *entry)
{
    while (snap->next < snap->count) {
        int pid = snap->ids[snap->next++][0];
        if (!task_state(pid))
            continue; /* ended since the snapshot */
        memset(&entry->cntUsage, 0, sizeof *entry - sizeof entry->dwSize);
        entry->th32ProcessID = pid;
        entry->cntThreads = status_field(pid, "Threads:");
        entry->th32ParentProcessID = status_field(pid, "PPid:");
        process_name(pid, entry->szExeFile, sizeof entry->szExeFile);
        return TRUE;
    }
    return FALSE;
}

BOOL Process32First(HANDLE snapshot, PROCESSENTRY32 *entry)
{
    ((SNAPSHOT *)snapshot)->next = 0;
    return next_process((SNAPSHOT *)snapshot, entry);
}

BOOL Process32Next(HANDLE snapshot, PROCESSENTRY32 *entry)
{
    return next_process((SNAPSHOT *)snapshot, entry);
}

static BOOL next_thread(SNAPSHOT *snap, THREADENTRY32 *entry)
{
    if (snap->next >= snap->count)
        return FALSE;
    memset(&entry->cntUsage, 0, sizeof *entry - sizeof entry->dwSize);
    entry->th32OwnerProcessID = snap->ids[snap->next][0];
    entry->th32ThreadID = snap->ids[snap->next][1];
    snap->next++;
    return TRUE;
}

BOOL Thread32First(HANDLE snapshot, THREADENTRY32 *entry)
{
    ((SNAPSHOT *)snapshot)->next = 0;
    return next_thread((SNAPSHOT *)snapshot, entry);
}

BOOL Thread32Next(HANDLE snapshot, THREADENTRY32 *entry)
{
    return next_thread((SNAPSHOT *)snapshot, entry);
}

/* As on the device, a thread's id serves as its handle. Times are in 100 ns units, of the thread
   alone (/proc/ID/stat would add up all the threads of a process's main thread). */
BOOL GetThreadTimes(HANDLE thread, uint64_t *creation, uint64_t *exit, uint64_t *kernel, uint64_t *user)
{
    char path[64], stat[1024];
    snprintf(path, sizeof path, "/proc/%d/task/%d/stat", (int)thread, (int)thread);
    if (read_proc(path, stat, sizeof stat) < 0 || !strrchr(stat, ')'))
        return FALSE;
    unsigned long long utime = 0, stime = 0, start = 0;
    /* after the name: state ppid pgrp session tty tpgid flags minflt cminflt majflt cmajflt utime
       stime cutime cstime priority nice threads itrealvalue starttime */
    sscanf(strrchr(stat, ')') + 2, "%*c %*d %*d %*d %*d %*d %*u %*u %*u %*u %*u %llu %llu %*d %*d %*d %*d %*d %*d %llu",
           &utime, &stime, &start);
    uint64_t unit = 10000000ULL / sysconf(_SC_CLK_TCK);
    *creation = start * unit;
    *exit = 0;
    *kernel = stime * unit;
    *user = utime * unit;
    return TRUE;
}

HANDLE OpenProcess(uint32_t access, BOOL inherit, uint32_t processId)
{
    return task_state(processId) ? (HANDLE)processId : 0;
}

BOOL TerminateProcess(HANDLE process, uint32_t exitCode)
{
    return kill((pid_t)process, SIGKILL) == 0;
}

BOOL CloseHandle(HANDLE handle)
{
    return TRUE;
}

/* ---------------------------------------------------------------- memory */

typedef struct {
    uint32_t dwLength, dwMemoryLoad;
    uint64_t dwTotalPhys, dwAvailPhys, dwTotalPageFile, dwAvailPageFile, dwTotalVirtual, dwAvailVirtual;
} MEMORYSTATUS;

static uint64_t meminfo(const char *text, const char *field)
{
    const char *line = strstr(text, field);
    return line ? strtoull(line + strlen(field), NULL, 10) * 1024 : 0;
}

void GlobalMemoryStatus(MEMORYSTATUS *status)
{
    char text[8192];
    if (read_proc("/proc/meminfo", text, sizeof text) < 0)
        text[0] = 0;
    status->dwTotalPhys = meminfo(text, "MemTotal:");
    status->dwAvailPhys = meminfo(text, "MemAvailable:");
    status->dwTotalPageFile = meminfo(text, "SwapTotal:");
    status->dwAvailPageFile = meminfo(text, "SwapFree:");
    status->dwTotalVirtual = status->dwTotalPhys + status->dwTotalPageFile;
    status->dwAvailVirtual = status->dwAvailPhys + status->dwAvailPageFile;
    status->dwMemoryLoad = status->dwTotalPhys
        ? (uint32_t)((status->dwTotalPhys - status->dwAvailPhys) * 100 / status->dwTotalPhys) : 0;
}

typedef struct {
    uint16_t wProcessorArchitecture, wReserved;
    uint32_t dwPageSize;
    void *lpMinimumApplicationAddress, *lpMaximumApplicationAddress;
    uintptr_t dwActiveProcessorMask;
    uint32_t dwNumberOfProcessors, dwProcessorType, dwAllocationGranularity;
    uint16_t wProcessorLevel, wProcessorRevision;
} SYSTEM_INFO;

void GetSystemInfo(SYSTEM_INFO *info)
{
    memset(info, 0, sizeof *info);
    info->dwPageSize = sysconf(_SC_PAGESIZE);
    info->dwAllocationGranularity = info->dwPageSize;
    info->dwNumberOfProcessors = sysconf(_SC_NPROCESSORS_ONLN);
}

void *LocalAlloc(uint32_t flags, size_t size)
{
    return calloc(1, size);
}

void *LocalFree(void *memory)
{
    free(memory);
    return NULL;
}

/* ---------------------------------------------------------------- disks and storage cards */

BOOL GetDiskFreeSpaceEx(const char *folder, uint64_t *freeToCaller, uint64_t *total, uint64_t *totalFree)
{
    char path[PATH_MAX];
    struct statvfs vfs;
    snprintf(path, sizeof path, "%s", folder);
    backslashes_to_slashes(path);
    if (statvfs(path, &vfs) != 0)
        return FALSE;
    *freeToCaller = (uint64_t)vfs.f_bavail * vfs.f_frsize;
    *total = (uint64_t)vfs.f_blocks * vfs.f_frsize;
    *totalFree = (uint64_t)vfs.f_bfree * vfs.f_frsize;
    return TRUE;
}

typedef struct {
    uint32_t dwFileAttributes;
    uint64_t ftCreationTime, ftLastAccessTime, ftLastWriteTime;
    uint32_t nFileSizeHigh, nFileSizeLow, dwOID;
    char cFileName[MAX_PATH];
} WIN32_FIND_DATA;

typedef struct { FILE *mounts; } CARDSEARCH;

/* The next volume mounted under /media or /mnt; its name is its path from the root. */
static BOOL next_card(CARDSEARCH *search, WIN32_FIND_DATA *data)
{
    char device[PATH_MAX], folder[PATH_MAX];
    while (fscanf(search->mounts, "%4095s %4095s %*[^\n]", device, folder) == 2) {
        if (strncmp(folder, "/media/", 7) != 0 && strncmp(folder, "/mnt/", 5) != 0)
            continue;
        memset(data, 0, sizeof *data);
        data->dwFileAttributes = 0x110; /* FILE_ATTRIBUTE_DIRECTORY | FILE_ATTRIBUTE_TEMPORARY */
        snprintf(data->cFileName, sizeof data->cFileName, "%s", folder + 1);
        return TRUE;
    }
    return FALSE;
}

HANDLE FindFirstFlashCard(WIN32_FIND_DATA *data)
{
    CARDSEARCH *search = malloc(sizeof *search);
    search->mounts = fopen("/proc/mounts", "r");
    if (search->mounts && next_card(search, data))
        return (HANDLE)search;
    if (search->mounts)
        fclose(search->mounts);
    free(search);
    return INVALID_HANDLE_VALUE;
}

BOOL FindNextFlashCard(HANDLE search, WIN32_FIND_DATA *data)
{
    return next_card((CARDSEARCH *)search, data);
}

BOOL FindClose(HANDLE search)
{
    fclose(((CARDSEARCH *)search)->mounts);
    free((CARDSEARCH *)search);
    return TRUE;
}

/* ---------------------------------------------------------------- power */

typedef struct {
    uint8_t ACLineStatus, BatteryFlag, BatteryLifePercent, Reserved1;
    uint32_t BatteryLifeTime, BatteryFullLifeTime;
} SYSTEM_POWER_STATUS_EX;

static long supply_value(const char *folder, const char *name)
{
    char path[PATH_MAX], text[64];
    snprintf(path, sizeof path, "%s/%s", folder, name);
    return read_proc(path, text, sizeof text) > 0 ? atol(text) : -1;
}

static BOOL supply_is(const char *folder, const char *type)
{
    char path[PATH_MAX], text[64];
    snprintf(path, sizeof path, "%s/type", folder);
    return read_proc(path, text, sizeof text) > 0 && strncmp(text, type, strlen(type)) == 0;
}

BOOL GetSystemPowerStatusEx(SYSTEM_POWER_STATUS_EX *status, BOOL update)
{
    const char *supplies = getenv("WINCE_POWER_SUPPLY");
    if (!supplies || !*supplies)
        supplies = "/sys/class/power_supply";
    status->ACLineStatus = 255;     /* unknown */
    status->BatteryFlag = 128;      /* no battery */
    status->BatteryLifePercent = 255;
    status->BatteryLifeTime = status->BatteryFullLifeTime = 0xFFFFFFFF;
    DIR *dir = opendir(supplies);
    struct dirent *entry;
    while (dir && (entry = readdir(dir))) {
        char folder[PATH_MAX];
        if (entry->d_name[0] == '.')
            continue;
        snprintf(folder, sizeof folder, "%s/%s", supplies, entry->d_name);
        if (supply_is(folder, "Mains")) {
            if (supply_value(folder, "online") == 1 || status->ACLineStatus == 255)
                status->ACLineStatus = supply_value(folder, "online") == 1;
        } else if (supply_is(folder, "Battery") && supply_value(folder, "present") != 0) {
            long percent = supply_value(folder, "capacity");
            char state[32] = "";
            snprintf(folder + strlen(folder), sizeof folder - strlen(folder), "/status");
            read_proc(folder, state, sizeof state);
            folder[strlen(folder) - 7] = 0;
            status->BatteryLifePercent = percent >= 0 && percent <= 100 ? percent : 255;
            status->BatteryFlag = percent < 0 ? 255 : percent > 33 ? 1 : percent > 5 ? 2 : 4;
            if (strncmp(state, "Charging", 8) == 0)
                status->BatteryFlag |= 8;
            /* time left: energy over power, or charge over current, in hours */
            long now = supply_value(folder, "energy_now"), rate = supply_value(folder, "power_now");
            if (now < 0 || rate <= 0) {
                now = supply_value(folder, "charge_now");
                rate = supply_value(folder, "current_now");
            }
            if (strncmp(state, "Discharging", 11) == 0 && now >= 0 && rate > 0)
                status->BatteryLifeTime = (uint32_t)(now * 3600LL / rate);
            if (status->ACLineStatus == 255)
                status->ACLineStatus = 0;
        }
    }
    if (dir)
        closedir(dir);
    return TRUE;
}

#define POWER_STATE_OFF 0x00020000
#define POWER_STATE_RESET 0x00800000

uint32_t SetSystemPowerState(const char *state, uint32_t flags, uint32_t options)
{
    printf("device: %s requested; this machine keeps running\n",
           flags & POWER_STATE_RESET ? "reset" : flags & POWER_STATE_OFF ? "power off" : "power state change");
    fflush(stdout);
    return ERROR_SUCCESS;
}

/* ---------------------------------------------------------------- icons and image lists */
/* An icon is a plain handle that holds its resource id; image lists hold nothing. */

#define ICON_HANDLE 0x10000

HANDLE GetModuleHandle(const char *module)
{
    return 1;
}

HANDLE LoadIcon(HANDLE instance, const char *name)
{
    return name && name[0] == '#' && is_number(name + 1) ? ICON_HANDLE + atoi(name + 1) : 0;
}

BOOL DestroyIcon(HANDLE icon)
{
    return icon != 0;
}

BOOL DeleteObject(HANDLE object)
{
    return object != 0;
}

HANDLE ExtractIconEx(const char *file, int index, HANDLE *large, HANDLE *small, uint32_t count)
{
    return 0;
}

BOOL GetIconInfo(HANDLE icon, void *info)
{
    return FALSE;
}

HANDLE ImageList_Create(int cx, int cy, uint32_t flags, int initial, int grow)
{
    return 1;
}

int ImageList_Add(HANDLE list, HANDLE image, HANDLE mask)
{
    return -1;
}

BOOL ImageList_RemoveAll(HANDLE list)
{
    return TRUE;
}

BOOL ImageList_Destroy(HANDLE list)
{
    return TRUE;
}

typedef struct { HANDLE hIcon; int iIcon; uint32_t dwAttributes; } SHFILEINFO;

/* The system image list: one handle, and icon 0 for every file. */
uintptr_t SHGetFileInfo(const char *path, uint32_t attributes, SHFILEINFO *info, uint32_t size, uint32_t flags)
{
    memset(info, 0, sizeof *info);
    return 1;
}

/* ---------------------------------------------------------------- windows of the X display */

static Display *display;
static pthread_mutex_t display_lock = PTHREAD_MUTEX_INITIALIZER;
static int (*previous_handler)(Display *, XErrorEvent *);
static void start_shell(Display *d);

static int ignore_error(Display *d, XErrorEvent *e)
{
    return 0;
}

/* Opens the display once and holds it; a bad window id is an answer here, not a fault. */
static Display *take_display(void)
{
    pthread_mutex_lock(&display_lock);
    if (!display && (display = XOpenDisplay(NULL)))
        start_shell(display);
    previous_handler = XSetErrorHandler(ignore_error);
    return display;
}

static void give_display(void)
{
    if (display)
        XSync(display, False);
    XSetErrorHandler(previous_handler);
    pthread_mutex_unlock(&display_lock);
}

static BOOL is_window(Display *d, Window w)
{
    XWindowAttributes attributes;
    return w > 1 && XGetWindowAttributes(d, w, &attributes);
}

static BOOL is_viewable(Display *d, Window w)
{
    XWindowAttributes attributes;
    return XGetWindowAttributes(d, w, &attributes) && attributes.map_state == IsViewable;
}

/* The window's ancestor that is a child of the root, or 0. */
static Window top_level(Display *d, Window w)
{
    Window root, parent, *children;
    unsigned count;
    while (w && XQueryTree(d, w, &root, &parent, &children, &count)) {
        if (children)
            XFree(children);
        if (parent == root)
            return w;
        w = parent;
    }
    return 0;
}

/* The top-level windows, bottom first; the caller frees them. */
static Window *top_levels(Display *d, unsigned *count)
{
    Window root, parent, *children = NULL;
    if (!XQueryTree(d, DefaultRootWindow(d), &root, &parent, &children, count))
        *count = 0;
    return children;
}

/* The topmost shown window that is not a menu or the like. */
static Window topmost(Display *d)
{
    unsigned count;
    Window *windows = top_levels(d, &count), found = 0;
    XWindowAttributes attributes;
    for (int i = count - 1; !found && i >= 0; i--)
        if (XGetWindowAttributes(d, windows[i], &attributes) && attributes.map_state == IsViewable
            && !attributes.override_redirect)
            found = windows[i];
    if (windows)
        XFree(windows);
    return found;
}

HANDLE GetActiveWindow(void)
{
    Display *d = take_display();
    Window focus = 0, active = 0;
    int revert;
    if (d) {
        XGetInputFocus(d, &focus, &revert);
        if (is_window(d, focus))
            active = top_level(d, focus);
        if (!active)
            active = topmost(d);
    }
    give_display();
    return active;
}

#define GW_HWNDNEXT 2

/* GW_HWNDNEXT: the next shown top-level window below this one. */
HANDLE GetWindow(HANDLE window, uint32_t relationship)
{
    Window next = 0;
    Display *d = take_display();
    if (d && relationship == GW_HWNDNEXT && window) {
        unsigned count;
        Window *windows = top_levels(d, &count);
        int i = count - 1;
        while (i >= 0 && windows[i] != (Window)window)
            i--;
        while (--i >= 0 && !next)
            if (is_viewable(d, windows[i]))
                next = windows[i];
        if (windows)
            XFree(windows);
    }
    give_display();
    return next;
}

/* The process of the client that owns the window, through the X-Resource extension. */
uint32_t GetWindowThreadProcessId(HANDLE window, uint32_t *processId)
{
    uint32_t pid = 0;
    Display *d = take_display();
    XResClientIdSpec spec = { (XID)window, XRES_CLIENT_ID_PID_MASK };
    XResClientIdValue *values = NULL;
    long count = 0;
    if (d && window && XResQueryClientIds(d, 1, &spec, &count, &values) == Success) {
        for (long i = 0; i < count; i++)
            if (XResGetClientPid(&values[i]) > 0)
                pid = XResGetClientPid(&values[i]);
        XResClientIdsDestroy(count, values);
    }
    give_display();
    if (processId)
        *processId = pid;
    return pid;
}

static Window foreground;

static void activate(Display *d, Window w)
{
    foreground = w;
    XSetInputFocus(d, w ? w : PointerRoot, RevertToPointerRoot, CurrentTime);
    XChangeProperty(d, DefaultRootWindow(d), XInternAtom(d, "_NET_ACTIVE_WINDOW", False), XA_WINDOW, 32,
                    PropModeReplace, (unsigned char *)&w, 1);
}

/* A handle with its low bit set stands for the same window. */
BOOL SetForegroundWindow(HANDLE window)
{
    Display *d = take_display();
    Window w = 0;
    if (d && is_window(d, window))
        w = top_level(d, window);
    else if (d && (window & 1) && is_window(d, window & ~(HANDLE)1))
        w = top_level(d, window & ~(HANDLE)1);
    if (w) {
        XRaiseWindow(d, w);
        if (is_viewable(d, w))
            activate(d, w);
    }
    give_display();
    return w != 0;
}

BOOL ShowWindow(HANDLE window, int command)
{
    Display *d = take_display();
    BOOL was_visible = d && is_viewable(d, window);
    if (d && command == 0) /* SW_HIDE */
        XUnmapWindow(d, window);
    else if (d)
        XMapRaised(d, window);
    give_display();
    return was_visible;
}

/* The X display does not tell which window holds the mouse capture. */
HANDLE GetCapture(void)
{
    return 0;
}

HANDLE SendMessage(HANDLE window, uint32_t message, HANDLE wParam, HANDLE lParam)
{
    return 0;
}

/* Queues the message for a window of Mono's Windows Forms, as its own PostMessage does. */
static BOOL post_message(Display *d, HANDLE window, uint32_t message, HANDLE wParam, HANDLE lParam)
{
    XEvent event;
    memset(&event, 0, sizeof event);
    event.xclient.type = ClientMessage;
    event.xclient.window = window;
    event.xclient.message_type = XInternAtom(d, "_SWF_PostMessageAtom", False);
    event.xclient.format = 32;
    event.xclient.data.l[0] = window;
    event.xclient.data.l[1] = message;
    event.xclient.data.l[2] = wParam;
    event.xclient.data.l[3] = lParam;
    return XSendEvent(d, window, False, NoEventMask, &event) != 0;
}

/* ---------------------------------------------------------------- the shell's tray */

typedef struct {
    int cbSize;
    HANDLE hWnd;
    uint32_t uID, uFlags, uCallbackMessage;
    HANDLE hIcon;
} NOTIFYICONDATA;

#define NIM_ADD 0
#define NIM_MODIFY 1
#define NIM_DELETE 2
#define NIF_MESSAGE 1
#define NIF_ICON 2
#define TRAY_SIZE 16
#define MAX_TRAY_ICONS 16

typedef struct { BOOL used; NOTIFYICONDATA data; Window shown; } TRAYICON;

static TRAYICON tray[MAX_TRAY_ICONS];

static void draw_tray_icon(Display *d, TRAYICON *icon)
{
    char name[32];
    snprintf(name, sizeof name, "tray #%d", (int)(icon->data.hIcon - ICON_HANDLE));
    XStoreName(d, icon->shown, name);
    XClearWindow(d, icon->shown);
    GC gc = XCreateGC(d, icon->shown, 0, NULL);
    XDrawString(d, icon->shown, gc, 1, TRAY_SIZE - 4, name + 6, strlen(name + 6));
    XFreeGC(d, gc);
}

/* The shell: brings shown windows to the foreground, and turns a click on a tray window into
   the callback message of its icon. */
static void *shell(void *unused)
{
    for (;;) {
        struct pollfd fd = { ConnectionNumber(display), POLLIN, 0 };
        poll(&fd, 1, 200);
        Display *d = take_display();
        while (XPending(d)) {
            XEvent event;
            XNextEvent(d, &event);
            if (event.type == MapNotify && event.xmap.event == DefaultRootWindow(d) && !event.xmap.override_redirect)
                activate(d, event.xmap.window);
            else if ((event.type == UnmapNotify && event.xunmap.window == foreground)
                     || (event.type == DestroyNotify && event.xdestroywindow.window == foreground))
                activate(d, topmost(d));
            for (int i = 0; i < MAX_TRAY_ICONS; i++) {
                if (!tray[i].used || tray[i].shown != event.xany.window)
                    continue;
                if (event.type == Expose)
                    draw_tray_icon(d, &tray[i]);
                else if (event.type == ButtonPress || event.type == ButtonRelease)
                    post_message(d, tray[i].data.hWnd, tray[i].data.uCallbackMessage, tray[i].data.uID,
                                 event.type == ButtonPress ? 0x0201 : 0x0202); /* WM_LBUTTONDOWN, WM_LBUTTONUP */
            }
        }
        give_display();
    }
    return NULL;
}

static void start_shell(Display *d)
{
    pthread_t thread;
    XSelectInput(d, DefaultRootWindow(d), SubstructureNotifyMask);
    pthread_create(&thread, NULL, shell, NULL);
}

BOOL Shell_NotifyIcon(uint32_t message, NOTIFYICONDATA *data)
{
    Display *d = take_display();
    TRAYICON *icon = NULL;
    int i;
    for (i = 0; i < MAX_TRAY_ICONS && !icon; i++)
        if (tray[i].used && tray[i].data.hWnd == data->hWnd && tray[i].data.uID == data->uID)
            icon = &tray[i];
    BOOL done = d != NULL;
    if (d && message == NIM_ADD && !icon) {
        for (i = 0; i < MAX_TRAY_ICONS && tray[i].used; i++)
            ;
        if (i < MAX_TRAY_ICONS) {
            icon = &tray[i];
            icon->used = TRUE;
            icon->data = *data;
            XSetWindowAttributes attributes = { .override_redirect = True, .background_pixel = WhitePixel(d, DefaultScreen(d)),
                                                .event_mask = ExposureMask | ButtonPressMask | ButtonReleaseMask };
            icon->shown = XCreateWindow(d, DefaultRootWindow(d), DisplayWidth(d, DefaultScreen(d)) - (i + 1) * 2 * TRAY_SIZE, 0,
                                        2 * TRAY_SIZE, TRAY_SIZE, 0, CopyFromParent, InputOutput, CopyFromParent,
                                        CWOverrideRedirect | CWBackPixel | CWEventMask, &attributes);
            XMapRaised(d, icon->shown);
            draw_tray_icon(d, icon);
        } else
            done = FALSE;
    } else if (d && message == NIM_MODIFY && icon) {
        if (data->uFlags & NIF_ICON)
            icon->data.hIcon = data->hIcon;
        if (data->uFlags & NIF_MESSAGE)
            icon->data.uCallbackMessage = data->uCallbackMessage;
        draw_tray_icon(d, icon);
    } else if (d && message == NIM_DELETE && icon) {
        XDestroyWindow(d, icon->shown);
        icon->used = FALSE;
    } else
        done = FALSE;
    give_display();
    return done;
}
