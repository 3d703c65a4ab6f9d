/* Stand-in for DllGXFileAccess.dll, the file-access library of the GX/GP recorders (GEV, GDS, GSE,
 * GSD files; not to be had), which Mono loads as libDllGXFileAccess.so for `Lib "DllGXFileAccess"`.
 * It answers from a made-up recording in the layout of recording.c, through the DXADV stand-in's
 * code where the two libraries agree (included below and kept inside this library).
 *
 * What differs from the DXADV stand-in (DllDXADVFileAccess.c):
 * - Text outputs are UTF-16 buffers (the module's AllocBuffer, read back with PtrToStringUni) of
 *   the module's DLLGXFA_CNUM_* characters plus the NUL; the file path comes as a char string.
 * - Times are UTC seconds: a row's recorder time less the header keys timezone (minutes east of
 *   UTC, default 0) and dst (1: one daylight hour more; default 0), which the common info gives.
 * - Header keys are the DXADV ones, read as GX: device is the mode code, serial the hardware ID,
 *   comment the file header, filetype 1 display data (min/max pairs, the default) or 2 event data,
 *   extchannels the communication channels (chType 1 measurement, 2 math, 3 communication), start
 *   and stop actions GX codes (2 key, 3 remote, 4 communication, 5 event, 6 system, ...); besides
 *   them startserial (the serial of the first row, 0), logdigit (0) and process (0 none, 1 batch,
 *   2 continuous).
 * - Channels: C type is the data type (1 bool, 2 short, 3 long), linscl the scale format (0
 *   linear, 1 log). Values are counted per value: in a display file value 2i is row i's min and
 *   2i+1 its max, in an event file value i is row i's value (its min). Per row, a value's status
 *   gives the alarm bits (its low byte) and the data status (the bits above).
 * - Groups are valid when they have channels.
 * - E records (fields: sample;channel;group;type;level;action;user;text): alarm (channel number,
 *   type = alarm type, level = level bit, action = status 0 on, 1 off, 2 acknowledged; its serial
 *   is the row's); message (sample = data row, channel = act row, group = group number, type =
 *   message number from 0, level = multi-batch bits, action = how it was entered; its serial is the
 *   data row's); comment and description (batch comments and texts, user = title); sign (type =
 *   status -1 none, 0 pass, 1 fail, user, text = comment; no title); log (type = factor, level =
 *   action, user, text = its one sub-log detail if any; serial = its number from 1); user (type =
 *   login mode, level = sign-in authority, action = account status, group = account level, text =
 *   "ID password"; names, IDs and passwords pass through the DXADV stand-in's 20-byte buffers);
 *   calib (calibration points, as in the DXADV stand-in); image (only counted). Alarms and log
 *   records carry no multi-batch bits (0). */
#include "recording.h"
#include <stdint.h>
#include <string.h>

/* The headers above come first, so that only the DXADV stand-in's own functions turn hidden: this
 * library neither exports them nor lets the loaded DXADV library stand in for them. */
#pragma GCC visibility push(hidden)
#include "DllDXADVFileAccess.c"
#pragma GCC visibility pop

typedef DXADVInt64 GXFAInt64;

#define GX_OK 0
#define GX_OPEN_ERROR 1
#define GX_INDEX_ERROR 6

/* Writes the UTF-8 text src into the UTF-16 buffer dst of size characters (NUL included), cut to
 * fit and filled up with NULs. */
static void wtext(uint16_t *dst, const char *src, int size) {
    const unsigned char *s = (const unsigned char *)src;
    int n = 0;
    while (*s && n < size - 1) {
        unsigned c = *s++;
        if (c >= 0xe0 && s[0] && s[1]) {
            c = (c & 0x0f) << 12 | (s[0] & 0x3f) << 6 | (s[1] & 0x3f);
            s += 2;
        } else if (c >= 0xc0 && s[0])
            c = (c & 0x1f) << 6 | (*s++ & 0x3f);
        dst[n++] = (uint16_t)c;
    }
    while (n < size) dst[n++] = 0;
}

/* The time of sample row i as UTC seconds and milliseconds. */
static void gx_time(const recording *r, int i, GXFAInt64 *sec, int *msec) {
    int local;
    row_time(r, i, &local, msec);
    set64(sec, local - rec_header_int(r, "timezone", 0) * 60 - rec_header_int(r, "dst", 0) * 3600);
}

