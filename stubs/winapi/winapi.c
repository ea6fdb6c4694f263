/*
 * Stand-in for the Windows system DLLs that 001 (the mod launcher support library) P/Invokes:
 * ntdll (RtlGetVersion), kernel32 (GetNativeSystemInfo, GetSystemInfo), shell32 (ExtractIconEx),
 * user32 (DestroyIcon) and ole32 (PropVariantClear). Mono maps those names to this library through
 * DalnoZo.Radical.Simpsons.HitAndRun.ModLauncherSupport.dll.config; winapi.targets builds it.
 * Icon handles are libgdiplus images, as Mono's System.Drawing takes them: ExtractIconEx reads the
 * file's first icon group from its PE resources, DestroyIcon disposes the images.
 * Structures are laid out as the P/Invoke declarations in 001 (Util.vb, KnownFolder.vb) marshal them.
 */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/utsname.h>
#include <unistd.h>

/* OSVERSIONINFOW (Util.vb): five DWORDs, then 128 UTF-16 characters. */
typedef struct {
    uint32_t dwOSVersionInfoSize, dwMajorVersion, dwMinorVersion, dwBuildNumber, dwPlatformId;
    uint16_t szCSDVersion[128];
} OSVERSIONINFOW;

/* SYSTEM_INFO (Util.vb): the pointer-sized fields follow the process bitness. */
typedef struct {
    uint16_t wProcessorArchitecture, wReserved;
    uint32_t dwPageSize;
    void *lpMinimumApplicationAddress, *lpMaximumApplicationAddress;
    uintptr_t dwActiveProcessorMask;
    uint32_t dwNumberOfProcessors, dwProcessorType, dwAllocationGranularity;
    uint16_t wProcessorLevel, wProcessorRevision;
} SYSTEM_INFO;

/* PROCESSOR_ARCHITECTURE_* from a machine name as uname or the compiler gives it. */
static uint16_t architecture(const char *machine)
{
    if (!strcmp(machine, "x86_64")) return 9;   /* AMD64 */
    if (!strcmp(machine, "aarch64")) return 12; /* ARM64 */
    if (!strncmp(machine, "arm", 3)) return 5;  /* ARM */
    if (!strcmp(machine, "ia64")) return 6;     /* IA64 */
    return 0;                                   /* INTEL and anything else */
}

static void fill_system_info(SYSTEM_INFO *info, const char *machine)
{
    memset(info, 0, sizeof *info);
    info->wProcessorArchitecture = architecture(machine);
    info->dwPageSize = (uint32_t)sysconf(_SC_PAGESIZE);
    info->dwNumberOfProcessors = (uint32_t)sysconf(_SC_NPROCESSORS_ONLN);
}

/* This kernel's version: "6.1.0-..." gives 6.1, build 0. Returns STATUS_SUCCESS. */
int32_t RtlGetVersion(OSVERSIONINFOW *info)
{
    struct utsname name;
    unsigned major = 0, minor = 0, build = 0;
    if (uname(&name) == 0) sscanf(name.release, "%u.%u.%u", &major, &minor, &build);
    info->dwMajorVersion = major;
    info->dwMinorVersion = minor;
    info->dwBuildNumber = build;
    return 0;
}

/* The machine's architecture. */
void GetNativeSystemInfo(SYSTEM_INFO *info)
{
    struct utsname name;
    fill_system_info(info, uname(&name) == 0 ? name.machine : "");
}

/* The architecture this process runs as. */
void GetSystemInfo(SYSTEM_INFO *info)
{
#if defined(__x86_64__)
    fill_system_info(info, "x86_64");
#elif defined(__aarch64__)
    fill_system_info(info, "aarch64");
#elif defined(__arm__)
    fill_system_info(info, "arm");
#else
    fill_system_info(info, "");
#endif
}

/* libgdiplus (Mono's System.Drawing): its start-up, which loading needs whether or not Mono has started it
 * yet (a second start-up does no harm), an image loaded from a file by its UTF-16 path, and its disposal. */
typedef struct { uint32_t GdiplusVersion; void *DebugEventCallback; int32_t SuppressBackgroundThread, SuppressExternalCodecs; } GdiplusStartupInput;
int32_t GdiplusStartup(uintptr_t *token, const GdiplusStartupInput *input, void *output);
int32_t GdipLoadImageFromFile(const uint16_t *file, void **image);
int32_t GdipDisposeImage(void *image);

/* Little-endian numbers of the file's bytes; 0 past its end. */
static uint32_t u16(const uint8_t *file, size_t size, size_t at) { return at + 2 <= size ? file[at] | file[at + 1] << 8 : 0; }
static uint32_t u32(const uint8_t *file, size_t size, size_t at) { return at + 4 <= size ? u16(file, size, at) | u16(file, size, at + 2) << 16 : 0; }

/* The file offset of an RVA by the PE section table, or 0 when no section holds it. */
static uint32_t file_offset(const uint8_t *file, size_t size, uint32_t rva)
{
    uint32_t pe = u32(file, size, 0x3C), sections = pe + 24 + u16(file, size, pe + 20);
    for (uint32_t i = 0; i < u16(file, size, pe + 6); i++) {
        uint32_t at = sections + 40 * i, start = u32(file, size, at + 12), length = u32(file, size, at + 8);
        if (length < u32(file, size, at + 16)) length = u32(file, size, at + 16);
        if (rva >= start && rva - start < length) return u32(file, size, at + 20) + rva - start;
    }
    return 0;
}

