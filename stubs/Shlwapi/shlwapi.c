/* Stand-in for StrFormatByteSize64A of the Windows SHLWAPI.DLL, the one function DataCheckClass
   declares: writes a byte count as text with three significant digits and a unit
   ("512 bytes", "1.50 KB", "15.0 MB", "465 GB"). Reached through the dllmap in App.exe.config. */
#include <stdio.h>

int StrFormatByteSize64A(long long qdw, char *buf, unsigned int size)
{
    static const char *units[] = { "KB", "MB", "GB", "TB", "PB", "EB" };
    double v = (double)qdw;
    int u = -1, n;

    if (buf == NULL || size == 0)
        return 0;
    if (qdw < 1024) {
        n = snprintf(buf, size, "%lld bytes", qdw);
    } else {
        while (v >= 1024.0 && u < 5) {
            v /= 1024.0;
            u++;
        }
        /* Truncated, not rounded, to three significant digits. */
        if (v < 10.0)
            n = snprintf(buf, size, "%.2f %s", (long long)(v * 100.0) / 100.0, units[u]);
        else if (v < 100.0)
            n = snprintf(buf, size, "%.1f %s", (long long)(v * 10.0) / 10.0, units[u]);
        else
            n = snprintf(buf, size, "%lld %s", (long long)v, units[u]);
    }
    return n;
}
