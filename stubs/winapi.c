/*
 * Stand-in for the Windows DLLs (kernel32, user32, advapi32, shell32, ole32) that FileBarricader
 * 2004 P/Invokes. Windows is not here, so Mono maps those DLL names to this library (dllmap in
 * ~/.mono/config, written by build.sh). It holds only the functions the programs call, written
 * from their VB declarations. Local work is real: files, volumes, the CF_HDROP block and the
 * menus a context-menu handler fills. The desktop and the machine are plain stand-ins: there
 * are no shell icons, window messages are ignored and ExitWindowsEx never shuts anything down.
 */
#define _GNU_SOURCE
#include <mntent.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <sys/statvfs.h>
#include <unistd.h>

typedef int BOOL;
typedef uint16_t WCHAR;

/* ---- kernel32: files ---- */

#define GENERIC_READ 0x80000000u
#define GENERIC_WRITE 0x40000000u
#define MAX_HANDLES 256

/* Mono's FileStream takes only handles that Mono's own file layer opened, so CreateFile opens
 * through it: System.IO.MonoIO.Open, reached through Mono's embedding API, whose FileMode,
 * FileShare and FileOptions values are CreateFile's own. */
void *mono_domain_get(void);
void *mono_get_corlib(void);
void *mono_class_from_name(void *image, const char *name_space, const char *name);
void *mono_method_desc_new(const char *name, int include_namespace);
void *mono_method_desc_search_in_class(void *desc, void *klass);
void mono_method_desc_free(void *desc);
void *mono_string_new(void *domain, const char *text);
void *mono_runtime_invoke(void *method, void *obj, void **params, void **exc);
void *mono_object_unbox(void *obj);

/* CreateFile keeps a duplicate of each descriptor it hands out. Whoever owns the handle (a
 * FileStream) closes it; CloseHandle closes only the kept duplicate, so a number that was
 * closed and reused in between is never touched. */
static int kept[MAX_HANDLES][2];

intptr_t CreateFile(const char *name, uint32_t access, uint32_t share, int security,
                    int disposition, uint32_t flags, int template_file)
{
    static void *open_method;
    int file_access = ((access & GENERIC_READ) ? 1 : 0) | ((access & GENERIC_WRITE) ? 2 : 0);
    int mode = disposition, options = (int)(flags & 0xFFFF0000u), error = 0, i, twin;
    void *args[6], *result, *exc = NULL;
    intptr_t handle;
    (void)security; (void)template_file;
    if (!open_method) {
        void *desc = mono_method_desc_new("System.IO.MonoIO:Open(string,System.IO.FileMode,System.IO.FileAccess,"
                                          "System.IO.FileShare,System.IO.FileOptions,System.IO.MonoIOError&)", 1);
        open_method = mono_method_desc_search_in_class(desc, mono_class_from_name(mono_get_corlib(), "System.IO", "MonoIO"));
        mono_method_desc_free(desc);
    }
    if (!open_method || disposition < 1 || disposition > 5 || !file_access)
        return -1;
    args[0] = mono_string_new(mono_domain_get(), name);
    args[1] = &mode;
    args[2] = &file_access;
    args[3] = &share;
    args[4] = &options;
    args[5] = &error;
    result = mono_runtime_invoke(open_method, NULL, args, &exc);
    if (exc || !result)
        return -1;
    handle = *(intptr_t *)mono_object_unbox(result);
    if (handle == -1)
        return -1;
    for (i = 0; i < MAX_HANDLES && kept[i][0]; i++)
        ;
    twin = i < MAX_HANDLES ? dup((int)handle) : -1;
    if (twin >= 0) {
        kept[i][0] = (int)handle;
        kept[i][1] = twin;
    }
    return handle;
}

BOOL CloseHandle(intptr_t handle)
{
    int i;
    for (i = 0; i < MAX_HANDLES; i++)
        if (kept[i][0] && kept[i][0] == handle) {
            close(kept[i][1]);
            kept[i][0] = kept[i][1] = 0;
            return 1;
        }
    return 0;
}

static void to_unix_path(const char *in, char *out, size_t size)
{
    size_t i;
    for (i = 0; in[i] && i + 1 < size; i++)
        out[i] = in[i] == '\\' ? '/' : in[i];
    out[i] = 0;
}

