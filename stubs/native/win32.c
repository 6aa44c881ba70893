/* Stand-in for the Windows DLLs user32 and kernel32: only the functions that the four parts
 * declare. Built twice by build.sh, as libuser32.so and libkernel32.so, beside the programs.
 * No window of another program exists on this host, so no window is ever found. Drives are
 * mount points ("X:\\" names the mount X), read from /proc/mounts (or the file that WIN32_STUB_MOUNTS names). */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

intptr_t FindWindowA(const char *cls, const char *title) { return 0; }
intptr_t SendMessageA(intptr_t hwnd, intptr_t msg, intptr_t wparam, intptr_t lparam) { return 0; }
intptr_t PostMessageA(intptr_t hwnd, intptr_t msg, intptr_t wparam, intptr_t lparam) { return 0; }
int SetProcessWorkingSetSize(intptr_t process, intptr_t min, intptr_t max) { return 1; }

/* The same name always gives the same message id, in the range Windows uses (0xC000-0xFFFF). */
unsigned int RegisterWindowMessageA(const char *name)
{
    unsigned int h = 5381;
    if (name == NULL) return 0;
    while (*name) h = h * 33 + (unsigned char)*name++;
    return 0xC000 + h % 0x4000;
}

/* Undoes the octal escapes (\040 for a space) that /proc/mounts uses in paths. */
static void unescape(char *s)
{
    char *out = s;
    while (*s) {
        if (s[0] == '\\' && s[1] >= '0' && s[1] <= '7' && s[2] && s[3]) {
            *out++ = (char)(((s[1] - '0') << 6) | ((s[2] - '0') << 3) | (s[3] - '0'));
            s += 4;
        } else {
            *out++ = *s++;
        }
    }
    *out = 0;
}

/* Finds the mount whose root is the given path; the last such line wins, as the kernel's does. */
static int find_mount(const char *root, char *source, char *type, size_t size)
{
    char want[4096], line[8192], src[4096], dir[4096], fstype[256];
    const char *file = getenv("WIN32_STUB_MOUNTS");
    size_t n;
    int found = 0;
    FILE *f;

    if (root == NULL) return 0;
    strncpy(want, root, sizeof want - 1);
    want[sizeof want - 1] = 0;
    for (char *p = want; *p; p++) if (*p == '\\') *p = '/';
    n = strlen(want);
    while (n > 1 && want[n - 1] == '/') want[--n] = 0;
    /* A Windows drive root "X:\" names the drive X: here a mount point stands for the letter. */
    if (n > 1 && want[n - 1] == ':') want[--n] = 0;

    f = fopen(file && *file ? file : "/proc/mounts", "r");
    if (f == NULL) return 0;
    while (fgets(line, sizeof line, f)) {
        if (sscanf(line, "%4095s %4095s %255s", src, dir, fstype) != 3) continue;
        unescape(src);
        unescape(dir);
        if (strcmp(dir, want) != 0) continue;
        snprintf(source, size, "%s", src);
        snprintf(type, size, "%s", fstype);
        found = 1;
    }
    fclose(f);
    return found;
}

/* 1 no such root, 3 fixed, 4 remote, 5 CD-ROM, 6 RAM disk. */
unsigned int GetDriveTypeA(const char *root)
{
    char source[4096], type[4096];
    if (!find_mount(root, source, type, sizeof source)) return 1;
    if (strncmp(source, "/dev/sr", 7) == 0 || strncmp(source, "/dev/cdrom", 10) == 0 ||
        strcmp(type, "iso9660") == 0 || strcmp(type, "udf") == 0) return 5;
    if (strcmp(type, "tmpfs") == 0 || strcmp(type, "ramfs") == 0) return 6;
    if (strncmp(type, "nfs", 3) == 0 || strcmp(type, "cifs") == 0 || strcmp(type, "smb3") == 0 ||
        strcmp(type, "smbfs") == 0) return 4;
    return 3;
}

/* Fills the file-system name buffer: vfat as "FAT32", any other type as /proc/mounts names it. */
int GetVolumeInformationA(const char *root, char *volume, int volume_size, int *serial,
                          int *max_component, int *flags, char *fs_name, int fs_name_size)
{
    char source[4096], type[4096];
    if (!find_mount(root, source, type, sizeof source)) return 0;
    if (volume && (volume_size & 0xFFFF) > 0) volume[0] = 0;
    if (serial) *serial = 0;
    if (max_component) *max_component = 255;
    if (flags) *flags = 0;
    if (fs_name && fs_name_size > 0)
        snprintf(fs_name, fs_name_size, "%s", strcmp(type, "vfat") == 0 ? "FAT32" : type);
    return 1;
}