static int serial(const recording *r, int row) {
    return (int)rec_header_int(r, "startserial", 0) + row;
}

int DllGXFAOpenFile(const char *path, int *handle) {
    return DllDXADVOpenReadFile(path, handle) ? GX_OPEN_ERROR : GX_OK;
}

void DllGXFACloseFile(int *handle) {
    DllDXADVCloseFile(handle);
}

int DllGXFAGetCommonInfo(int handle, uint16_t *modeCode, uint16_t *fileHeader, int *dataNum, int *scanInterval,
                         int *dstFlag, int *gxTimeZone, int *logDigit, int *crcStatus, int *trigIdx, GXFAInt64 *trigTimeSec,
                         int *trigTimeMsec) {
    recording *r = rec_get(handle);
    if (!r) return DXADV_ERROR;
    wtext(modeCode, rec_header(r, "device"), 25);
    wtext(fileHeader, rec_header(r, "comment"), 257);
    *dataNum = r->nsample;
    *scanInterval = rec_interval_ms(r);
    *dstFlag = (int)rec_header_int(r, "dst", 0);
    *gxTimeZone = (int)rec_header_int(r, "timezone", 0);
    *logDigit = (int)rec_header_int(r, "logdigit", 0);
    *crcStatus = (int)rec_header_int(r, "crc", 0);
    *trigIdx = (int)rec_header_int(r, "trigger", -1);
    gx_time(r, *trigIdx, trigTimeSec, trigTimeMsec);
    return GX_OK;
}

int DllGXFAGetConnectInfo(int handle, int *fileSerial, int *fileType, uint8_t *recordGuid, uint8_t *fileGuid,
                          uint16_t *hardwareID, int *timeChangeFlag, GXFAInt64 *startSerial, GXFAInt64 *endSerial,
                          GXFAInt64 *startTimeSec, int *startTimeMsec, GXFAInt64 *endTimeSec, int *endTimeMsec,
                          int *startFactor, int *endFactor) {
    recording *r = rec_get(handle);
    if (!r) return DXADV_ERROR;
    *fileSerial = (int)rec_header_int(r, "fileno", 1);
    *fileType = (int)rec_header_int(r, "filetype", 1);
    memset(recordGuid, 0, 16);
    memset(fileGuid, 0, 16);
    wtext(hardwareID, rec_header(r, "serial"), 41);
    *timeChangeFlag = (int)rec_header_int(r, "timechange", 0);
    set64(startSerial, serial(r, 0));
    set64(endSerial, serial(r, r->nsample - 1));
    gx_time(r, 0, startTimeSec, startTimeMsec);
    gx_time(r, r->nsample - 1, endTimeSec, endTimeMsec);
    *startFactor = (int)rec_header_int(r, "startfactor", 1);
    *endFactor = (int)rec_header_int(r, "endfactor", 1);
    return GX_OK;
}

int DllGXFAGetUserActionInfo(int handle, int *startAction, int *stopAction, uint16_t *startUser, uint16_t *stopUser) {
    recording *r = rec_get(handle);
    if (!r) return DXADV_ERROR;
    *startAction = (int)rec_header_int(r, "startaction", 0);
    *stopAction = (int)rec_header_int(r, "stopaction", 0);
    wtext(startUser, rec_header(r, "startuser"), 33);
    wtext(stopUser, rec_header(r, "stopuser"), 33);
    return GX_OK;
}

int DllGXFAGetBatchInfo(int handle, int *usedFlag, uint16_t *batchName, int *lotNo, int *lotNoDigit) {
    recording *r = rec_get(handle);
    if (!r) return DXADV_ERROR;
    *usedFlag = (int)rec_header_int(r, "batch", 0);
    wtext(batchName, rec_header(r, "batchname"), 49);
    *lotNo = (int)rec_header_int(r, "lotno", 0);
    *lotNoDigit = (int)rec_header_int(r, "lotdigits", 0);
    return GX_OK;
}

int DllGXFAGetBatchCommentNum(int handle, int *num) {
    return count(handle, "comment", num);
}

int DllGXFAGetBatchComment(int handle, int index, GXFAInt64 *batchTimeSec, int *batchTimeMsec, uint16_t *user,
                           uint16_t *comment) {
    const rec_event *e = event(handle, "comment", index);
    if (!e) return GX_INDEX_ERROR;
    gx_time(rec_get(handle), e->sample, batchTimeSec, batchTimeMsec);
    wtext(user, e->user, 33);
    wtext(comment, e->text, 57);
    return GX_OK;
}

