/* Stand-in for DllMXFileAccess.dll, the MX recorders' file-access library (not to be had), which
 * Mono loads as libDllMXFileAccess.so for `Lib "DllMXFileAccess"`. It answers from a made-up
 * recording in the layout of recording.c, which stands for one MX100 unit whose one FIFO holds
 * every channel (unit 0, FIFO 0, channel index in the FIFO = channel index in the file).
 *
 * What the entry points read from the recording:
 * - header keys (default when missing): filetype (1 = data), status (0), post (0), creator (1 =
 *   MX100), startreason (1), stopreason (1), dst (0), timezone (seconds, 0), timechange (0),
 *   unittype (0x10000 = MX100), comment, serial (up to 8 characters: the unit's serial number,
 *   packed into the 64-bit serial value that DllMXSerialToString unpacks).
 * - channels: C type is the MX channel type (2 short, 4 long, 260 float), no the 1-based channel
 *   number (channelNo = no - 1), tag/comment/unit the tag number, tag comment and unit, min/max
 *   the span (also given as origin and range), dec the decimal point.
 * - groups: G records; a group slot past the group's channels names channel -1.
 * - alarm settings: L records (type, on and off value); alarmPerCh is the most of any channel.
 * - marks: E records of kind "mark": type = mark type, group = group, level = colour, text =
 *   label, time = the sample row's.
 * - data: S rows; status = the value's status. interval = the step between the first two rows
 *   in ms, recordStep 1.
 * Text outputs are char buffers (the Declares pass them ByVal) of the MX library's sizes (tag 16,
 * tag comment 32, unit 8, group name 32, mark 16, serial 10, comment 256, all with the NUL), filled
 * up with NULs behind the text. */
#include "recording.h"
#include <stdint.h>
#include <string.h>

typedef struct { int low, high; } MXInt64;

#define MX_NO_ERROR 0
#define MX_INVALID_ARG (-1)
#define MX_OPEN_ERROR 1

static void set64(MXInt64 *v, long long x) {
    v->low = (int)(x & 0xffffffffLL);
    v->high = (int)(x >> 32);
}

int DllMXOpenReadFile(const char *fileName, int *handle) {
    *handle = rec_open(fileName);
    return *handle ? MX_NO_ERROR : MX_OPEN_ERROR;
}

void DllMXCloseReadFile(int *handle) {
    rec_close(*handle);
    *handle = 0;
}

int DllMXGetFileHeader(int handle, short *fileType, short *fileStatus, int *dst, int *timezonesec, int *post,
                       int *creator, uint8_t *guid, MXInt64 *fileNo, int *startReason, int *stopReason,
                       MXInt64 *startPCTime, MXInt64 *endPCTime, int *startTime, int *startmsec, int *endTime,
                       int *endmsec, int *timeChg, int *commentSize, int *channelNum, int *alarmPerCh,
                       int *groupNum, int *dispChPerGroup, int *markNum, uint8_t *refGUID, int *refFileNum,
                       int *unitNum) {
    recording *r = rec_get(handle);
    rec_time start, end;
    int i;
    if (!r) return MX_INVALID_ARG;
    start = rec_sample_time(r, 0);
    end = rec_sample_time(r, r->nsample - 1);
    *fileType = (short)rec_header_int(r, "filetype", 1);
    *fileStatus = (short)rec_header_int(r, "status", 0);
    *dst = (int)rec_header_int(r, "dst", 0);
    *timezonesec = (int)rec_header_int(r, "timezone", 0);
    *post = (int)rec_header_int(r, "post", 0);
    *creator = (int)rec_header_int(r, "creator", 1);
    memset(guid, 0, 16);
    memset(refGUID, 0, 16);
    set64(fileNo, 0);
    *startReason = (int)rec_header_int(r, "startreason", 1);
    *stopReason = (int)rec_header_int(r, "stopreason", 1);
    set64(startPCTime, start.sec);
    set64(endPCTime, end.sec);
    *startTime = (int)start.sec;
    *startmsec = start.msec;
    *endTime = (int)end.sec;
    *endmsec = end.msec;
    *timeChg = (int)rec_header_int(r, "timechange", 0);
    *commentSize = 256; /* the comment area of an MX file */
    *channelNum = r->nchannel;
    *alarmPerCh = 0;
    for (i = 0; i < r->nchannel; i++)
        if (rec_limit_count(r, r->channel[i].no) > *alarmPerCh) *alarmPerCh = rec_limit_count(r, r->channel[i].no);
    *groupNum = r->ngroup;
    *dispChPerGroup = 0;
    for (i = 0; i < r->ngroup; i++)
        if (r->group[i].count > *dispChPerGroup) *dispChPerGroup = r->group[i].count;
    *markNum = rec_event_count(r, "mark");
    *refFileNum = 0;
    *unitNum = 1;
    return MX_NO_ERROR;
}

