/* Stand-in for the five kernel32 functions that frmMain declares, built as libkernel32.so
   beside the program. A named file mapping is the POSIX shared-memory object of that name,
   as the Media Center stand-in (mediacenter.c) holds it. */
#define _GNU_SOURCE
#include <fcntl.h>
#include <stdint.h>
#include <stdio.h>
#include <string.h>
#include <sys/mman.h>
#include <unistd.h>

/* A nonzero handle when the named mapping exists, 0 when it doesn't. */
int OpenFileMappingA(int access, int inherit, const char *name)
{
    char path[256];
    snprintf(path, sizeof path, "/%s", name);
    int fd = shm_open(path, O_RDONLY, 0);
    return fd < 0 ? 0 : fd + 1;
}

/* The address of a read-only view, below 2^31 since the form keeps it in an Int32. */
int MapViewOfFile(int handle, int access, int offsetHigh, int offsetLow, int bytes)
{
    if (handle == 0)
        return 0;
    void *view = mmap(NULL, bytes, PROT_READ, MAP_SHARED | MAP_32BIT, handle - 1, offsetLow);
    return view == MAP_FAILED ? 0 : (int)(intptr_t)view;
}

/* Unmaps the one-page view that MapViewOfFile gave. */
int UnmapViewOfFile(int view)
{
    return munmap((void *)(uintptr_t)(unsigned)view, 1) == 0;
}

/* Closes a handle that OpenFileMappingA gave; 0 is no handle. */
int CloseHandle(int handle)
{
    return handle != 0 && close(handle - 1) == 0;
}

/* Copies length bytes from the address that source holds. */
void RtlMoveMemory(void *destination, int source, int length)
{
    memcpy(destination, (void *)(uintptr_t)(unsigned)source, length);
}
