/*
 * Stand-in for the native defragmentation engine behind DefragWrapper (004), which is not in the
 * repo. build.sh compiles it into stubs/defrag/bin/libdefragengine.so; Core copies it beside the assemblies.
 *
 * It walks the files of one volume below the folder it is given (a drive such as "C:\" is taken as
 * "/", as MONO_IOMAP takes it), counts each file's clusters (file size / cluster size from statvfs)
 * and, as fragmented, the clusters of every file with more than one extent (FIEMAP gives a file's
 * extents; where FIEMAP is not to be had a file counts as one extent). It fills the 640-byte block
 * that DefragWrapper.ReadData reads and calls the wrapper back: ClearScreen at the start, ShowStatus
 * as the share done grows, ShowAnalyze and DrawCluster (color 1) for each fragmented file. It stops
 * when the running flag asks (1) and sets it to 2 when it stops or ends.
 *
 * Defragment mode analyses only: this stand-in cannot move clusters, so it never uses freeSpace.
 */
#define _GNU_SOURCE
#include <fcntl.h>
#include <ftw.h>
#include <linux/fiemap.h>
#include <linux/fs.h>
#include <stdint.h>
#include <string.h>
#include <sys/ioctl.h>
#include <sys/stat.h>
#include <sys/statvfs.h>
#include <time.h>
#include <unistd.h>

/* The block as DefragWrapper.ReadData reads it. */
struct defrag_data {
    int32_t step;
    int32_t step_done;
    int32_t step_todo;
    int32_t fragmented_clusters;
    uint32_t clusters_count;
    uint32_t reserved;
    uint16_t drive[308];
};
_Static_assert(sizeof(struct defrag_data) == 640, "DefragDataStruct is 640 bytes");

/* The item handed to ShowAnalyze: its clusters and fragments, the rest left zero. */
struct defrag_item {
    uint64_t clusters;
    uint64_t fragments;
    uint8_t reserved[120];
};
_Static_assert(sizeof(struct defrag_item) == 136, "ItemStruct is 136 bytes");

typedef void (*clear_screen_fn)(const uint16_t *message);
typedef void (*show_status_fn)(struct defrag_data *data);
typedef void (*draw_cluster_fn)(struct defrag_data *data, uint64_t start, uint64_t end, int color);
typedef void (*show_analyze_fn)(struct defrag_data *data, struct defrag_item *item);

struct run {
    volatile int32_t *running;
    struct defrag_data *data;
    show_status_fn show_status;
    draw_cluster_fn draw_cluster;
    show_analyze_fn show_analyze;
    uint64_t cluster_size;
    uint64_t clusters_done;
    int percent;
    int speed;
    int files;
    struct timespec batch_start;
};

/* nftw hands no pointer to its callback: the run of this thread is kept here. */
static __thread struct run *current;

static double seconds_since(const struct timespec *start)
{
    struct timespec now;
    clock_gettime(CLOCK_MONOTONIC, &now);
    return (now.tv_sec - start->tv_sec) + (now.tv_nsec - start->tv_nsec) / 1e9;
}

/* Counts the fragments of an open file: extents that do not follow the one before on disk and in
 * the file. With draw, hands each fragment to DrawCluster. Returns 1 where FIEMAP fails. */
static uint64_t fragments_of(int fd, struct run *r, int draw)
{
    union {
        struct fiemap map;
        char space[sizeof(struct fiemap) + 32 * sizeof(struct fiemap_extent)];
    } u;
    uint64_t fragments = 0, start = 0, logical_end = 0, physical_start = 0, physical_end = 0;
    int last = 0;
    while (!last) {
        memset(&u.map, 0, sizeof u.map);
        u.map.fm_start = start;
        u.map.fm_length = FIEMAP_MAX_OFFSET - start;
        u.map.fm_extent_count = 32;
        if (ioctl(fd, FS_IOC_FIEMAP, &u.map) < 0)
            return 1;
        if (u.map.fm_mapped_extents == 0)
            break;
        for (uint32_t i = 0; i < u.map.fm_mapped_extents; i++) {
            struct fiemap_extent *e = &u.map.fm_extents[i];
            if (fragments == 0 || e->fe_logical != logical_end || e->fe_physical != physical_end) {
                if (draw && fragments > 0)
                    r->draw_cluster(r->data, physical_start / r->cluster_size, physical_end / r->cluster_size, 1);
                fragments++;
                physical_start = e->fe_physical;
            }
            logical_end = e->fe_logical + e->fe_length;
            physical_end = e->fe_physical + e->fe_length;
            last = (e->fe_flags & FIEMAP_EXTENT_LAST) != 0;
        }
        start = logical_end;
    }
    if (draw && fragments > 0)
        r->draw_cluster(r->data, physical_start / r->cluster_size, physical_end / r->cluster_size, 1);
    return fragments;
}

