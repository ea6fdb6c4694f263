/*
 * Stand-in for the Windows system DLLs that 001 (the mod launcher support library) P/Invokes:
 * ntdll (RtlGetVersion), kernel32 (GetNativeSystemInfo, GetSystemInfo), shell32 (ExtractIconEx),
 * user32 (DestroyIcon) and ole32 (PropVariantClear). Mono maps those names to this library through
 * DalnoZo.Radical.Simpsons.HitAndRun.ModLauncherSupport.dll.config; winapi.targets builds it.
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

/* There are no icon handles on this platform: no icons extracted. */
uint32_t ExtractIconEx(const void *file, int32_t index, void **large, void **small, uint32_t count)
{
    return 0;
}

/* No handle from ExtractIconEx exists, so none can be destroyed: FALSE. */
int32_t DestroyIcon(void *icon)
{
    return 0;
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
