/* Stand-in for DllDXADVFileAccess.dll, the file-access library of the DX Advanced recorders (DAE,
 * DAD, DSE, DSD files; not to be had), which Mono loads as libDllDXADVFileAccess.so for
 * `Lib "DllDXADVFileAccess"`. It answers from a made-up recording in the layout of recording.c.
 *
 * What the entry points read from the recording:
 * - header keys (default when missing): device (device type), serial, comment (file message),
 *   filetype (0x12: display data with min/max pairs; a last hex digit 1 is event data), fileno
 *   (1), timechange (0), startfactor (1), endfactor (1), crc (0), blocks (1), alarmlevels (4),
 *   trigger (the sample row of the trigger, -1: none), mathchannels and extchannels (0: the last
 *   channels of the file are the external ones, those before them the math channels; chType 0
 *   measurement, 1 math, 2 external); batch (0: no batch, else valid), batchname, lotno,
 *   lotdigits, startaction, stopaction (1 key, 2 remote, 3 communication, 4 event, 5 system),
 *   startuser, stopuser.
 * - channels: C type is the data type (0 short, else long), no the channel number (E records name
 *   channels by it), name/tag/unit, dec, min/max, color, yaxis, linscl, logmin/logmax.
 * - groups: G records; a group's channels are given as channel indexes in the file.
 * - data: S rows, min:max/status per channel; minMax 0 reads the min, 1 the max values.
 * - E records, by kind (fields: sample;channel;group;type;level;action;user;text):
 *   alarm        an alarm event at row sample of channel (number): type = alarm type, level =
 *                level bit (1, 2, 4, 8, 16), action = 1 on, 2 off, 3 acknowledged.
 *   message      a message marking row sample (message time), written at the time of row
 *                channel (act time): group = write group, type = message number from 0, action
 *                = how it was entered, user, text.
 *   comment      batch comments 0, 1, 2 in order: time of row sample, user, text.
 *   description  batch descriptions: user = title, text.
 *   sign         a signature at the time of row sample: type = status (-1 unsigned, 1 pass,
 *                2 fail), user, text = comment.
 *   log          an operation log record at the time of row sample: type = factor (as the
 *                batch actions), user, text = what was done.
 *   user         a login user: user = name, text = "ID password".
 *   calib        a calibration correction point of channel (number), in its order: type = mode,
 *                level = input, action = output (raw values).
 *   setting      a setting command: text.
 * Text outputs are char buffers (the Declares pass them ByVal) of the sizes of the module's
 * buffers, NUL included: serial and user names, IDs and passwords 20, comments, message, log and
 * description texts 50, batch name and description title 32, channel name 16, tag 32, unit 8,
 * device type and group name 20, setting command 128; filled up with NULs behind the text. */
#include "recording.h"
#include <stdint.h>
#include <string.h>

typedef struct { int low, high; } DXADVInt64;

#define DXADV_OK 0
#define DXADV_ERROR (-1)
#define DXADV_OPEN_ERROR 1

static void set64(DXADVInt64 *v, long long x) {
    v->low = (int)(x & 0xffffffffLL);
    v->high = (int)(x >> 32);
}

/* The time of sample row i as recorder seconds and milliseconds. */
static void row_time(const recording *r, int i, int *sec, int *msec) {
    rec_time t = rec_sample_time(r, i);
    *sec = (int)t.sec;
    *msec = t.msec;
}

/* The n-th event of kind in an open handle's recording, or NULL. */
static const rec_event *event(int handle, const char *kind, int n) {
    recording *r = rec_get(handle);
    return r ? rec_event_nth(r, kind, n) : NULL;
}

static int count(int handle, const char *kind, int *num) {
    recording *r = rec_get(handle);
    *num = r ? rec_event_count(r, kind) : 0;
    return r ? DXADV_OK : DXADV_ERROR;
}

int DllDXADVOpenReadFile(const char *fileName, int *handle) {
    *handle = rec_open(fileName);
    return *handle ? DXADV_OK : DXADV_OPEN_ERROR;
}

void DllDXADVCloseFile(int *handle) {
    rec_close(*handle);
    *handle = 0;
}

