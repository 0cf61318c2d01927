/*
 * Stand-in for the three Windows kernel32 functions that NamingControlLibrary calls through
 * DllImport ("kernel32"): Sleep, RtlMoveMemory and GetLocalTime, done with the C library.
 * Built as libkernel32.so beside the program, where Mono looks for it.
 */
#include <string.h>
#include <sys/time.h>
#include <time.h>
#include <unistd.h>

typedef struct {
    short wYear, wMonth, wDayOfWeek, wDay, wHour, wMinute, wSecond, wMilliseconds;
} SYSTEMTIME;

void Sleep(int milliseconds)
{
    if (milliseconds > 0)
        usleep((useconds_t)milliseconds * 1000);
}

void RtlMoveMemory(void *destination, const void *source, int length)
{
    if (length > 0)
        memmove(destination, source, (size_t)length);
}

void GetLocalTime(SYSTEMTIME *st)
{
    struct timeval now;
    struct tm local;
    gettimeofday(&now, NULL);
    localtime_r(&now.tv_sec, &local);
    st->wYear = (short)(local.tm_year + 1900);
    st->wMonth = (short)(local.tm_mon + 1);
    st->wDayOfWeek = (short)local.tm_wday;
    st->wDay = (short)local.tm_mday;
    st->wHour = (short)local.tm_hour;
    st->wMinute = (short)local.tm_min;
    st->wSecond = (short)local.tm_sec;
    st->wMilliseconds = (short)(now.tv_usec / 1000);
}
