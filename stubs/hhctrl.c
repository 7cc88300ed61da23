/* Stand-in of Windows' HTML Help viewer (hhctrl.ocx), which can't be had here: not the viewer,
 * only its entry HtmlHelpA, which prints the file it is asked to show and whether it is there. */
#include <stdio.h>
#include <unistd.h>

int HtmlHelpA(void *hwndCaller, const char *pszFile, unsigned int uCommand, int dwData)
{
    printf("HtmlHelp: %s (%s)\n", pszFile, access(pszFile, F_OK) == 0 ? "found" : "missing");
    fflush(stdout);
    return 0;
}
