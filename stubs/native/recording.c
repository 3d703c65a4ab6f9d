/* Reader of the made-up recordings that every recorder stand-in of this folder answers from, in
 * place of the recorders' binary files, which are not rebuilt.
 *
 * Layout of a made-up recording: plain text, one record per line, fields separated by ';' and
 * trimmed of blanks; empty lines and lines starting with '#' are skipped. The first field names the
 * record; fields left out at the end count as 0 or empty.
 *
 *   H;key;value        a header value. Each recorder stand-in names the keys it reads (device,
 *                      serial, comment, creator, ...) and what it answers when one is missing.
 *   C;no;name;tag;comment;unit;type;dec;min;max;color;yaxis;linscl;logmin;logmax
 *                      a channel. Channels are indexed 0, 1, ... in the order of their lines. no is
 *                      the channel number, type the data-type code of the recorder the file
 *                      stands for, dec the decimal places of its raw values, min/max the scale,
 *                      linscl the scaling kind and logmin/logmax the decades of a log scale.
 *   G;no;name;channels a display group: its number, name and channel numbers, e.g. "1,2,5".
 *   L;channel;type;on;off
 *                      an alarm setting of the channel with that number: alarm type, on and off
 *                      values. A channel's settings are numbered 0, 1, ... in their order.
 *   E;kind;sample;channel;group;type;level;action;user;text
 *                      an event (alarm, message, mark, ...: kind is a word that each stand-in
 *                      reads) at sample row `sample`, whose time it takes; the other fields are
 *                      numbers and texts whose meaning the stand-in of each recorder gives.
 *   S;YYYY-MM-DD hh:mm:ss.mmm;v1;v2;...
 *                      a sample row: its time, then one raw value per channel in channel order.
 *                      A value is "raw", "raw/status" or "min:max/status" (integers; max is min
 *                      and status 0 when left out). Channel lines come before sample rows.
 *
 * Times are recorder time: the calendar values as written, counted in seconds since 1970-01-01
 * 00:00:00 with no time zone. The start is the first sample row, the end the last, the interval
 * the step between the first two rows, the data count the number of rows. */
#define _GNU_SOURCE
#include "recording.h"
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <time.h>

#define REC_HANDLES 64
static recording *open_recordings[REC_HANDLES];

static char *trim(char *s) {
    char *end = s + strlen(s);
    while (isspace((unsigned char)*s)) s++;
    while (end > s && isspace((unsigned char)end[-1])) *--end = 0;
    return s;
}

void rec_text(char *dst, const char *src, int size) {
    if (size <= 0) return;
    memset(dst, 0, size);
    strncpy(dst, src, size - 1);
}

/* Splits line at ';' into at most max trimmed fields; returns their number. */
static int split(char *line, char **field, int max) {
    int n = 0;
    char *s = line, *semi;
    while (n < max) {
        semi = strchr(s, ';');
        if (semi) *semi = 0;
        field[n++] = trim(s);
        if (!semi) break;
        s = semi + 1;
    }
    return n;
}

#define FIELD(i) ((i) < n ? field[i] : "")

/* array with room for one more zeroed element behind its count elements of size bytes. */
static void *grow(void *array, int count, size_t size) {
    array = realloc(array, size * (count + 1));
    memset((char *)array + size * count, 0, size);
    return array;
}
#define GROW(array, count) (array = grow(array, count, sizeof *array))

static rec_value parse_value(const char *text) {
    rec_value v = {0, 0, 0};
    const char *slash = strchr(text, '/'), *colon = strchr(text, ':');
    v.min = v.max = atoi(text);
    if (colon && (!slash || colon < slash)) v.max = atoi(colon + 1);
    if (slash) v.status = atoi(slash + 1);
    return v;
}

static rec_time parse_time(const char *text) {
    struct tm tm = {0};
    rec_time t = {0, 0};
    double sec = 0;
    sscanf(text, "%d-%d-%d %d:%d:%lf", &tm.tm_year, &tm.tm_mon, &tm.tm_mday, &tm.tm_hour, &tm.tm_min, &sec);
    tm.tm_year -= 1900;
    tm.tm_mon -= 1;
    tm.tm_sec = (int)sec;
    t.sec = (long long)timegm(&tm);
    t.msec = (int)((sec - (int)sec) * 1000 + 0.5);
    return t;
}

static void free_recording(recording *r) {
    free(r->key); free(r->value); free(r->channel); free(r->group);
    free(r->limit); free(r->event); free(r->time); free(r->data);
    free(r);
}

