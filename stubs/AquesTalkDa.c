/*
 * Stand-in for AquesTalkDa.dll, the Windows speech-synthesis library that
 * 001_ShiritoriGame calls to speak each word. It is not a speech engine: it
 * writes the text it was given as one line on standard error and returns 0.
 * ShiritoriGame.csproj builds it as libAquesTalkDa.so beside the exe on
 * non-Windows; on Windows the real DLL is used.
 */
#include <stdio.h>

int AquesTalkDa_PlaySync(const char *koe, int iSpeed)
{
    (void)iSpeed;
    fprintf(stderr, "%s\n", koe);
    fflush(stderr);
    return 0;
}