static int visit(const char *path, const struct stat *st, int type, struct FTW *ftw)
{
    struct run *r = current;
    (void) ftw;
    if (*r->running != 0)
        return 1;
    if (type != FTW_F || !S_ISREG(st->st_mode))
        return 0;

    uint64_t clusters = ((uint64_t) st->st_size + r->cluster_size - 1) / r->cluster_size;
    uint64_t fragments = 1;
    int fd = open(path, O_RDONLY | O_NOFOLLOW | O_NONBLOCK | O_CLOEXEC);
    if (fd >= 0)
        fragments = fragments_of(fd, r, 0);

    r->data->clusters_count += (uint32_t) clusters;
    r->clusters_done += clusters;
    r->data->step_done = r->clusters_done < (uint64_t) r->data->step_todo ? (int32_t) r->clusters_done : r->data->step_todo;
    if (fragments > 1) {
        struct defrag_item item;
        memset(&item, 0, sizeof item);
        item.clusters = clusters;
        item.fragments = fragments;
        r->data->fragmented_clusters += (int32_t) clusters;
        r->show_analyze(r->data, &item);
        if (fd >= 0)
            fragments_of(fd, r, 1);
    }
    if (fd >= 0)
        close(fd);

    int percent = r->data->step_todo > 0 ? (int) ((int64_t) r->data->step_done * 100 / r->data->step_todo) : 0;
    if (percent != r->percent) {
        r->percent = percent;
        r->show_status(r->data);
    }

    /* Below 100 % speed, rests after each batch of files so that work takes speed % of the time. */
    if (r->speed > 0 && r->speed < 100 && ++r->files % 64 == 0) {
        double rest = seconds_since(&r->batch_start) * (100 - r->speed) / r->speed;
        struct timespec pause = { (time_t) rest, (long) ((rest - (time_t) rest) * 1e9) };
        nanosleep(&pause, NULL);
        clock_gettime(CLOCK_MONOTONIC, &r->batch_start);
    }
    return 0;
}

/* UTF-16 to UTF-8, with a drive letter ("C:") dropped and backslashes made slashes. */
static void to_path(const uint16_t *drive, char *path, size_t size)
{
    size_t n = 0;
    if (drive[0] != 0 && drive[1] == ':')
        drive += 2;
    for (; *drive != 0 && n + 4 < size; drive++) {
        uint32_t c = *drive;
        if (c >= 0xD800 && c < 0xDC00 && drive[1] >= 0xDC00 && drive[1] < 0xE000)
            c = 0x10000 + ((c - 0xD800) << 10) + (*++drive - 0xDC00);
        if (c == '\\')
            c = '/';
        if (c < 0x80) {
            path[n++] = (char) c;
        } else if (c < 0x800) {
            path[n++] = (char) (0xC0 | c >> 6);
            path[n++] = (char) (0x80 | (c & 0x3F));
        } else if (c < 0x10000) {
            path[n++] = (char) (0xE0 | c >> 12);
            path[n++] = (char) (0x80 | (c >> 6 & 0x3F));
            path[n++] = (char) (0x80 | (c & 0x3F));
        } else {
            path[n++] = (char) (0xF0 | c >> 18);
            path[n++] = (char) (0x80 | (c >> 12 & 0x3F));
            path[n++] = (char) (0x80 | (c >> 6 & 0x3F));
            path[n++] = (char) (0x80 | (c & 0x3F));
        }
    }
    if (n == 0)
        path[n++] = '/';
    path[n] = 0;
}

/*
 * Analyses (mode 0) or defragments (mode 1, here analysis only) the drive. Returns 0 when done,
 * 1 when stopped, -1 when the drive cannot be read; the flag is 2 afterwards in every case.
 */
int DefragRun(const uint16_t *drive, int mode, int speed, double freeSpace, volatile int32_t *running,
              struct defrag_data *data, clear_screen_fn clear_screen, show_status_fn show_status,
              draw_cluster_fn draw_cluster, show_analyze_fn show_analyze)
{
    static const char title[] = "Analyzing ";
    uint16_t message[sizeof title + 308];
    char path[4096];
    struct statvfs vfs;
    struct run r;
    size_t n;
    int result;
    (void) mode;
    (void) freeSpace;

    memset(data, 0, sizeof *data);
    for (n = 0; drive[n] != 0 && n < 307; n++)
        data->drive[n] = drive[n];
    for (n = 0; title[n] != 0; n++)
        message[n] = (uint16_t) title[n];
    memcpy(message + n, data->drive, sizeof data->drive);
    clear_screen(message);

    to_path(drive, path, sizeof path);
    if (statvfs(path, &vfs) != 0) {
        *running = 2;
        return -1;
    }
    memset(&r, 0, sizeof r);
    r.running = running;
    r.data = data;
    r.show_status = show_status;
    r.draw_cluster = draw_cluster;
    r.show_analyze = show_analyze;
    r.cluster_size = vfs.f_frsize != 0 ? vfs.f_frsize : vfs.f_bsize;
    r.speed = speed;
    clock_gettime(CLOCK_MONOTONIC, &r.batch_start);
    uint64_t used = (uint64_t) (vfs.f_blocks - vfs.f_bfree) * (vfs.f_frsize != 0 ? vfs.f_frsize : vfs.f_bsize) / r.cluster_size;
    data->step = 1;
    data->step_todo = used < INT32_MAX ? (int32_t) used : INT32_MAX;
    show_status(data);

    current = &r;
    result = nftw(path, visit, 32, FTW_PHYS | FTW_MOUNT);
    current = NULL;
    if (result == 0) {
        data->step_done = data->step_todo;
        show_status(data);
    }
    *running = 2;
    return result;
}