int DllGXFAGetBatchTextNum(int handle, int *num) {
    return count(handle, "description", num);
}

int DllGXFAGetBatchText(int handle, int index, uint16_t *title, uint16_t *text) {
    const rec_event *e = event(handle, "description", index);
    if (!e) return GX_INDEX_ERROR;
    wtext(title, e->user, 25);
    wtext(text, e->text, 73);
    return GX_OK;
}

int DllGXFAGetChannelNumInfo(int handle, int *measNum, int *mathNum, int *commNum) {
    int total;
    return DllDXADVGetChannelNumInfo(handle, &total, measNum, mathNum, commNum);
}

int DllGXFAGetChannelInfo(int handle, int index, int *chType, int *dataType, int *deciPos, int *scaleFmt,
                          double *linearMin, double *linearMax, int *logMin, int *logMax, int *color, uint16_t *name,
                          uint16_t *tagNo, uint16_t *tagComment, uint16_t *unit, uint16_t *low, uint16_t *high) {
    char text[32];
    int yAxis;
    rec_channel *ch;
    if (DllDXADVGetChannelInfo(handle, index, chType, dataType, text, text, text, deciPos, linearMin, linearMax, color,
                               &yAxis, scaleFmt, logMin, logMax) != DXADV_OK)
        return GX_INDEX_ERROR;
    ch = &rec_get(handle)->channel[index];
    (*chType)++;
    wtext(name, ch->name, 25);
    wtext(tagNo, ch->tag, 25);
    wtext(tagComment, ch->comment, 41);
    wtext(unit, ch->unit, 17);
    wtext(low, "", 17);
    wtext(high, "", 17);
    return GX_OK;
}

/* Writes num values of channel chIdx from value beginIdx on (see the top); realNum gets how many. */
static int values(int handle, int chIdx, int beginIdx, int num, int *data, int *realNum, int isBool) {
    recording *r = rec_get(handle);
    int pairs, k;
    *realNum = 0;
    if (!r || chIdx < 0 || chIdx >= r->nchannel || beginIdx < 0) return r ? GX_INDEX_ERROR : DXADV_ERROR;
    pairs = rec_header_int(r, "filetype", 1) != 2;
    for (k = 0; k < num && (beginIdx + k) >> pairs < r->nsample; k++) {
        rec_value v = rec_data(r, (beginIdx + k) >> pairs, chIdx);
        int x = pairs && (beginIdx + k) % 2 ? v.max : v.min;
        data[k] = isBool ? x != 0 : x;
    }
    *realNum = k;
    return GX_OK;
}

int DllGXFAGetBoolData(int handle, int chIdx, int beginDataIdx, int dataNum, int *data, int *realNum) {
    return values(handle, chIdx, beginDataIdx, dataNum, data, realNum, 1);
}

/* The Declare hands an Integer buffer, so short values are written widened. */
int DllGXFAGetShortData(int handle, int chIdx, int beginDataIdx, int dataNum, int *data, int *realNum) {
    return values(handle, chIdx, beginDataIdx, dataNum, data, realNum, 0);
}

int DllGXFAGetLongData(int handle, int chIdx, int beginDataIdx, int dataNum, int *data, int *realNum) {
    return values(handle, chIdx, beginDataIdx, dataNum, data, realNum, 0);
}

/* The alarm bits (alarm != NULL) or data status of num rows of channel chIdx from row beginIdx on. */
static int row_status(int handle, int chIdx, int beginIdx, int num, uint8_t *alarm, int *status, int *realNum) {
    recording *r = rec_get(handle);
    int k;
    *realNum = 0;
    if (!r || chIdx < 0 || chIdx >= r->nchannel || beginIdx < 0) return r ? GX_INDEX_ERROR : DXADV_ERROR;
    for (k = 0; k < num && beginIdx + k < r->nsample; k++) {
        int s = rec_data(r, beginIdx + k, chIdx).status;
        if (alarm) alarm[k] = (uint8_t)(s & 0xff);
        else status[k] = s >> 8;
    }
    *realNum = k;
    return GX_OK;
}

int DllGXFAGetAlarmData(int handle, int chIdx, int beginAlarmIdx, int alarmNum, uint8_t *alarm, int *realNum) {
    return row_status(handle, chIdx, beginAlarmIdx, alarmNum, alarm, NULL, realNum);
}

