/* Stand-in for the Windows DLL kernel32: the functions the program declares and calls.
   Linux has no 8.3 short names, so a path's short form is the path itself. */
#include <stdint.h>
#include <string.h>

int GetShortPathNameA(const char *lpszLongPath, char *lpszShortPath, int cchBuffer)
{
    int length = (int)strlen(lpszLongPath);
    if (length >= cchBuffer)
        return length + 1;
    memcpy(lpszShortPath, lpszLongPath, length + 1);
    return length;
}

/* The tokens of the advapi32 stand-in hold nothing to release. */
int CloseHandle(intptr_t hObject)
{
    return hObject != 0;
}