int DllDXADVGetCnctInfo(int handle, char *serialNo, DXADVInt64 *startDataNo, DXADVInt64 *endDataNo, int *startTime,
                        int *startmsec, int *endTime, int *endmsec, int *fileType, int *timeChangeCnt,
                        int *startFactor, int *endFactor, uint8_t *guid, int *fileNo) {
    recording *r = rec_get(handle);
    if (!r) return DXADV_ERROR;
    rec_text(serialNo, rec_header(r, "serial"), 20);
    set64(startDataNo, 0);
    set64(endDataNo, r->nsample - 1);
    row_time(r, 0, startTime, startmsec);
    row_time(r, r->nsample - 1, endTime, endmsec);
    *fileType = (int)rec_header_int(r, "filetype", 0x12);
    *timeChangeCnt = (int)rec_header_int(r, "timechange", 0);
    *startFactor = (int)rec_header_int(r, "startfactor", 1);
    *endFactor = (int)rec_header_int(r, "endfactor", 1);
    memset(guid, 0, 16);
    *fileNo = (int)rec_header_int(r, "fileno", 1);
    return DXADV_OK;
}

void DllDXADVtoDateTime(int time, int *year, int *month, int *day, int *hour, int *minute, int *second) {
    rec_calendar(time, year, month, day, hour, minute, second);
}

int DllDXADVGetFileInfo(int handle, char *deviceType, char *fileMessage, int *crcStatus, int *blockNum) {
    recording *r = rec_get(handle);
    if (!r) return DXADV_ERROR;
    rec_text(deviceType, rec_header(r, "device"), 20);
    rec_text(fileMessage, rec_header(r, "comment"), 50);
    *crcStatus = (int)rec_header_int(r, "crc", 0);
    *blockNum = (int)rec_header_int(r, "blocks", 1);
    return DXADV_OK;
}

int DllDXADVGetSampleDataInfo(int handle, int *trigIdx, int *trigTime, int *trigmsec, int *interval, int *dataNum,
                              int *channelNum, int *alarmEventNum, int *alarmLevelNum) {
    recording *r = rec_get(handle);
    if (!r) return DXADV_ERROR;
    *trigIdx = (int)rec_header_int(r, "trigger", -1);
    row_time(r, *trigIdx, trigTime, trigmsec);
    *interval = rec_interval_ms(r);
    *dataNum = r->nsample;
    *channelNum = r->nchannel;
    *alarmEventNum = rec_event_count(r, "alarm");
    *alarmLevelNum = (int)rec_header_int(r, "alarmlevels", 4);
    return DXADV_OK;
}

int DllDXADVGetChannelNumInfo(int handle, int *totalNum, int *measChNum, int *mathChNum, int *extChNum) {
    recording *r = rec_get(handle);
    if (!r) return DXADV_ERROR;
    *totalNum = r->nchannel;
    *extChNum = (int)rec_header_int(r, "extchannels", 0);
    *mathChNum = (int)rec_header_int(r, "mathchannels", 0);
    *measChNum = r->nchannel - *mathChNum - *extChNum;
    return DXADV_OK;
}

int DllDXADVGetChannelInfo(int handle, int chIndex, int *chType, int *dataType, char *chname, char *tag, char *unit,
                           int *decPnt, double *min, double *max, int *color, int *yAxis, int *linScl, int *logMin,
                           int *logMax) {
    recording *r = rec_get(handle);
    rec_channel *ch;
    int ext, math;
    if (!r || chIndex < 0 || chIndex >= r->nchannel) return DXADV_ERROR;
    ch = &r->channel[chIndex];
    ext = (int)rec_header_int(r, "extchannels", 0);
    math = (int)rec_header_int(r, "mathchannels", 0);
    *chType = chIndex >= r->nchannel - ext ? 2 : chIndex >= r->nchannel - ext - math ? 1 : 0;
    *dataType = ch->type;
    rec_text(chname, ch->name, 16);
    rec_text(tag, ch->tag, 32);
    rec_text(unit, ch->unit, 8);
    *decPnt = ch->dec;
    *min = ch->min;
    *max = ch->max;
    *color = ch->color;
    *yAxis = ch->yaxis;
    *linScl = ch->linscl;
    *logMin = ch->logmin;
    *logMax = ch->logmax;
    return DXADV_OK;
}

/* Writes num min (minMax 0) or max values of channel chIndex from row startIdx on, as short
 * (size 2) or long (size 4) values, and gives the time of row startIdx. */
static int data(int handle, int chIndex, int startIdx, int minMax, int num, void *values, int size, int *startTime,
                int *startmsec) {
    recording *r = rec_get(handle);
    int k;
    if (!r || chIndex < 0 || chIndex >= r->nchannel || startIdx < 0 || startIdx >= r->nsample) return DXADV_ERROR;
    for (k = 0; k < num && startIdx + k < r->nsample; k++) {
        rec_value v = rec_data(r, startIdx + k, chIndex);
        int value = minMax ? v.max : v.min;
        if (size == 2) ((short *)values)[k] = (short)value;
        else ((int *)values)[k] = value;
    }
    row_time(r, startIdx, startTime, startmsec);
    return DXADV_OK;
}

