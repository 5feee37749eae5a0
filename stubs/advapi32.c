/* Stand-in for two Windows API functions that psm_sys declares: advapi32 GetUserNameA and
   Kernel32 GetComputerNameA. Built to libadvapi32.so and loaded with LD_PRELOAD under Mono. */
#include <pwd.h>
#include <string.h>
#include <unistd.h>

static int put(const char *s, char *buf, int *size)
{
    int need = (int)strlen(s) + 1;
    if (*size < need) {
        *size = need;
        return 0;
    }
    memcpy(buf, s, need);
    *size = need;
    return 1;
}

int GetUserNameA(char *buf, int *size)
{
    struct passwd *pw = getpwuid(geteuid());
    return pw ? put(pw->pw_name, buf, size) : 0;
}

int GetComputerNameA(char *buf, int *size)
{
    char host[256];
    if (gethostname(host, sizeof host) != 0)
        return 0;
    host[sizeof host - 1] = 0;
    return put(host, buf, size);
}