int DllMXGetFileComment(int handle, int size, char *comment) {
    recording *r = rec_get(handle);
    if (!r) return MX_INVALID_ARG;
    rec_text(comment, rec_header(r, "comment"), size < 256 ? size : 256);
    return MX_NO_ERROR;
}

int DllMXGetFileGroupName(int handle, int index, char *groupName) {
    recording *r = rec_get(handle);
    if (!r) return MX_INVALID_ARG;
    rec_text(groupName, index >= 0 && index < r->ngroup ? r->group[index].name : "", 32);
    return index >= 0 && index < r->ngroup ? MX_NO_ERROR : MX_INVALID_ARG;
}

int DllMXGetFileGroupChInfo(int handle, int groupIndex, int channelIndex, int *show, int *channelNo, int *yaxisShow,
                            int *yaxisType, int *dispFormat, int *meterType, double *min, double *max, int *minPos,
                            int *maxPos, int *tripAShow, int *tripBShow, double *tripA, double *tripB, int *color) {
    recording *r = rec_get(handle);
    rec_group *g;
    int ch;
    if (!r || groupIndex < 0 || groupIndex >= r->ngroup) return MX_INVALID_ARG;
    g = &r->group[groupIndex];
    ch = channelIndex >= 0 && channelIndex < g->count ? rec_channel_index(r, g->channel[channelIndex]) : -1;
    *channelNo = ch;
    *show = ch >= 0;
    *yaxisShow = *show;
    *yaxisType = *dispFormat = *meterType = *minPos = *maxPos = *tripAShow = *tripBShow = 0;
    *min = ch >= 0 ? r->channel[ch].min : 0;
    *max = ch >= 0 ? r->channel[ch].max : 0;
    *tripA = *tripB = 0;
    *color = ch >= 0 ? r->channel[ch].color : 0;
    return MX_NO_ERROR;
}

int DllMXGetFileMarkData(int handle, int index, short *markType, short *group, int *color, MXInt64 *pctime,
                         char *label) {
    recording *r = rec_get(handle);
    const rec_event *mark = r ? rec_event_nth(r, "mark", index) : NULL;
    if (!mark) return MX_INVALID_ARG;
    *markType = (short)mark->type;
    *group = (short)mark->group;
    *color = mark->level;
    set64(pctime, rec_sample_time(r, mark->sample).sec);
    rec_text(label, mark->text, 16);
    return MX_NO_ERROR;
}

int DllMXGetFileRefFileNo(int handle, int index, MXInt64 *fileNo) {
    (void)handle; (void)index;
    set64(fileNo, 0);
    return MX_INVALID_ARG; /* the made-up recordings refer to no other file */
}

int DllMXGetFileChannelInfo(int handle, int chIndex, int *chType, int *channelNo, char *tagNo, char *tagComment,
                            char *unit, int *unitNo, int *fifoNo, int *fifoChNo, int *decimalPoint, double *originMin,
                            double *originMax, double *min, double *max, double *rangeMin, double *rangeMax) {
    recording *r = rec_get(handle);
    rec_channel *ch;
    if (!r || chIndex < 0 || chIndex >= r->nchannel) return MX_INVALID_ARG;
    ch = &r->channel[chIndex];
    *chType = ch->type;
    *channelNo = ch->no - 1;
    rec_text(tagNo, ch->tag, 16);
    rec_text(tagComment, ch->comment, 32);
    rec_text(unit, ch->unit, 8);
    *unitNo = 0;
    *fifoNo = 0;
    *fifoChNo = chIndex;
    *decimalPoint = ch->dec;
    *originMin = *min = *rangeMin = ch->min;
    *originMax = *max = *rangeMax = ch->max;
    return MX_NO_ERROR;
}

int DllMXGetFileAlarmInfo(int handle, int chIndex, int alarmIndex, int *alarmType, double *onValue, double *offValue) {
    recording *r = rec_get(handle);
    const rec_limit *limit = r && chIndex >= 0 && chIndex < r->nchannel
                                 ? rec_limit_nth(r, r->channel[chIndex].no, alarmIndex) : NULL;
    *alarmType = limit ? limit->type : 0;
    *onValue = limit ? limit->on : 0;
    *offValue = limit ? limit->off : 0;
    return limit ? MX_NO_ERROR : MX_INVALID_ARG;
}

