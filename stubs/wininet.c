/* Stand-in for Windows' wininet.dll: InternetSetCookie appends each cookie that gAttach
   hands to the browser, as "url<TAB>name<TAB>data", to the file named by WININET_COOKIES
   (wininet-cookies.txt in the current folder when unset). */
#include <stdio.h>
#include <stdlib.h>

int InternetSetCookie(const char *url, const char *name, const char *data)
{
    const char *path = getenv("WININET_COOKIES");
    FILE *f = fopen(path ? path : "wininet-cookies.txt", "a");
    if (!f)
        return 0;
    fprintf(f, "%s\t%s\t%s\n", url, name ? name : "", data);
    fclose(f);
    return 1;
}