/* ---- kernel32: volumes ---- */

/* The mount that holds path: the longest mount point that is a prefix of it. */
struct mount { char fsname[4096], dir[4096], type[256]; };

static int find_mount(const char *name, struct mount *found)
{
    char path[4096];
    size_t best = 0;
    struct mntent *m;
    FILE *mounts = setmntent("/proc/self/mounts", "r");
    int ok = 0;
    to_unix_path(name, path, sizeof path);
    if (!mounts)
        return 0;
    while ((m = getmntent(mounts)) != NULL) {
        size_t n = strlen(m->mnt_dir);
        if (strncmp(path, m->mnt_dir, n) == 0 && (n == 1 || path[n] == 0 || path[n] == '/')
            && n >= best) {
            best = n;
            snprintf(found->fsname, sizeof found->fsname, "%s", m->mnt_fsname);
            snprintf(found->dir, sizeof found->dir, "%s", m->mnt_dir);
            snprintf(found->type, sizeof found->type, "%s", m->mnt_type);
            ok = 1;
        }
    }
    endmntent(mounts);
    return ok;
}

int64_t GetVolumeInformation(const char *root, char *volume_name, uint32_t volume_size,
                             uint32_t *serial, uint32_t *max_component, uint32_t *fs_flags,
                             char *fs_name, uint32_t fs_size)
{
    struct mount mount;
    struct statvfs vfs;
    struct stat st;
    if (!find_mount(root, &mount) || statvfs(mount.dir, &vfs) != 0)
        return 0;
    if (volume_name && volume_size)
        snprintf(volume_name, volume_size, "%s", mount.fsname);
    if (fs_name && fs_size)
        snprintf(fs_name, fs_size, "%s", mount.type);
    if (serial)
        *serial = stat(mount.dir, &st) == 0 ? (uint32_t)st.st_dev : 0;
    if (max_component)
        *max_component = (uint32_t)vfs.f_namemax;
    if (fs_flags)
        *fs_flags = 0x1 | 0x2; /* FS_CASE_SENSITIVE, FS_CASE_IS_PRESERVED */
    return 1;
}

int GetDriveType(const char *root)
{
    struct mount mount;
    struct statvfs vfs;
    if (!find_mount(root, &mount) || statvfs(mount.dir, &vfs) != 0)
        return 1; /* DRIVE_NO_ROOT_DIR */
    if (vfs.f_flag & ST_RDONLY)
        return 5; /* DRIVE_CDROM: a medium that can't be written */
    if (!strcmp(mount.type, "tmpfs") || !strcmp(mount.type, "ramfs"))
        return 6; /* DRIVE_RAMDISK */
    if (!strncmp(mount.type, "nfs", 3) || !strcmp(mount.type, "cifs") || !strcmp(mount.type, "smb3"))
        return 4; /* DRIVE_REMOTE */
    return 3; /* DRIVE_FIXED */
}

/* ---- kernel32, advapi32, user32: shutting down ---- */

intptr_t GetCurrentProcess(void) { return -1; }

BOOL OpenProcessToken(int process, int access, intptr_t *token)
{
    (void)process; (void)access;
    *token = 1;
    return 1;
}

BOOL LookupPrivilegeValue(const char *host, const char *name, int64_t *luid)
{
    (void)host;
    if (!name || strcmp(name, "SeShutdownPrivilege"))
        return 0;
    *luid = 19;
    return 1;
}

BOOL AdjustTokenPrivileges(intptr_t token, BOOL disable_all, void *state, int length,
                           void *previous, void *return_length)
{
    (void)token; (void)disable_all; (void)state; (void)length; (void)previous; (void)return_length;
    return 1;
}

BOOL ExitWindowsEx(int flags, int reason)
{
    fprintf(stderr, "ExitWindowsEx: a shutdown was asked for (flags 0x%x, reason 0x%x); "
                    "this stand-in never shuts the machine down.\n", flags, reason);
    return 1;
}

/* ---- user32, shell32: icons and windows ---- */

/* No shell icons here: the SHFILEINFO comes back empty (no icon handle, index 0). */
intptr_t SHGetFileInfo(const char *path, int attributes, void *info, int size, int flags)
{
    (void)path; (void)attributes; (void)flags;
    if (info && size > 0)
        memset(info, 0, (size_t)size);
    return 0;
}

