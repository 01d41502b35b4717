/* Stand-in for the Windows DLL advapi32: Windows sign-in and impersonation, which Linux does not
   have. LogonUser accepts any non-empty user name and password and hands out a non-zero token;
   nothing is impersonated. */
#include <stdint.h>

static intptr_t last_token;

int LogonUser(const char *lpszUsername, const char *lpszDomain, const char *lpszPassword,
              int dwLogonType, int dwLogonProvider, intptr_t *phToken)
{
    if (lpszUsername == 0 || *lpszUsername == 0 || lpszPassword == 0 || *lpszPassword == 0) {
        *phToken = 0;
        return 0;
    }
    *phToken = ++last_token;
    return 1;
}

int ImpersonateLoggedOnUser(intptr_t hToken)
{
    return hToken != 0;
}

int RevertToSelf(void)
{
    return 1;
}
