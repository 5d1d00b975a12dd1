/*
 * Stand-in for the Windows DLLs that modCore declares (kernel32 and shell32), for Mono on
 * Linux. The build compiles this file twice, as libkernel32.so and libshell32.so, beside
 * modCore.dll, where Mono looks for Declare "kernel32" and "shell32.dll". Each function does
 * the real work with POSIX calls. A process "handle" is its process id. Types follow modCore's
 * Declare lines: Long is 64-bit, Integer 32-bit, a String a char pointer.
 */
#include <errno.h>
#include <signal.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <sys/types.h>
#include <sys/wait.h>
#include <time.h>
#include <unistd.h>

typedef struct {
    int64_t hProcess, hThread, dwProcessID, dwThreadID;
} PROCESS_INFORMATION;

/* Runs lpCommandLine through /bin/sh -c, in a process group of its own. */
int64_t CreateProcessA(int64_t app, char *cmd, int64_t pa, int64_t ta, int64_t inherit,
                       int64_t flags, int64_t env, int64_t dir, void *si,
                       PROCESS_INFORMATION *pi)
{
    pid_t pid;
    if (cmd == NULL) return 0;
    pid = fork();
    if (pid < 0) return 0;
    if (pid == 0) {
        setpgid(0, 0);
        execl("/bin/sh", "sh", "-c", cmd, (char *)NULL);
        _exit(127);
    }
    pi->hProcess = pid;
    pi->hThread = 0;
    pi->dwProcessID = pid;
    pi->dwThreadID = 0;
    return 1;
}

/* 0 once the process has ended, 0x102 while it still runs after ms, -1 on failure. */
int64_t WaitForSingleObject(int64_t h, int64_t ms)
{
    struct timespec slice = {0, 10 * 1000 * 1000};
    int64_t waited = 0;
    int status;
    pid_t r;
    if (h <= 0) return -1;
    for (;;) {
        r = waitpid((pid_t)h, &status, WNOHANG);
        if (r == (pid_t)h) return 0;
        if (r < 0) return -1;
        if (ms >= 0 && waited >= ms) return 0x102;
        nanosleep(&slice, NULL);
        waited += 10;
    }
}

int64_t CloseHandle(int64_t h)
{
    return h > 0 ? 1 : 0;
}

/* Ends the process and what it started; nonzero on success. */
int64_t TerminateProcess(int64_t h, int64_t code)
{
    if (h <= 0) return 0;
    if (kill(-(pid_t)h, SIGKILL) == 0 || kill((pid_t)h, SIGKILL) == 0) return 1;
    return 0;
}

/* Full path of an executable named by name, looked up on PATH when it holds no "/". */
static int find_program(const char *name, char *out, size_t size)
{
    const char *path, *p, *end;
    size_t len;
    if (name == NULL || *name == '\0') return 0;
    if (strchr(name, '/') != NULL) {
        if (access(name, X_OK) != 0 || strlen(name) >= size) return 0;
        strcpy(out, name);
        return 1;
    }
    path = getenv("PATH");
    for (p = path; p != NULL && *p != '\0'; p = *end ? end + 1 : end) {
        end = strchr(p, ':');
        if (end == NULL) end = p + strlen(p);
        len = (size_t)(end - p);
        if (len + strlen(name) + 2 > size) continue;
        memcpy(out, p, len);
        out[len] = '/';
        strcpy(out + len + 1, name);
        if (access(out, X_OK) == 0) return 1;
    }
    return 0;
}

/* Starts lpFile with lpParameters as its argument; above 32 on success, 2 when not found. */
int64_t ShellExecuteA(int64_t hwnd, char *op, char *file, char *params, char *dir, int64_t show)
{
    char prog[4096];
    pid_t pid;
    int status;
    if (!find_program(file, prog, sizeof prog)) return 2;
    pid = fork();
    if (pid < 0) return 0;
    if (pid == 0) {
        /* The program is left to run on its own, as the shell does on Windows. */
        if (fork() != 0) _exit(0);
        if (dir != NULL && *dir != '\0' && chdir(dir) != 0) _exit(127);
        if (params != NULL && *params != '\0')
            execl(prog, prog, params, (char *)NULL);
        else
            execl(prog, prog, (char *)NULL);
        _exit(127);
    }
    waitpid(pid, &status, 0);
    return 42;
}

/* The browser named by BROWSER, found on PATH, opens every file here; 31 when there is none. */
int64_t FindExecutableA(char *file, char *dir, char *result)
{
    char prog[4096];
    if (!find_program(getenv("BROWSER"), prog, sizeof prog) || strlen(prog) > 254) return 31;
    strcpy(result, prog);
    return 42;
}

/* There are no short names here: the path itself when it exists, else 0. */
int32_t GetShortPathNameA(char *longpath, char *shortpath, int32_t size)
{
    struct stat st;
    int32_t len;
    if (longpath == NULL || stat(longpath, &st) != 0) return 0;
    len = (int32_t)strlen(longpath);
    if (len >= size) return len + 1;
    strcpy(shortpath, longpath);
    return len;
}

/* 0x10 for a folder, 0x80 for a file (with 0x1 when read-only), -1 when missing. */
int32_t GetFileAttributesA(char *path)
{
    struct stat st;
    if (path == NULL || stat(path, &st) != 0) return -1;
    if (S_ISDIR(st.st_mode)) return 0x10;
    return (st.st_mode & (S_IWUSR | S_IWGRP | S_IWOTH)) ? 0x80 : 0x81;
}
