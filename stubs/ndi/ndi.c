/* Build: gcc -shared -fPIC -O2 -o stubs/ndi/libndi.so stubs/ndi/ndi.c -lpthread
 *
 * A stand-in for the NDI runtime (libndi.so), NOT the real thing: it sends nothing over the
 * network. It has only the entry points NDISendOSX calls, and shows each source as files:
 *   $NDI_STANDIN_DIR/<source name>/   (default /tmp/ndi; parents made as needed)
 *     sender.txt   the frame rate "N/D". send_create gets no frame rate, so it writes "0/0"
 *                  (not known yet); the first video frame (and any that changes the rate)
 *                  rewrites it with the frame's "<N>/<D>". An audio-only source keeps "0/0".
 *     receivers/   a receiver watches the source by putting any file here;
 *                  send_get_no_connections counts the entries (the timeout is not waited).
 *     video.raw    the last frame with data: yres rows of xres*4 bytes (BGRA), no padding.
 *     video.txt    "<xres> <yres> <fourcc> <N>/<D> frames=<count> timecode=<t>"
 *                  both replaced atomically (temp file, rename); a frame without data does
 *                  nothing (no files, no pacing).
 *     audio.raw    every audio frame appended as float32, planar as received
 *                  (no_channels blocks of no_samples floats).
 *     audio.txt    "<rate> <channels> samples=<total per channel so far> timecode=<t>", atomic.
 * send_create returns NULL when the folder can't be made. send_destroy removes sender.txt,
 * video.* and audio.* and leaves receivers/, so a receiver keeps watching across a restart.
 * With clock_video, send_video sleeps (monotonic clock) until the previous frame's time + D/N s
 * (no pacing when N <= 0). One mutex per sender: one video and one audio thread may send at once.
 */
#include <dirent.h>
#include <errno.h>
#include <pthread.h>
#include <stdbool.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <time.h>
#include <unistd.h>

typedef struct { const char *p_ndi_name; const char *p_groups; bool clock_video; bool clock_audio; } NDIlib_send_create_t;

typedef struct {
    int xres, yres, FourCC, frame_rate_N, frame_rate_D;
    float picture_aspect_ratio;
    int frame_format_type;
    int64_t timecode;
    uint8_t *p_data;
    int line_stride_in_bytes;
    const char *p_metadata;
    int64_t timestamp;
} NDIlib_video_frame_v2_t;

typedef struct {
    int sample_rate, no_channels, no_samples;
    int64_t timecode;
    float *p_data;
    int channel_stride_in_bytes;
    const char *p_metadata;
    int64_t timestamp;
} NDIlib_audio_frame_v2_t;

typedef struct {
    pthread_mutex_t lock;
    char *dir;                 /* the source's folder */
    bool clock_video;
    int rate_n, rate_d;        /* as last written to sender.txt */
    int64_t frames, samples;
    bool paced;                /* a previous frame time exists */
    struct timespec last;      /* when the previous frame was sent */
} sender_t;

static char *path_in(const sender_t *s, const char *file) {
    size_t n = strlen(s->dir) + strlen(file) + 2;
    char *p = malloc(n);
    snprintf(p, n, "%s/%s", s->dir, file);
    return p;
}

/* Writes the data to <file>.tmp, then renames it over <file>. */
static void write_atomic(const sender_t *s, const char *file, const void *data, size_t len) {
    char *dst = path_in(s, file);
    size_t n = strlen(dst) + 5;
    char *tmp = malloc(n);
    snprintf(tmp, n, "%s.tmp", dst);
    FILE *f = fopen(tmp, "wb");
    if (f) {
        bool ok = fwrite(data, 1, len, f) == len;
        if (fclose(f) == 0 && ok) rename(tmp, dst); else unlink(tmp);
    }
    free(tmp);
    free(dst);
}

static void write_text(const sender_t *s, const char *file, const char *text) {
    write_atomic(s, file, text, strlen(text));
}

/* mkdir -p */
static bool make_dirs(const char *path) {
    char *p = strdup(path);
    bool ok = true;
    for (char *c = p + 1; ok; c++) {
        if (*c == '/' || *c == '\0') {
            char end = *c;
            *c = '\0';
            struct stat st;
            if (mkdir(p, 0777) != 0 && !(errno == EEXIST && stat(p, &st) == 0 && S_ISDIR(st.st_mode))) ok = false;
            *c = end;
            if (end == '\0') break;
        }
    }
    free(p);
    return ok;
}

bool NDIlib_initialize(void) { return true; }

