/* Stand-in for kernel32.dll's GetDiskFreeSpaceA, which FileCopy.ClusterSize calls and which
   Mono does not have. Mono loads this as libkernel32.so. The figures come from statvfs of the
   root path; a cluster is one sector of the file system's fragment size. */
#include <limits.h>
#include <string.h>
#include <sys/statvfs.h>

static int clamp(unsigned long long n)
{
    return n > INT_MAX ? INT_MAX : (int)n;
}

int GetDiskFreeSpaceA(const char *root, int *sectorsPerCluster, int *bytesPerSector, int *freeClusters, int *totalClusters)
{
    char path[4096];
    size_t n = strlen(root);
    struct statvfs st;

    if (n >= sizeof path)
        return 0;
    memcpy(path, root, n + 1);
    /* The caller passes the drive and ":\"; under Mono the drive of a "." path is "/", so
       "/:\" means "/". */
    if (n > 2 && strcmp(path + n - 2, ":\\") == 0)
        path[n - 2] = '\0';
    if (statvfs(path, &st) != 0)
        return 0;
    *sectorsPerCluster = 1;
    *bytesPerSector = clamp(st.f_frsize);
    *freeClusters = clamp(st.f_bavail);
    *totalClusters = clamp(st.f_blocks);
    return 1;
}
