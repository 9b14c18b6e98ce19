/* Stand-in for the Windows CE device's Toolhelp.dll, built as libToolhelp.so so that
 * Mono's DllImport("Toolhelp.dll") finds it. It lists the processes of Linux's /proc. */
#include <dirent.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

typedef struct {
    int32_t dwSize, cntUsage, th32ProcessID, th32DefaultHeapID, th32ModuleID, cntThreads,
        th32ParentProcessID, pcPriClassBase, dwFlags;
    char szExeFile[260];
    int32_t th32MemoryBase, th32AccessKey;
} PROCESSENTRY32;

typedef struct {
    int count, next;
    PROCESSENTRY32 *entries;
} SNAPSHOT;

#define MAX_SNAPSHOTS 64
static SNAPSHOT *snapshots[MAX_SNAPSHOTS];

static SNAPSHOT *find(intptr_t handle)
{
    return handle > 0 && handle <= MAX_SNAPSHOTS ? snapshots[handle - 1] : NULL;
}

intptr_t CreateToolhelp32Snapshot(int32_t flags, int32_t processid)
{
    int slot = 0;
    while (slot < MAX_SNAPSHOTS && snapshots[slot]) slot++;
    DIR *proc = opendir("/proc");
    if (slot == MAX_SNAPSHOTS || !proc) {
        if (proc) closedir(proc);
        return -1;
    }
    SNAPSHOT *s = calloc(1, sizeof *s);
    struct dirent *d;
    while ((d = readdir(proc))) {
        int pid = atoi(d->d_name);
        if (pid <= 0) continue;
        s->entries = realloc(s->entries, (s->count + 1) * sizeof *s->entries);
        PROCESSENTRY32 *e = memset(&s->entries[s->count++], 0, sizeof *e);
        e->dwSize = sizeof *e;
        e->th32ProcessID = pid;
        char path[64];
        snprintf(path, sizeof path, "/proc/%d/exe", pid);
        ssize_t n = readlink(path, e->szExeFile, sizeof e->szExeFile - 1);
        e->szExeFile[n > 0 ? n : 0] = 0;
        snprintf(path, sizeof path, "/proc/%d/stat", pid);
        FILE *f = fopen(path, "r");
        if (f) {
            if (fscanf(f, "%*d (%*[^)]) %*c %d", &e->th32ParentProcessID) != 1) e->th32ParentProcessID = 0;
            fclose(f);
        }
    }
    closedir(proc);
    snapshots[slot] = s;
    return slot + 1;
}

static int copy_next(intptr_t handle, PROCESSENTRY32 *pe, int first)
{
    SNAPSHOT *s = find(handle);
    if (!s || !pe || pe->dwSize != sizeof *pe) return 0;
    if (first) s->next = 0;
    if (s->next >= s->count) return 0;
    *pe = s->entries[s->next++];
    return 1;
}

int Process32First(int32_t handle, PROCESSENTRY32 *pe) { return copy_next(handle, pe, 1); }

int Process32Next(intptr_t handle, PROCESSENTRY32 *pe) { return copy_next(handle, pe, 0); }

int CloseToolhelp32Snapshot(intptr_t handle)
{
    SNAPSHOT *s = find(handle);
    if (!s) return 0;
    free(s->entries);
    free(s);
    snapshots[handle - 1] = NULL;
    return 1;
}
