/* The shared reader of the made-up recordings that every recorder stand-in of this folder answers
 * from (the layout is described at the top of recording.c). A recorder stand-in (one .c per
 * vendor DLL) includes this header; NativeStubs.vbproj links recording.c into each library. Its
 * functions stay hidden inside each library, so every library keeps its own handles. */
#ifndef RECORDING_H
#define RECORDING_H

#define REC_TEXT 128
#define REC_API __attribute__((visibility("hidden")))

typedef struct { int min, max, status; } rec_value;
typedef struct { long long sec; int msec; } rec_time;

typedef struct {
    int no, type, dec, color, yaxis, linscl, logmin, logmax;
    double min, max;
    char name[REC_TEXT], tag[REC_TEXT], comment[REC_TEXT], unit[REC_TEXT];
} rec_channel;

typedef struct {
    int no, count, channel[64]; /* channel numbers */
    char name[REC_TEXT];
} rec_group;

typedef struct { int channel, type; double on, off; } rec_limit;

typedef struct {
    int sample, channel, group, type, level, action;
    char kind[32], user[REC_TEXT], text[REC_TEXT];
} rec_event;

typedef struct {
    int nheader, nchannel, ngroup, nlimit, nevent, nsample;
    char (*key)[REC_TEXT], (*value)[REC_TEXT];
    rec_channel *channel;
    rec_group *group;
    rec_limit *limit;
    rec_event *event;
    rec_time *time;   /* nsample times */
    rec_value *data;  /* nsample rows of nchannel values */
} recording;

/* Reads the recording at path (backslashes count as slashes): a handle > 0, or 0 if the file
 * cannot be read. rec_get gives the recording of an open handle (NULL for any other number). */
REC_API int rec_open(const char *path);
REC_API recording *rec_get(int handle);
REC_API void rec_close(int handle);

/* The value of header key ("" if absent), or as a number (def if absent). */
REC_API const char *rec_header(const recording *r, const char *key);
REC_API long long rec_header_int(const recording *r, const char *key, long long def);

/* The index of the channel numbered no, or -1. */
REC_API int rec_channel_index(const recording *r, int no);
/* The value of channel index ch in sample row i (zeros outside the recording). */
REC_API rec_value rec_data(const recording *r, int i, int ch);
/* Time of sample row i; rec_interval_ms is the step between the first two rows (0 for one). */
REC_API rec_time rec_sample_time(const recording *r, int i);
REC_API int rec_interval_ms(const recording *r);

/* How many events of kind there are, and the n-th of them (NULL if none). */
REC_API int rec_event_count(const recording *r, const char *kind);
REC_API const rec_event *rec_event_nth(const recording *r, const char *kind, int n);
/* How many alarm settings channel number no has, and its n-th (NULL if none). */
REC_API int rec_limit_count(const recording *r, int no);
REC_API const rec_limit *rec_limit_nth(const recording *r, int no, int n);

/* Splits recorder seconds into calendar parts (no time zone). */
REC_API void rec_calendar(long long sec, int *year, int *month, int *day, int *hour, int *minute, int *second);
/* Copies src into the text buffer dst of size bytes, cut to fit and filled up with NULs (a caller
 * that hands a space-padded buffer gets no padding back behind the text). */
REC_API void rec_text(char *dst, const char *src, int size);

#endif