int DestroyIcon(intptr_t icon) { return icon != 0; }

intptr_t SendMessage(void *window, unsigned message, intptr_t wparam, intptr_t lparam)
{
    (void)window; (void)message; (void)wparam; (void)lparam;
    return 0;
}

/* ---- user32: menus a context-menu handler fills ---- */

#define MF_POPUP 0x10
#define MF_BYPOSITION 0x400

struct menu_item { WCHAR *text; uintptr_t id; struct menu *sub; };
struct menu { int count; struct menu_item *items; };

static size_t wide_length(const WCHAR *text)
{
    size_t n = 0;
    while (text && text[n])
        n++;
    return n;
}

void *CreatePopupMenu(void) { return calloc(1, sizeof(struct menu)); }

BOOL InsertMenuW(struct menu *menu, unsigned position, unsigned flags, uintptr_t id, const WCHAR *text)
{
    struct menu_item *items;
    size_t n = wide_length(text);
    if (!menu || !(flags & MF_BYPOSITION))
        return 0;
    items = realloc(menu->items, (menu->count + 1) * sizeof *items);
    if (!items)
        return 0;
    menu->items = items;
    if (position > (unsigned)menu->count)
        position = menu->count;
    memmove(items + position + 1, items + position, (menu->count - position) * sizeof *items);
    items[position].text = calloc(n + 1, sizeof(WCHAR));
    if (text)
        memcpy(items[position].text, text, n * sizeof(WCHAR));
    items[position].sub = (flags & MF_POPUP) ? (struct menu *)id : NULL;
    items[position].id = (flags & MF_POPUP) ? (uintptr_t)-1 : id;
    menu->count++;
    return 1;
}

int GetMenuItemCount(struct menu *menu) { return menu ? menu->count : -1; }

void *GetSubMenu(struct menu *menu, int position)
{
    return menu && position >= 0 && position < menu->count ? menu->items[position].sub : NULL;
}

unsigned GetMenuItemID(struct menu *menu, int position)
{
    return menu && position >= 0 && position < menu->count ? (unsigned)menu->items[position].id : (unsigned)-1;
}

int GetMenuStringW(struct menu *menu, unsigned item, WCHAR *text, int max, unsigned flags)
{
    size_t n;
    if (!menu || !(flags & MF_BYPOSITION) || item >= (unsigned)menu->count)
        return 0;
    n = wide_length(menu->items[item].text);
    if (!text || max <= 0)
        return (int)n;
    if (n > (size_t)max - 1)
        n = (size_t)max - 1;
    memcpy(text, menu->items[item].text, n * sizeof(WCHAR));
    text[n] = 0;
    return (int)n;
}

/* ---- shell32, ole32: the selection Explorer hands over ---- */

/* A CF_HDROP block: DROPFILES (pFiles, pt, fNC, fWide) and then the wide paths, each ending
 * with a null, the list ending with another. The handle is the block itself (fixed memory).
 * Explorer hands wide paths only; a block of narrow ones holds none here. */
struct dropfiles { uint32_t files; int32_t x, y; BOOL nc, wide; };

unsigned DragQueryFileW(void *drop, unsigned index, WCHAR *file, unsigned max)
{
    const struct dropfiles *header = drop;
    const WCHAR *name = (const WCHAR *)((const char *)drop + header->files);
    unsigned count = 0;
    size_t n;
    while (header->wide && (n = wide_length(name)) != 0) {
        if (count == index) {
            if (file && max) {
                if (n > max - 1)
                    n = max - 1;
                memcpy(file, name, n * sizeof(WCHAR));
                file[n] = 0;
            }
            return (unsigned)n;
        }
        name += n + 1;
        count++;
    }
    return index == 0xFFFFFFFFu ? count : 0;
}

/* STGMEDIUM: tymed, the handle, pUnkForRelease. TYMED_HGLOBAL with no owner is freed here. */
struct stgmedium { uint32_t tymed; void *handle; void *release; };

void ReleaseStgMedium(struct stgmedium *medium)
{
    if (medium && medium->tymed == 1 && !medium->release)
        free(medium->handle);
    if (medium)
        medium->handle = NULL;
}
