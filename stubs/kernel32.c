/* Stand-in for the Windows DLL kernel32: the one function the program declares and calls.
   Linux has no 8.3 short names, so a path's short form is the path itself. */
#include <string.h>

int GetShortPathNameA(const char *lpszLongPath, char *lpszShortPath, int cchBuffer)
{
    int length = (int)strlen(lpszLongPath);
    if (length >= cchBuffer)
        return 0;
    memcpy(lpszShortPath, lpszLongPath, length + 1);
    return length;
}