/* In the resource directory at rsrc + dir, the entry with the given ID, or the first entry when id
 * is negative: what it points to, relative to rsrc; 0 when there is none. */
static uint32_t resource_entry(const uint8_t *file, size_t size, uint32_t rsrc, uint32_t dir, int32_t id)
{
    uint32_t count = u16(file, size, rsrc + dir + 12) + u16(file, size, rsrc + dir + 14);
    for (uint32_t i = 0; i < count; i++) {
        uint32_t at = rsrc + dir + 16 + 8 * i;
        if (id < 0 || u32(file, size, at) == (uint32_t)id) return u32(file, size, at + 4) & 0x7FFFFFFF;
    }
    return 0;
}

/* The data of the resource of the given type and ID (first one when id is negative), first language,
 * and its length; NULL when the file has none. */
static const uint8_t *resource(const uint8_t *file, size_t size, uint32_t type, int32_t id, uint32_t *length)
{
    uint32_t pe = u32(file, size, 0x3C), optional = pe + 24;
    if (u32(file, size, pe) != 0x4550) return NULL;
    uint32_t rva = u32(file, size, optional + (u16(file, size, optional) == 0x20B ? 112 : 96) + 16);
    uint32_t rsrc = rva ? file_offset(file, size, rva) : 0, dir = 0;
    if (!rsrc || !(dir = resource_entry(file, size, rsrc, 0, type)) || !(dir = resource_entry(file, size, rsrc, dir, id))
        || !(dir = resource_entry(file, size, rsrc, dir, -1)))
        return NULL;
    uint32_t at = file_offset(file, size, u32(file, size, rsrc + dir));
    *length = u32(file, size, rsrc + dir + 4);
    return at && at <= size && *length <= size - at ? file + at : NULL;
}

/* The icon group's image closest to the given width (0 in an entry means 256), loaded with libgdiplus
 * from a one-image .ico file written to a temporary file; NULL when it can't be. */
static void *load_icon(const uint8_t *file, size_t size, const uint8_t *group, uint32_t group_length, int width)
{
    static uintptr_t token;
    const uint8_t *best = NULL;
    for (uint32_t i = 0; 6 + 14 * i + 14 <= group_length && i < u16(group, group_length, 4); i++) {
        const uint8_t *entry = group + 6 + 14 * i;
        if (!best || abs((entry[0] ? entry[0] : 256) - width) < abs((best[0] ? best[0] : 256) - width)) best = entry;
    }
    uint32_t length;
    const uint8_t *image = best ? resource(file, size, 3, best[12] | best[13] << 8, &length) : NULL;
    char path[] = "/tmp/winapi-icon-XXXXXX";
    int fd = image ? mkstemp(path) : -1;
    if (fd < 0) return NULL;
    /* ICONDIR (reserved, type 1, one image) and ICONDIRENTRY: the group entry's first 8 bytes (size,
     * colours, planes, bits), the image's length and its offset, 22. */
    uint8_t head[22] = {0, 0, 1, 0, 1, 0};
    memcpy(head + 6, best, 8);
    for (int i = 0; i < 4; i++) head[14 + i] = length >> 8 * i;
    head[18] = 22;
    int written = write(fd, head, 22) == 22 && write(fd, image, length) == (ssize_t)length;
    close(fd);
    uint16_t wide[sizeof path];
    for (size_t i = 0; i < sizeof path; i++) wide[i] = (uint8_t)path[i];
    if (!token) {
        GdiplusStartupInput input = {1};
        GdiplusStartup(&token, &input, NULL);
    }
    void *icon = NULL;
    if (written && GdipLoadImageFromFile(wide, &icon) != 0) icon = NULL;
    unlink(path);
    return icon;
}

/* The file's first icon group (the caller asks for one icon, at index 0): its image closest to 32
 * pixels as the large icon and closest to 16 as the small one, libgdiplus images. Returns 1, or 0
 * when the file can't be read, has no icon group or its images can't be loaded. */
uint32_t ExtractIconEx(const char *file, int32_t index, void **large, void **small, uint32_t count)
{
    FILE *stream = fopen(file, "rb");
    if (!stream) return 0;
    fseek(stream, 0, SEEK_END);
    long size = ftell(stream);
    uint8_t *data = size > 0 ? malloc(size) : NULL;
    rewind(stream);
    int whole = data && fread(data, 1, size, stream) == (size_t)size;
    fclose(stream);
    uint32_t length, extracted = 0;
    const uint8_t *group = whole ? resource(data, size, 14, -1, &length) : NULL;
    if (group) {
        void *big = load_icon(data, size, group, length, 32), *little = load_icon(data, size, group, length, 16);
        if (big && little) {
            *large = big;
            *small = little;
            extracted = 1;
        } else {
            if (big) GdipDisposeImage(big);
            if (little) GdipDisposeImage(little);
        }
    }
    free(data);
    return extracted;
}

/* Disposes an image that ExtractIconEx gave. TRUE when it was one. */
int32_t DestroyIcon(void *icon)
{
    return icon && GdipDisposeImage(icon) == 0;
}

/* Frees the string of a VT_LPSTR (30) or VT_LPWSTR (31) variant (COM task memory, malloc under
 * Mono) and zeroes the 16-byte variant. Returns S_OK. */
int32_t PropVariantClear(void *variant)
{
    uint16_t vt = *(uint16_t *)variant;
    if (vt == 30 || vt == 31) free(*(void **)((char *)variant + 8));
    memset(variant, 0, 16);
    return 0;
}