int DllGXFAGetStatus(int handle, int chIdx, int beginStatusIdx, int statusNum, int *status, int *realNum) {
    return row_status(handle, chIdx, beginStatusIdx, statusNum, NULL, status, realNum);
}

int DllGXFAGetMessageNum(int handle, int *num) {
    return DllDXADVGetMessageNum(handle, num);
}

int DllGXFAGetMessageInfo(int handle, int index, int *no, int *msgSerial, int *dataIndex, int *action, GXFAInt64 *groupID,
                          GXFAInt64 *actTimeSec, int *actTimeMsec, GXFAInt64 *dataTimeSec, int *dataTimeMsec,
                          uint16_t *userName, uint16_t *text, int *mltBit) {
    const rec_event *e = event(handle, "message", index);
    recording *r = rec_get(handle);
    if (!e) return GX_INDEX_ERROR;
    *no = e->type;
    *msgSerial = serial(r, e->sample);
    *dataIndex = e->sample;
    *action = e->action;
    set64(groupID, e->group);
    gx_time(r, e->channel, actTimeSec, actTimeMsec);
    gx_time(r, e->sample, dataTimeSec, dataTimeMsec);
    wtext(userName, e->user, 33);
    wtext(text, e->text, 41);
    *mltBit = e->level;
    return GX_OK;
}

int DllGXFAGetGroupNum(int handle, int *num) {
    return DllDXADVGetGroupNum(handle, num);
}

int DllGXFAGetGroupInfo(int handle, int index, int *validFlag, int *no, int *channelNum, uint16_t *name) {
    recording *r = rec_get(handle);
    if (!r || index < 0 || index >= r->ngroup) return GX_INDEX_ERROR;
    *validFlag = r->group[index].count > 0;
    *no = r->group[index].no;
    *channelNum = r->group[index].count;
    wtext(name, r->group[index].name, 33);
    return GX_OK;
}

/* A group slot: its channel's index in the file (-1 when the slot has none) and display settings
 * taken from the channel (scale, color, log axis); zone 0..100, no trip lines. */
int DllGXFAGetGroupChInfo(int handle, int groupIdx, int chIdxInGrp, int *chIdxInFile, int *show, double *min,
                          double *max, int *zoneMin, int *zoneMax, int *tripShow01, int *tripColor01,
                          double *tripValue01, int *tripShow02, int *tripColor02, double *tripValue02, int *tripShow03,
                          int *tripColor03, double *tripValue03, int *tripShow04, int *tripColor04, double *tripValue04,
                          int *chColor, int *yAxisShow, int *yAxisType) {
    rec_channel *ch;
    *tripShow01 = *tripShow02 = *tripShow03 = *tripShow04 = 0;
    *tripColor01 = *tripColor02 = *tripColor03 = *tripColor04 = 0;
    *tripValue01 = *tripValue02 = *tripValue03 = *tripValue04 = 0;
    if (DllDXADVGetGroupChannel(handle, groupIdx, chIdxInGrp, chIdxInFile) != DXADV_OK || *chIdxInFile < 0) {
        *chIdxInFile = -1;
        return GX_INDEX_ERROR;
    }
    ch = &rec_get(handle)->channel[*chIdxInFile];
    *show = 1;
    *min = ch->min;
    *max = ch->max;
    *zoneMin = 0;
    *zoneMax = 100;
    *chColor = ch->color;
    *yAxisShow = ch->yaxis;
    *yAxisType = ch->linscl ? 2 : 1;
    return GX_OK;
}

int DllGXFAGetAlarmNum(int handle, int *num) {
    return count(handle, "alarm", num);
}

int DllGXFAGetAlarmInfo(int handle, int index, int *alarmSerial, int *chIdx, int *status, int *level, int *alarmType,
                        int *dataIndex, GXFAInt64 *alarmTimeSec, int *alarmTimeMsec, int *mltBit) {
    const rec_event *e = event(handle, "alarm", index);
    recording *r = rec_get(handle);
    if (!e) return GX_INDEX_ERROR;
    *alarmSerial = serial(r, e->sample);
    *chIdx = rec_channel_index(r, e->channel);
    *status = e->action;
    *level = e->level;
    *alarmType = e->type;
    *dataIndex = e->sample;
    gx_time(r, e->sample, alarmTimeSec, alarmTimeMsec);
    *mltBit = 0;
    return GX_OK;
}