int DllMXGetFileUnitHeader(int handle, int unitIndex, int *unitType, MXInt64 *serialNo, int *sessionNo, int *fifoNum) {
    recording *r = rec_get(handle);
    const char *serial;
    long long packed = 0;
    int i;
    if (!r || unitIndex != 0) return MX_INVALID_ARG;
    serial = rec_header(r, "serial");
    for (i = 0; i < 8 && serial[i]; i++)
        packed |= (long long)(unsigned char)serial[i] << (8 * i);
    *unitType = (int)rec_header_int(r, "unittype", 0x10000);
    set64(serialNo, packed);
    *sessionNo = 0;
    *fifoNum = 1;
    return MX_NO_ERROR;
}

void DllMXSerialToString(const MXInt64 *serialNo, char *strSerial) {
    unsigned long long packed = (unsigned int)serialNo->low | (unsigned long long)(unsigned int)serialNo->high << 32;
    int i;
    char serial[9] = {0};
    for (i = 0; i < 8; i++)
        serial[i] = (char)((packed >> (8 * i)) & 0xff);
    rec_text(strSerial, serial, 10);
}

int DllMXGetFileFifoHeader(int handle, int unitIndex, int fifoIndex, int *fifoType, int *status, int *interval,
                           int *recordStep, int *dataNum, int *startTime, int *startmsec, int *endTime, int *endmsec,
                           int *channelNum) {
    recording *r = rec_get(handle);
    rec_time start, end;
    if (!r || unitIndex != 0 || fifoIndex != 0) return MX_INVALID_ARG;
    start = rec_sample_time(r, 0);
    end = rec_sample_time(r, r->nsample - 1);
    *fifoType = 1; /* scan data */
    *status = 1;   /* complete */
    *interval = rec_interval_ms(r);
    *recordStep = 1;
    *dataNum = r->nsample;
    *startTime = (int)start.sec;
    *startmsec = start.msec;
    *endTime = (int)end.sec;
    *endmsec = end.msec;
    *channelNum = r->nchannel;
    return MX_NO_ERROR;
}

/* Fills dataNum records from dataIndex on of channel chIndexInFifo; kind 0 short, 1 long, 2 float. */
static int fifo_data(int handle, int unitIndex, int fifoIndex, int ch, int dataNum, int dataIndex, MXInt64 *pctime,
                     int *mxtime, int *mxmsec, short *status, void *value, int kind) {
    recording *r = rec_get(handle);
    int k;
    if (!r || unitIndex != 0 || fifoIndex != 0 || ch < 0 || ch >= r->nchannel || dataIndex < 0) return MX_INVALID_ARG;
    for (k = 0; k < dataNum && dataIndex + k < r->nsample; k++) {
        rec_time t = rec_sample_time(r, dataIndex + k);
        rec_value v = rec_data(r, dataIndex + k, ch);
        set64(&pctime[k], t.sec);
        mxtime[k] = (int)t.sec;
        mxmsec[k] = t.msec;
        status[k] = (short)v.status;
        if (kind == 0) ((short *)value)[k] = (short)v.min;
        else if (kind == 1) ((int *)value)[k] = v.min;
        else ((float *)value)[k] = (float)v.min;
    }
    return MX_NO_ERROR;
}

int DllMXGetFileFifoShortData(int handle, int unitIndex, int fifoIndex, int chIndexInFifo, int dataNum, int dataIndex,
                              MXInt64 *pctime, int *mxtime, int *mxmsec, short *status, short *value) {
    return fifo_data(handle, unitIndex, fifoIndex, chIndexInFifo, dataNum, dataIndex, pctime, mxtime, mxmsec, status, value, 0);
}

int DllMXGetFileFifoLongData(int handle, int unitIndex, int fifoIndex, int chIndexInFifo, int dataNum, int dataIndex,
                             MXInt64 *pctime, int *mxtime, int *mxmsec, short *status, int *value) {
    return fifo_data(handle, unitIndex, fifoIndex, chIndexInFifo, dataNum, dataIndex, pctime, mxtime, mxmsec, status, value, 1);
}

int DllMXGetFileFifoFloatData(int handle, int unitIndex, int fifoIndex, int chIndexInFifo, int dataNum, int dataIndex,
                              MXInt64 *pctime, int *mxtime, int *mxmsec, short *status, float *value) {
    return fifo_data(handle, unitIndex, fifoIndex, chIndexInFifo, dataNum, dataIndex, pctime, mxtime, mxmsec, status, value, 2);
}

void DllMXtoDateTime(int time, int *year, int *month, int *day, int *hour, int *minute, int *second) {
    rec_calendar(time, year, month, day, hour, minute, second);
}
