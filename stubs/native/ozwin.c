/*
 * Stand-in for the Windows DLL entries that App.dll declares (kernel32, gdi32, user32,
 * comctl32), for Mono on Linux. stubs/App.dll.config maps those DLL names to this library.
 *  - kernel32: CreateFileA, CreateFileMappingA, MapViewOfFile, UnmapViewOfFile and CloseHandle on
 *    open/mmap (an NTFS stream "file:Comment" is, here, the file of that literal name);
 *    LoadLibraryA, GetProcAddress, FreeLibrary on dlopen/dlsym; LocalLock, LocalUnlock and
 *    LocalFree on malloc'd memory (a local handle is the block's address).
 *  - gdi32: BitBlt is handed on to libgdiplus's own BitBlt, which copies between the HDCs of two
 *    Graphics; DeleteObject frees the GDI+ bitmap that Bitmap.GetHbitmap made; SelectObject only
 *    hands back the object, as a Graphics' HDC already draws on its own bitmap.
 *  - comctl32 ImageList_* (the drag image) and user32 GetDesktopWindow/ReleaseDC: plain stand-ins.
 */
#include <dlfcn.h>
#include <fcntl.h>
#include <stdint.h>
#include <stdlib.h>
#include <sys/mman.h>
#include <sys/stat.h>
#include <unistd.h>

#define GENERIC_WRITE 0x40000000u
#define MAX_VIEWS 64

static struct { void *addr; size_t len; } views[MAX_VIEWS];

intptr_t CreateFileA(const char *name, uint32_t access, int share, int sec, int disposition, int flags, int tmpl)
{
    int fd = open(name, (access & GENERIC_WRITE) ? O_RDWR : O_RDONLY);
    return fd < 0 ? -1 : fd;
}

/* The mapping handle is a second descriptor of the file; the view is mapped from it. */
int CreateFileMappingA(int file, int attrs, int protect, int size_high, int size_low, const char *name)
{
    return dup(file);
}

void *MapViewOfFile(int map, int access, int off_high, int off_low, int length)
{
    struct stat st;
    size_t len = (size_t)length;
    if (len == 0) {
        if (fstat(map, &st) != 0) return NULL;
        len = (size_t)st.st_size - (size_t)off_low;
    }
    void *addr = mmap(NULL, len, PROT_READ, MAP_PRIVATE, map, ((off_t)off_high << 32) | (uint32_t)off_low);
    if (addr == MAP_FAILED) return NULL;
    for (int i = 0; i < MAX_VIEWS; i++)
        if (views[i].addr == NULL) { views[i].addr = addr; views[i].len = len; break; }
    return addr;
}

int UnmapViewOfFile(void *addr)
{
    for (int i = 0; i < MAX_VIEWS; i++)
        if (views[i].addr == addr && addr != NULL) {
            munmap(addr, views[i].len);
            views[i].addr = NULL;
            return 1;
        }
    return 0;
}

int CloseHandle(int handle) { return close(handle) == 0; }

void *LoadLibraryA(const char *name) { return dlopen(name, RTLD_NOW | RTLD_LOCAL); }
void *GetProcAddress(void *module, const char *name) { return dlsym(module, name); }
int FreeLibrary(void *module) { return dlclose(module) == 0; }
void *LocalLock(void *mem) { return mem; }
int LocalUnlock(void *mem) { return 0; }
void *LocalFree(void *mem) { free(mem); return NULL; }

static void *gdiplus(const char *name)
{
    void *lib = dlopen("libgdiplus.so.0", RTLD_NOW);
    return lib ? dlsym(lib, name) : NULL;
}

/* The destination's cairo context (the field after GpGraphics' backend) around the hand-on:
   libgdiplus's BitBlt leaves it on the SOURCE operator, so its state is saved and restored, and
   its surface is flushed, without which the copy and all that was drawn on that window after it
   (a transparent label's text over the picture) did not show here. */
static void *cairo_call(const char *name)
{
    void *cairo = dlopen("libcairo.so.2", RTLD_NOW);
    return cairo ? dlsym(cairo, name) : NULL;
}

int BitBlt(void *dst, int x, int y, int w, int h, void *src, int xs, int ys, int rop)
{
    int (*blt)(void *, int, int, int, int, void *, int, int, int) = gdiplus("BitBlt");
    void (*save)(void *) = cairo_call("cairo_save"), (*restore)(void *) = cairo_call("cairo_restore");
    void *(*target)(void *) = cairo_call("cairo_get_target");
    void (*flush)(void *) = cairo_call("cairo_surface_flush");
    void *ct = *(void **)((char *)dst + sizeof(void *));
    int done;
    if (!blt || !save || !restore || !target || !flush) return 0;
    save(ct);
    done = blt(dst, x, y, w, h, src, xs, ys, rop);
    restore(ct);
    flush(target(ct));
    return done;
}

int DeleteObject(void *obj)
{
    int (*dispose)(void *) = gdiplus("GdipDisposeImage");
    return dispose && dispose(obj) == 0;
}

void *SelectObject(void *hdc, void *obj) { return obj; }
void *GetDesktopWindow(void) { return (void *)1; }
void *ReleaseDC(void *hwnd, void *hdc) { return (void *)1; }
int ImageList_BeginDrag(void *list, int index, int dx, int dy) { return 1; }
int ImageList_DragEnter(void *lock, int x, int y) { return 1; }
int ImageList_DragLeave(void *lock) { return 1; }
int ImageList_DragMove(int x, int y) { return 1; }
int ImageList_EndDrag(void) { return 1; }