static recording *read_recording(const char *path) {
    char *name = strdup(path), *c, line[8192], *field[300];
    FILE *f;
    recording *r;
    int n, i;
    for (c = name; *c; c++)
        if (*c == '\\') *c = '/';
    f = fopen(name, "r");
    free(name);
    if (!f) return NULL;
    r = calloc(1, sizeof *r);
    while (fgets(line, sizeof line, f)) {
        n = split(line, field, 300);
        if (field[0][0] == 'H' && n >= 2) {
            GROW(r->key, r->nheader);
            GROW(r->value, r->nheader);
            rec_text(r->key[r->nheader], FIELD(1), REC_TEXT);
            rec_text(r->value[r->nheader++], FIELD(2), REC_TEXT);
        } else if (field[0][0] == 'C') {
            rec_channel *ch = &GROW(r->channel, r->nchannel)[r->nchannel];
            r->nchannel++;
            ch->no = atoi(FIELD(1));
            rec_text(ch->name, FIELD(2), REC_TEXT); rec_text(ch->tag, FIELD(3), REC_TEXT);
            rec_text(ch->comment, FIELD(4), REC_TEXT); rec_text(ch->unit, FIELD(5), REC_TEXT);
            ch->type = atoi(FIELD(6)); ch->dec = atoi(FIELD(7));
            ch->min = atof(FIELD(8)); ch->max = atof(FIELD(9));
            ch->color = atoi(FIELD(10)); ch->yaxis = atoi(FIELD(11)); ch->linscl = atoi(FIELD(12));
            ch->logmin = atoi(FIELD(13)); ch->logmax = atoi(FIELD(14));
        } else if (field[0][0] == 'G') {
            rec_group *g = &GROW(r->group, r->ngroup)[r->ngroup];
            r->ngroup++;
            char *list = (char *)FIELD(3), *tok;
            g->no = atoi(FIELD(1));
            rec_text(g->name, FIELD(2), REC_TEXT);
            for (tok = strtok(list, ","); tok && g->count < 64; tok = strtok(NULL, ","))
                g->channel[g->count++] = atoi(tok);
        } else if (field[0][0] == 'L') {
            rec_limit *l = &GROW(r->limit, r->nlimit)[r->nlimit];
            r->nlimit++;
            l->channel = atoi(FIELD(1)); l->type = atoi(FIELD(2));
            l->on = atof(FIELD(3)); l->off = atof(FIELD(4));
        } else if (field[0][0] == 'E') {
            rec_event *e = &GROW(r->event, r->nevent)[r->nevent];
            r->nevent++;
            rec_text(e->kind, FIELD(1), sizeof e->kind);
            e->sample = atoi(FIELD(2)); e->channel = atoi(FIELD(3)); e->group = atoi(FIELD(4));
            e->type = atoi(FIELD(5)); e->level = atoi(FIELD(6)); e->action = atoi(FIELD(7));
            rec_text(e->user, FIELD(8), REC_TEXT); rec_text(e->text, FIELD(9), REC_TEXT);
        } else if (field[0][0] == 'S') {
            GROW(r->time, r->nsample)[r->nsample] = parse_time(FIELD(1));
            r->data = realloc(r->data, sizeof *r->data * (r->nsample + 1) * (r->nchannel + 1));
            for (i = 0; i < r->nchannel; i++)
                r->data[r->nsample * r->nchannel + i] = parse_value(FIELD(i + 2));
            r->nsample++;
        }
    }
    fclose(f);
    return r;
}

int rec_open(const char *path) {
    int h;
    recording *r;
    for (h = 1; h < REC_HANDLES && open_recordings[h]; h++) {}
    if (h == REC_HANDLES || !path || !(r = read_recording(path))) return 0;
    open_recordings[h] = r;
    return h;
}

recording *rec_get(int handle) {
    return handle > 0 && handle < REC_HANDLES ? open_recordings[handle] : NULL;
}

void rec_close(int handle) {
    recording *r = rec_get(handle);
    if (!r) return;
    free_recording(r);
    open_recordings[handle] = NULL;
}

const char *rec_header(const recording *r, const char *key) {
    int i;
    for (i = 0; i < r->nheader; i++)
        if (strcasecmp(r->key[i], key) == 0) return r->value[i];
    return "";
}

long long rec_header_int(const recording *r, const char *key, long long def) {
    const char *value = rec_header(r, key);
    return *value ? strtoll(value, NULL, 0) : def;
}

int rec_channel_index(const recording *r, int no) {
    int i;
    for (i = 0; i < r->nchannel; i++)
        if (r->channel[i].no == no) return i;
    return -1;
}

rec_value rec_data(const recording *r, int i, int ch) {
    rec_value none = {0, 0, 0};
    if (i < 0 || i >= r->nsample || ch < 0 || ch >= r->nchannel) return none;
    return r->data[i * r->nchannel + ch];
}

rec_time rec_sample_time(const recording *r, int i) {
    rec_time none = {0, 0};
    return i >= 0 && i < r->nsample ? r->time[i] : none;
}

int rec_interval_ms(const recording *r) {
    if (r->nsample < 2) return 0;
    return (int)((r->time[1].sec - r->time[0].sec) * 1000 + r->time[1].msec - r->time[0].msec);
}

int rec_event_count(const recording *r, const char *kind) {
    int i, n = 0;
    for (i = 0; i < r->nevent; i++)
        if (strcasecmp(r->event[i].kind, kind) == 0) n++;
    return n;
}

const rec_event *rec_event_nth(const recording *r, const char *kind, int n) {
    int i;
    for (i = 0; i < r->nevent; i++)
        if (strcasecmp(r->event[i].kind, kind) == 0 && n-- == 0) return &r->event[i];
    return NULL;
}

int rec_limit_count(const recording *r, int no) {
    int i, n = 0;
    for (i = 0; i < r->nlimit; i++)
        if (r->limit[i].channel == no) n++;
    return n;
}

const rec_limit *rec_limit_nth(const recording *r, int no, int n) {
    int i;
    for (i = 0; i < r->nlimit; i++)
        if (r->limit[i].channel == no && n-- == 0) return &r->limit[i];
    return NULL;
}

void rec_calendar(long long sec, int *year, int *month, int *day, int *hour, int *minute, int *second) {
    time_t t = (time_t)sec;
    struct tm tm;
    gmtime_r(&t, &tm);
    *year = tm.tm_year + 1900; *month = tm.tm_mon + 1; *day = tm.tm_mday;
    *hour = tm.tm_hour; *minute = tm.tm_min; *second = tm.tm_sec;
}
