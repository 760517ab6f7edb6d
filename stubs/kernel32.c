/*
 * Stand-in for the three kernel32 calls of OPM500 (Windows itself is not here):
 * Sleep (MOD_Communication) and QueryPerformanceFrequency/QueryPerformanceCounter (MOD_Timer).
 * Built as libkernel32.dll.so and libKernel32.so, the names Mono looks for.
 */
#include <stdint.h>
#include <time.h>

int Sleep(int milliseconds)
{
    struct timespec t = { milliseconds / 1000, (long)(milliseconds % 1000) * 1000000L };
    while (nanosleep(&t, &t) != 0)
        ;
    return 0;
}

/* ticks per second: the monotonic clock counts in nanoseconds */
short QueryPerformanceFrequency(int64_t *frequency)
{
    *frequency = 1000000000LL;
    return 1;
}

short QueryPerformanceCounter(int64_t *count)
{
    struct timespec t;
    clock_gettime(CLOCK_MONOTONIC, &t);
    *count = (int64_t)t.tv_sec * 1000000000LL + t.tv_nsec;
    return 1;
}
