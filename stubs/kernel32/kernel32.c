/* Stand-in for Windows' kernel32 on Linux (Mono): the calls 001 Module1.Register makes
   (LoadLibraryA, GetProcAddress, CreateThread, WaitForSingleObject, GetExitCodeThread,
   TerminateThread, CloseHandle, FreeLibrary), done with dlopen/dlsym and a POSIX thread.
   Mono's dllmap (BARKODDATABASE.dll.config) points "kernel32" at this library.
   The callers declare handles and results as Long, so results are 64 bits wide. */
#include <dlfcn.h>
#include <pthread.h>
#include <stdint.h>
#include <stdlib.h>
#include <time.h>
#include <errno.h>

typedef int64_t LONGRES;
typedef uint32_t (*THREADPROC)(void *);

typedef struct {
    pthread_t id;
    pthread_mutex_t lock;
    pthread_cond_t ended;
    THREADPROC proc;
    void *param;
    uint32_t exit_code;
    int done, gone, closed;     /* done: the handle is signalled; gone: the thread has ended */
} THREAD;

#define STILL_ACTIVE 259
#define WAIT_OBJECT_0 0
#define WAIT_TIMEOUT 258
#define WAIT_FAILED 0xFFFFFFFF

void *LoadLibraryA(const char *name)
{
    if (name == NULL || *name == 0) return NULL;
    return dlopen(name, RTLD_NOW | RTLD_LOCAL);
}

void *GetProcAddress(void *module, const char *name)
{
    if (module == NULL || name == NULL) return NULL;
    return dlsym(module, name);
}

LONGRES FreeLibrary(void *module)
{
    return module != NULL && dlclose(module) == 0;
}

/* Signals the handle with the thread's exit code, once. */
static void finish(THREAD *t, uint32_t code)
{
    pthread_mutex_lock(&t->lock);
    if (!t->done) {
        t->exit_code = code;
        t->done = 1;
        pthread_cond_broadcast(&t->ended);
    }
    pthread_mutex_unlock(&t->lock);
}

/* Runs when the thread ends, by returning or by TerminateThread's cancel. */
static void gone(void *arg)
{
    THREAD *t = arg;
    int free_it;
    pthread_mutex_lock(&t->lock);
    t->gone = 1;
    free_it = t->closed;
    pthread_cond_broadcast(&t->ended);
    pthread_mutex_unlock(&t->lock);
    if (free_it) free(t);
}

static void *run(void *arg)
{
    THREAD *t = arg;
    pthread_cleanup_push(gone, t);
    pthread_setcanceltype(PTHREAD_CANCEL_ASYNCHRONOUS, NULL);
    uint32_t code = t->proc(t->param);
    pthread_setcanceltype(PTHREAD_CANCEL_DEFERRED, NULL);
    finish(t, code);
    pthread_cleanup_pop(1);
    return NULL;
}

void *CreateThread(void *attributes, uintptr_t stack_size, THREADPROC start, void *param,
                   uint32_t flags, uint32_t *thread_id)
{
    THREAD *t;
    (void)attributes; (void)flags;
    if (start == NULL || (t = calloc(1, sizeof *t)) == NULL) return NULL;
    pthread_mutex_init(&t->lock, NULL);
    pthread_cond_init(&t->ended, NULL);
    t->proc = start;
    t->param = param;
    t->exit_code = STILL_ACTIVE;
    pthread_attr_t a;
    pthread_attr_init(&a);
    pthread_attr_setdetachstate(&a, PTHREAD_CREATE_DETACHED);
    if (stack_size) pthread_attr_setstacksize(&a, stack_size);
    if (pthread_create(&t->id, &a, run, t) != 0) { free(t); t = NULL; }
    pthread_attr_destroy(&a);
    if (t && thread_id) *thread_id = (uint32_t)(uintptr_t)t;
    return t;
}

LONGRES WaitForSingleObject(THREAD *t, uint32_t ms)
{
    struct timespec end;
    int rc = 0;
    if (t == NULL) return WAIT_FAILED;
    clock_gettime(CLOCK_REALTIME, &end);
    end.tv_sec += ms / 1000;
    end.tv_nsec += (long)(ms % 1000) * 1000000;
    if (end.tv_nsec >= 1000000000) { end.tv_sec++; end.tv_nsec -= 1000000000; }
    pthread_mutex_lock(&t->lock);
    while (!t->done && rc != ETIMEDOUT)
        rc = ms == 0xFFFFFFFF ? pthread_cond_wait(&t->ended, &t->lock)
                              : pthread_cond_timedwait(&t->ended, &t->lock, &end);
    rc = t->done ? WAIT_OBJECT_0 : WAIT_TIMEOUT;
    pthread_mutex_unlock(&t->lock);
    return rc;
}

LONGRES GetExitCodeThread(THREAD *t, uint32_t *exit_code)
{
    if (t == NULL || exit_code == NULL) return 0;
    pthread_mutex_lock(&t->lock);
    *exit_code = t->exit_code;
    pthread_mutex_unlock(&t->lock);
    return 1;
}

/* Ends the given thread wherever it is, with the given exit code, as kernel32's does; returns
   once it has ended, so that FreeLibrary after it does not unload code the thread still runs. */
LONGRES TerminateThread(THREAD *t, uint32_t code)
{
    if (t == NULL) return 0;
    finish(t, code);
    pthread_mutex_lock(&t->lock);
    if (!t->gone) pthread_cancel(t->id);
    while (!t->gone) pthread_cond_wait(&t->ended, &t->lock);
    pthread_mutex_unlock(&t->lock);
    return 1;
}

LONGRES CloseHandle(THREAD *t)
{
    int free_it;
    if (t == NULL) return 0;
    pthread_mutex_lock(&t->lock);
    t->closed = 1;
    free_it = t->gone;
    pthread_mutex_unlock(&t->lock);
    if (free_it) free(t);
    return 1;
}