int DllDXADVGetShortData(int handle, int chIndex, int startIdx, int minMax, int num, short *values, int *startTime,
                         int *startmsec) {
    return data(handle, chIndex, startIdx, minMax, num, values, 2, startTime, startmsec);
}

int DllDXADVGetLongData(int handle, int chIndex, int startIdx, int minMax, int num, int *values, int *startTime,
                        int *startmsec) {
    return data(handle, chIndex, startIdx, minMax, num, values, 4, startTime, startmsec);
}

int DllDXADVGetAlarmData(int handle, int chIndex, int startIdx, int num, uint8_t *status) {
    recording *r = rec_get(handle);
    int k;
    if (!r || chIndex < 0 || chIndex >= r->nchannel || startIdx < 0) return DXADV_ERROR;
    for (k = 0; k < num && startIdx + k < r->nsample; k++)
        status[k] = (uint8_t)rec_data(r, startIdx + k, chIndex).status;
    return DXADV_OK;
}

int DllDXADVGetAlarmEventData(int handle, int index, int *chIndex, int *scanDataNo, int *alarmTime, int *alarmmsec,
                              int *level, int *alarmType, int *action) {
    const rec_event *e = event(handle, "alarm", index);
    if (!e) return DXADV_ERROR;
    *chIndex = rec_channel_index(rec_get(handle), e->channel);
    *scanDataNo = e->sample;
    row_time(rec_get(handle), e->sample, alarmTime, alarmmsec);
    *level = e->level;
    *alarmType = e->type;
    *action = e->action;
    return DXADV_OK;
}

int DllDXADVGetMessageNum(int handle, int *num) {
    return count(handle, "message", num);
}

int DllDXADVGetMessage(int handle, int index, int *dataIdx, char *userName, int *msgNo, char *msgStr, int *action,
                       DXADVInt64 *writeGroup, int *msgTime, int *msgmsec, int *actTime, int *actmsec) {
    const rec_event *e = event(handle, "message", index);
    if (!e) return DXADV_ERROR;
    *dataIdx = e->sample;
    rec_text(userName, e->user, 20);
    *msgNo = e->type;
    rec_text(msgStr, e->text, 50);
    *action = e->action;
    set64(writeGroup, e->group);
    row_time(rec_get(handle), e->sample, msgTime, msgmsec);
    row_time(rec_get(handle), e->channel, actTime, actmsec);
    return DXADV_OK;
}

int DllDXADVGetBatchInfo(int handle, int *startAction, int *stopAction, char *startUser, char *stopUser,
                         int *batchValidFlag) {
    recording *r = rec_get(handle);
    if (!r) return DXADV_ERROR;
    *startAction = (int)rec_header_int(r, "startaction", 0);
    *stopAction = (int)rec_header_int(r, "stopaction", 0);
    rec_text(startUser, rec_header(r, "startuser"), 20);
    rec_text(stopUser, rec_header(r, "stopuser"), 20);
    *batchValidFlag = (int)rec_header_int(r, "batch", 0);
    return DXADV_OK;
}

int DllDXADVGetBatchNames(int handle, char *batchName, int *lotNo, int *lotNoDigit) {
    recording *r = rec_get(handle);
    if (!r) return DXADV_ERROR;
    rec_text(batchName, rec_header(r, "batchname"), 32);
    *lotNo = (int)rec_header_int(r, "lotno", 0);
    *lotNoDigit = (int)rec_header_int(r, "lotdigits", 0);
    return DXADV_OK;
}

int DllDXADVGetBatchComment(int handle, int index, int *cmtTime, int *cmtmsec, char *userName, char *comment) {
    const rec_event *e = event(handle, "comment", index);
    if (!e) return DXADV_ERROR;
    row_time(rec_get(handle), e->sample, cmtTime, cmtmsec);
    rec_text(userName, e->user, 20);
    rec_text(comment, e->text, 50);
    return DXADV_OK;
}

int DllDXADVGetBatchDescriptionNum(int handle) {
    int num;
    count(handle, "description", &num);
    return num;
}

int DllDXADVGetBatchDescription(int handle, int index, char *title, char *text) {
    const rec_event *e = event(handle, "description", index);
    if (!e) return DXADV_ERROR;
    rec_text(title, e->user, 32);
    rec_text(text, e->text, 50);
    return DXADV_OK;
}

