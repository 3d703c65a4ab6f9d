/* Native half of the stand-in for DL850APIPublic, the recorder maker's access API for DL850 WDF
 * files (not to be had): stubs/WDFAccess/DL850APIPublic.vb declares these entry points, and Mono
 * loads this library as libWDFAccess.so. It answers from a made-up recording in the layout of
 * recording.c, which stands for one WDF file whose traces all have the same blocks.
 *
 * What the entry points read from the recording:
 * - traces: the C records in file order. name = trace name, type = data type (16 UINT16, 17 SINT16,
 *   20 LOGIC16), comment = the logic bit names, bit 0 first, separated by ',', unit = V unit,
 *   dec = decimal places (V resolution 10^-dec), min = V offset.
 * - blocks: the first block starts at sample row 0, each E record of kind "block" starts the next
 *   one at its sample row. A block's size is its number of rows, its date (YYYY/MM/DD) and time
 *   (hh:mm:ss) are those of its first row. H resolution = the step between the first two rows in s.
 * - header keys (default when missing): hunit (s), hoffset (0, s), illegal (0, the V value that
 *   marks illegal data).
 * Results are those of the WDF result codes (WDFResultKind): 0 OK, 1 invalid handle, 100 open
 * error, 300 trace, block or bit out of range. Text outputs are filled up with NULs behind the
 * text: names and units 17 bytes, date and time 33 (the NUL included). */
#include "recording.h"
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define WDF_OK 0
#define WDF_ERR_INVALID_HANDLE 1
#define WDF_ERR_OPEN 100
#define WDF_ERR_PARAM_BOUNDARY 300

static int block_count(const recording *r) {
    return 1 + rec_event_count(r, "block");
}

static int block_start(const recording *r, int block) {
    return block == 0 ? 0 : rec_event_nth(r, "block", block - 1)->sample;
}

/* The recording of handle when trace (and block, if >= 0) are in range; else NULL and *result set. */
static recording *get(intptr_t handle, int trace, int block, int *result) {
    recording *r = rec_get((int)handle);
    *result = !r ? WDF_ERR_INVALID_HANDLE
              : trace < 0 || trace >= r->nchannel || block >= block_count(r) ? WDF_ERR_PARAM_BOUNDARY : WDF_OK;
    return *result == WDF_OK ? r : NULL;
}

int WdfOpenFileEx(intptr_t *handle, const char *fileName, int mode) {
    *handle = rec_open(fileName);
    return *handle ? WDF_OK : WDF_ERR_OPEN;
}

int WdfCloseFile(intptr_t handle) {
    rec_close((int)handle);
    return WDF_OK;
}

int WdfGetTraceNumber(intptr_t handle, unsigned short *count) {
    recording *r = rec_get((int)handle);
    if (!r) return WDF_ERR_INVALID_HANDLE;
    *count = (unsigned short)r->nchannel;
    return WDF_OK;
}

int WdfGetTraceName(intptr_t handle, unsigned short trace, char *name) {
    int result;
    recording *r = get(handle, trace, -1, &result);
    if (r) rec_text(name, r->channel[trace].name, 17);
    return result;
}

int WdfGetTraceBlockNumber(intptr_t handle, unsigned short trace, unsigned short *count) {
    int result;
    recording *r = get(handle, trace, -1, &result);
    if (r) *count = (unsigned short)block_count(r);
    return result;
}

int WdfGetVDataType(intptr_t handle, unsigned short trace, unsigned short block, int *dataType) {
    int result;
    recording *r = get(handle, trace, block, &result);
    if (r) *dataType = r->channel[trace].type;
    return result;
}

int WdfGetLogicBitName(intptr_t handle, unsigned short trace, int bit, char *name) {
    int result, i;
    char names[REC_TEXT], *s = names, *end;
    recording *r = get(handle, trace, -1, &result);
    if (!r) return result;
    if (bit < 0 || bit > 15) return WDF_ERR_PARAM_BOUNDARY;
    rec_text(names, r->channel[trace].comment, REC_TEXT);
    for (i = 0; i < bit && s; i++) s = (end = strchr(s, ',')) ? end + 1 : NULL;
    if (s && (end = strchr(s, ','))) *end = 0;
    rec_text(name, s ? s : "", 17);
    return WDF_OK;
}

int WdfGetVUnit(intptr_t handle, unsigned short trace, unsigned short block, char *unit) {
    int result;
    recording *r = get(handle, trace, block, &result);
    if (r) rec_text(unit, r->channel[trace].unit, 17);
    return result;
}

int WdfGetHUnit(intptr_t handle, unsigned short trace, unsigned short block, char *unit) {
    int result;
    recording *r = get(handle, trace, block, &result);
    if (r) rec_text(unit, *rec_header(r, "hunit") ? rec_header(r, "hunit") : "s", 17);
    return result;
}

int WdfGetVOffset(intptr_t handle, unsigned short trace, unsigned short block, double *value) {
    int result;
    recording *r = get(handle, trace, block, &result);
    if (r) *value = r->channel[trace].min;
    return result;
}

int WdfGetVResolution(intptr_t handle, unsigned short trace, unsigned short block, double *value) {
    int result, i;
    double scale = 1;
    recording *r = get(handle, trace, block, &result);
    if (!r) return result;
    for (i = 0; i < r->channel[trace].dec; i++) scale *= 10;
    *value = 1 / scale;
    return result;
}

int WdfGetHResolution(intptr_t handle, unsigned short trace, unsigned short block, double *value) {
    int result;
    recording *r = get(handle, trace, block, &result);
    if (r) *value = rec_interval_ms(r) / 1000.0;
    return result;
}

int WdfGetVIllegalData(intptr_t handle, unsigned short trace, unsigned short block, double *value) {
    int result;
    recording *r = get(handle, trace, block, &result);
    if (r) *value = atof(rec_header(r, "illegal"));
    return result;
}

int WdfGetHOffset(intptr_t handle, unsigned short trace, unsigned short block, double *value) {
    int result;
    recording *r = get(handle, trace, block, &result);
    if (r) *value = atof(rec_header(r, "hoffset"));
    return result;
}

/* The date (time = 0) or time (time = 1) of the block's first row as text. */
static int block_time(intptr_t handle, unsigned short trace, unsigned short block, char *text, int time) {
    int result, year, month, day, hour, minute, second;
    char s[33];
    recording *r = get(handle, trace, block, &result);
    if (!r) return result;
    rec_calendar(rec_sample_time(r, block_start(r, block)).sec, &year, &month, &day, &hour, &minute, &second);
    if (time) snprintf(s, sizeof s, "%02d:%02d:%02d", hour, minute, second);
    else snprintf(s, sizeof s, "%04d/%02d/%02d", year, month, day);
    rec_text(text, s, 33);
    return WDF_OK;
}

int WdfGetDate(intptr_t handle, unsigned short trace, unsigned short block, char *date) {
    return block_time(handle, trace, block, date, 0);
}

int WdfGetTime(intptr_t handle, unsigned short trace, unsigned short block, char *time) {
    return block_time(handle, trace, block, time, 1);
}

int WdfGetBlockSize64(intptr_t handle, unsigned short trace, unsigned short block, int64_t *size) {
    int result;
    recording *r = get(handle, trace, block, &result);
    if (r) *size = (block + 1 < block_count(r) ? block_start(r, block + 1) : r->nsample) - block_start(r, block);
    return result;
}