void *NDIlib_send_create(const NDIlib_send_create_t *settings) {
    if (!settings || !settings->p_ndi_name || !*settings->p_ndi_name) return NULL;
    const char *root = getenv("NDI_STANDIN_DIR");
    if (!root || !*root) root = "/tmp/ndi";
    sender_t *s = calloc(1, sizeof *s);
    size_t n = strlen(root) + strlen(settings->p_ndi_name) + 2;
    s->dir = malloc(n);
    snprintf(s->dir, n, "%s/%s", root, settings->p_ndi_name);
    char *recv = path_in(s, "receivers");
    bool ok = make_dirs(recv);
    free(recv);
    if (!ok) { free(s->dir); free(s); return NULL; }
    pthread_mutex_init(&s->lock, NULL);
    s->clock_video = settings->clock_video;
    write_text(s, "sender.txt", "0/0\n");
    return s;
}

void NDIlib_send_destroy(void *instance) {
    sender_t *s = instance;
    if (!s) return;
    static const char *files[] = { "sender.txt", "video.raw", "video.txt", "audio.raw", "audio.txt" };
    for (size_t i = 0; i < sizeof files / sizeof *files; i++) {
        char *p = path_in(s, files[i]);
        unlink(p);
        free(p);
    }
    pthread_mutex_destroy(&s->lock);
    free(s->dir);
    free(s);
}

int NDIlib_send_get_no_connections(void *instance, uint32_t timeout_in_ms) {
    (void)timeout_in_ms;
    sender_t *s = instance;
    if (!s) return 0;
    char *p = path_in(s, "receivers");
    DIR *d = opendir(p);
    free(p);
    int count = 0;
    if (!d) return 0;
    for (struct dirent *e; (e = readdir(d)) != NULL;)
        if (strcmp(e->d_name, ".") != 0 && strcmp(e->d_name, "..") != 0) count++;
    closedir(d);
    return count;
}

void NDIlib_send_send_video_v2(void *instance, const NDIlib_video_frame_v2_t *frame) {
    sender_t *s = instance;
    if (!s || !frame || !frame->p_data) return;
    int n = frame->frame_rate_N, d = frame->frame_rate_D;
    /* Pacing: only the video thread touches paced/last, so the sleep happens outside the lock. */
    if (s->clock_video && n > 0) {
        if (s->paced) {
            int64_t ns = s->last.tv_nsec + (int64_t)d * 1000000000 / n;
            struct timespec next = { s->last.tv_sec + ns / 1000000000, ns % 1000000000 };
            while (clock_nanosleep(CLOCK_MONOTONIC, TIMER_ABSTIME, &next, NULL) == EINTR) {}
        }
        clock_gettime(CLOCK_MONOTONIC, &s->last);
        s->paced = true;
    }
    pthread_mutex_lock(&s->lock);
    char line[160];
    if (n != s->rate_n || d != s->rate_d) {
        s->rate_n = n;
        s->rate_d = d;
        snprintf(line, sizeof line, "%d/%d\n", n, d);
        write_text(s, "sender.txt", line);
    }
    size_t row = (size_t)frame->xres * 4;
    uint8_t *buf = malloc(row * frame->yres);
    for (int y = 0; y < frame->yres; y++)
        memcpy(buf + row * y, frame->p_data + (size_t)frame->line_stride_in_bytes * y, row);
    write_atomic(s, "video.raw", buf, row * frame->yres);
    free(buf);
    s->frames++;
    char cc[5] = { frame->FourCC & 0xff, (frame->FourCC >> 8) & 0xff, (frame->FourCC >> 16) & 0xff, (frame->FourCC >> 24) & 0xff, 0 };
    snprintf(line, sizeof line, "%d %d %s %d/%d frames=%lld timecode=%lld\n", frame->xres, frame->yres, cc, n, d,
             (long long)s->frames, (long long)frame->timecode);
    write_text(s, "video.txt", line);
    pthread_mutex_unlock(&s->lock);
}

void NDIlib_send_send_audio_v2(void *instance, const NDIlib_audio_frame_v2_t *frame) {
    sender_t *s = instance;
    if (!s || !frame || !frame->p_data) return;
    pthread_mutex_lock(&s->lock);
    char *p = path_in(s, "audio.raw");
    FILE *f = fopen(p, "ab");
    free(p);
    if (f) {
        for (int c = 0; c < frame->no_channels; c++)
            fwrite((const uint8_t *)frame->p_data + (size_t)frame->channel_stride_in_bytes * c, sizeof(float), frame->no_samples, f);
        fclose(f);
    }
    s->samples += frame->no_samples;
    char line[160];
    snprintf(line, sizeof line, "%d %d samples=%lld timecode=%lld\n", frame->sample_rate, frame->no_channels,
             (long long)s->samples, (long long)frame->timecode);
    write_text(s, "audio.txt", line);
    pthread_mutex_unlock(&s->lock);
}