int DllDXADVGetGroupNum(int handle, int *num) {
    recording *r = rec_get(handle);
    *num = r ? r->ngroup : 0;
    return r ? DXADV_OK : DXADV_ERROR;
}

int DllDXADVGetGroupInfo(int handle, int index, char *groupName, int *chNum) {
    recording *r = rec_get(handle);
    if (!r || index < 0 || index >= r->ngroup) return DXADV_ERROR;
    rec_text(groupName, r->group[index].name, 20);
    *chNum = r->group[index].count;
    return DXADV_OK;
}

int DllDXADVGetGroupChannel(int handle, int groupIndex, int chIdxInGrp, int *chIndex) {
    recording *r = rec_get(handle);
    if (!r || groupIndex < 0 || groupIndex >= r->ngroup || chIdxInGrp < 0 || chIdxInGrp >= r->group[groupIndex].count)
        return DXADV_ERROR;
    *chIndex = rec_channel_index(r, r->group[groupIndex].channel[chIdxInGrp]);
    return DXADV_OK;
}

int DllDXADVGetSignatureNum(int handle, int *num) {
    return count(handle, "sign", num);
}

int DllDXADVGetSignatureInfo(int handle, int index, int *status, char *userName, char *comment, int *signTime,
                             int *signmsec) {
    const rec_event *e = event(handle, "sign", index);
    if (!e) return DXADV_ERROR;
    *status = e->type;
    rec_text(userName, e->user, 20);
    rec_text(comment, e->text, 50);
    row_time(rec_get(handle), e->sample, signTime, signmsec);
    return DXADV_OK;
}

int DllDXADVGetLogNum(int handle, int *num) {
    return count(handle, "log", num);
}

int DllDXADVGetLogInfo(int handle, int index, int *factor, char *userName, char *detail, int *logTime, int *logmsec) {
    const rec_event *e = event(handle, "log", index);
    if (!e) return DXADV_ERROR;
    *factor = e->type;
    rec_text(userName, e->user, 20);
    rec_text(detail, e->text, 50);
    row_time(rec_get(handle), e->sample, logTime, logmsec);
    return DXADV_OK;
}

int DllDXADVGetUserNum(int handle, int *num) {
    return count(handle, "user", num);
}

int DllDXADVGetUserInfo(int handle, int index, char *userName, char *userID, char *userPW) {
    const rec_event *e = event(handle, "user", index);
    const char *blank;
    char id[20] = {0};
    if (!e) return DXADV_ERROR;
    blank = strchr(e->text, ' ');
    memcpy(id, e->text, blank && blank - e->text < 19 ? (size_t)(blank - e->text) : strnlen(e->text, 19));
    rec_text(userName, e->user, 20);
    rec_text(userID, id, 20);
    rec_text(userPW, blank ? blank + 1 : "", 20);
    return DXADV_OK;
}

/* The n-th calibration point of the channel at chIndex, or NULL; *points gets their number. */
static const rec_event *calib_point(int handle, int chIndex, int n, int *points) {
    recording *r = rec_get(handle);
    const rec_event *e, *found = NULL;
    int i;
    *points = 0;
    if (!r || chIndex < 0 || chIndex >= r->nchannel) return NULL;
    for (i = 0; (e = rec_event_nth(r, "calib", i)); i++)
        if (e->channel == r->channel[chIndex].no && (*points)++ == n) found = e;
    return found;
}

int DllDXADVGetChannelCalibInfo(int handle, int chIndex, int *calibMode, int *calibPointNum) {
    const rec_event *e = calib_point(handle, chIndex, 0, calibPointNum);
    *calibMode = e ? e->type : 0;
    return rec_get(handle) ? DXADV_OK : DXADV_ERROR;
}

int DllDXADVGetChannelCalibValue(int handle, int chIndex, int calibPtIdx, int *inputCalibValue,
                                 int *outputCalibValue) {
    int points;
    const rec_event *e = calib_point(handle, chIndex, calibPtIdx, &points);
    if (!e) return DXADV_ERROR;
    *inputCalibValue = e->level;
    *outputCalibValue = e->action;
    return DXADV_OK;
}

int DllDXADVGetSettingNum(int handle, int *num) {
    return count(handle, "setting", num);
}

int DllDXADVGetSetting(int handle, int index, char *command) {
    const rec_event *e = event(handle, "setting", index);
    if (!e) return DXADV_ERROR;
    rec_text(command, e->text, 128);
    return DXADV_OK;
}