int DllGXFAGetImageNum(int handle, int *num) {
    return count(handle, "image", num);
}

int DllGXFAGetLoginUserNum(int handle, int *num) {
    return DllDXADVGetUserNum(handle, num);
}

/* The login user with ID, password and password status (the module's GetLoginUserInfoEx). */
int DllGXFAGetLoginUserInfoEx(int handle, int index, int *loginMode, int *signinAuth, uint16_t *userName,
                              int *accountSts, int *accountLevel, uint16_t *userID, uint16_t *userPW, int *pwdStatus) {
    char name[20], id[20], pw[20];
    const rec_event *e = event(handle, "user", index);
    if (!e || DllDXADVGetUserInfo(handle, index, name, id, pw) != DXADV_OK) return GX_INDEX_ERROR;
    *loginMode = e->type;
    *signinAuth = e->level;
    *accountSts = e->action;
    *accountLevel = e->group;
    wtext(userName, name, 33);
    wtext(userID, id, 33);
    wtext(userPW, pw, 33);
    *pwdStatus = 0;
    return GX_OK;
}

/* The login user without ID and password (the module's GetLoginUserInfo, which no reader uses). */
int DllGXFAGetLoginUserInfo(int handle, int index, int *loginMode, int *signinAuth, uint16_t *userName,
                            int *accountSts, int *accountLevel) {
    uint16_t id[33], pw[33];
    int pwdStatus;
    return DllGXFAGetLoginUserInfoEx(handle, index, loginMode, signinAuth, userName, accountSts, accountLevel, id, pw,
                                     &pwdStatus);
}

int DllGXFAGetSignatureNum(int handle, int *num) {
    return DllDXADVGetSignatureNum(handle, num);
}

/* The Declare takes the status as a Short. There is no title in the recording: it stays empty. */
int DllGXFAGetSignatureInfo(int handle, int index, short *signinSts, uint16_t *userName, uint16_t *title,
                            uint16_t *comment, GXFAInt64 *signinTimeSec, int *signinTimeMsec) {
    const rec_event *e = event(handle, "sign", index);
    if (!e) return GX_INDEX_ERROR;
    *signinSts = (short)e->type;
    wtext(userName, e->user, 33);
    wtext(title, "", 25);
    wtext(comment, e->text, 41);
    gx_time(rec_get(handle), e->sample, signinTimeSec, signinTimeMsec);
    return GX_OK;
}

int DllGXFAGetLogNum(int handle, int *num) {
    return DllDXADVGetLogNum(handle, num);
}

int DllGXFAGetLogInfo(int handle, int index, int *logSerial, GXFAInt64 *logTimeSec, int *logTimeMsec, int *factor,
                      int *action, uint16_t *userName, int *subLogNum, int *mltBit) {
    const rec_event *e = event(handle, "log", index);
    if (!e) return GX_INDEX_ERROR;
    *logSerial = index + 1;
    gx_time(rec_get(handle), e->sample, logTimeSec, logTimeMsec);
    *factor = e->type;
    *action = e->level;
    wtext(userName, e->user, 33);
    *subLogNum = e->text[0] != 0;
    *mltBit = 0;
    return GX_OK;
}

int DllGXFAGetSubLogInfo(int handle, int index, int subIndex, uint16_t *subDetail) {
    const rec_event *e = event(handle, "log", index);
    if (!e || subIndex != 0 || !e->text[0]) return GX_INDEX_ERROR;
    wtext(subDetail, e->text, 257);
    return GX_OK;
}

int DllGXFAGetProcessType(int handle, int *procType) {
    recording *r = rec_get(handle);
    *procType = r ? (int)rec_header_int(r, "process", 0) : 0;
    return r ? GX_OK : DXADV_ERROR;
}

int DllGXFAGetChannelCalibInfo(int handle, int chIdx, int *calibMode, int *calibPointNum) {
    return DllDXADVGetChannelCalibInfo(handle, chIdx, calibMode, calibPointNum);
}

int DllGXFAGetChannelCalibValue(int handle, int chIdx, int calibPtIdx, int *inputCalibValue, int *outputCalibValue) {
    return DllDXADVGetChannelCalibValue(handle, chIdx, calibPtIdx, inputCalibValue, outputCalibValue);
}
