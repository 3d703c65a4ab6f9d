/* Stand-in for DllCXFileAccess.dll, the file-access library of the CX recorders with control loops
 * (CEV event data and CDS display data files; not to be had), which Mono loads as
 * libDllCXFileAccess.so for `Lib "DllCXFileAccess"`. It answers from a made-up recording in the
 * layout of recording.c. Where a CX file holds what a DX Advanced file holds, the entry points are
 * those of the DXADV stand-in (included below) under DllCX names and read what
 * DllDXADVFileAccess.c lists at its top. Besides:
 * - header key ctrlchannels (0): the control channels (chType 3), which follow the measurement
 *   channels (before the math and external ones).
 * - E kind alarm, as in the DXADV stand-in, is an event: action 1 on, 2 off, 3 acknowledged. An
 *   alarm is an on event with the first off and the first acknowledge event of its channel, level
 *   and type before it comes on again; its action is that of the last of the three. An
 *   acknowledge's group tells how it was given (as a message's action); a user on it sets the
 *   user flag.
 * - E kind ctrlmode, a control-mode record at row sample of loop channel: level = bits 1 program
 *   run, 2 hold, 4 wait, 8 advance, 16 program exists, 32 run, 64 remote; type = change mode,
 *   action = status, user = tag (buffer 32), text = comment (buffer 50).
 * - E kind pvevent, a PV or time event of loop channel, on at row sample and off at row group
 *   (-1: still on): type = event type (as alarm types), level, action = kind (0 PV, 1 time).
 * A row number of -1 comes with time 0.
 * The DXADV entry points are hidden here, so that the calls below stay in this library when
 * libDllDXADVFileAccess.so is loaded too (with its own handles). */
#include "recording.h"
#include <stdint.h>
#include <string.h>
#include <strings.h>
#pragma GCC visibility push(hidden)
#include "DllDXADVFileAccess.c"
#pragma GCC visibility pop

#define SAME_AS(cx, dxadv) __typeof__(dxadv) cx __attribute__((alias(#dxadv), visibility("default")));
SAME_AS(DllCXopenReadFile, DllDXADVOpenReadFile)
SAME_AS(DllCXcloseReadFile, DllDXADVCloseFile)
SAME_AS(DllCXGetCnctInfo, DllDXADVGetCnctInfo)
SAME_AS(DllCXGetFileInfo, DllDXADVGetFileInfo)
SAME_AS(DllCXGetShortData, DllDXADVGetShortData)
SAME_AS(DllCXGetLongData, DllDXADVGetLongData)
SAME_AS(DllCXGetAlarmData, DllDXADVGetAlarmData)
SAME_AS(DllCXGetMessageNum, DllDXADVGetMessageNum)
SAME_AS(DllCXGetMessage, DllDXADVGetMessage)
SAME_AS(DllCXGetBatchInfo, DllDXADVGetBatchInfo)
SAME_AS(DllCXGetBatchNames, DllDXADVGetBatchNames)
SAME_AS(DllCXGetBatchComment, DllDXADVGetBatchComment)
SAME_AS(DllCXGetBatchDescriptionNum, DllDXADVGetBatchDescriptionNum)
SAME_AS(DllCXGetBatchDescription, DllDXADVGetBatchDescription)
SAME_AS(DllCXGetGroupNum, DllDXADVGetGroupNum)
SAME_AS(DllCXGetGroupInfo, DllDXADVGetGroupInfo)
SAME_AS(DllCXGetGroupChannel, DllDXADVGetGroupChannel)
SAME_AS(DllCXGetUserNum, DllDXADVGetUserNum)

int DllCXGetBatchCommentNum(int handle) {
    int num;
    count(handle, "comment", &num);
    return num;
}

int DllCXGetChannelNumInfo(int handle, int *totalNum, int *measChNum, int *mathChNum, int *extChNum, int *ctrlChNum) {
    int rc = DllDXADVGetChannelNumInfo(handle, totalNum, measChNum, mathChNum, extChNum);
    if (rc != DXADV_OK) return rc;
    *ctrlChNum = (int)rec_header_int(rec_get(handle), "ctrlchannels", 0);
    *measChNum -= *ctrlChNum;
    return DXADV_OK;
}

int DllCXGetChannelInfo(int handle, int chIndex, int *chType, int *dataType, char *chname, char *tag, char *unit,
                        int *decPnt, double *min, double *max, int *color, int *yAxis, int *linScl, int *logMin,
                        int *logMax) {
    int total, meas, math, ext, ctrl;
    int rc = DllDXADVGetChannelInfo(handle, chIndex, chType, dataType, chname, tag, unit, decPnt, min, max, color, yAxis,
                                    linScl, logMin, logMax);
    if (rc == DXADV_OK && DllCXGetChannelNumInfo(handle, &total, &meas, &math, &ext, &ctrl) == DXADV_OK &&
        chIndex >= meas && chIndex < meas + ctrl)
        *chType = 3;
    return rc;
}

static int is_alarm(const rec_event *e, int action) {
    return strcasecmp(e->kind, "alarm") == 0 && e->action == action;
}

/* The n-th alarm, i.e. the n-th alarm event that comes on, or NULL. */
static const rec_event *alarm_on(const recording *r, int n) {
    int i;
    for (i = 0; i < r->nevent; i++)
        if (is_alarm(&r->event[i], 1) && n-- == 0) return &r->event[i];
    return NULL;
}

/* The first alarm event with action after on, of its channel, level and type, before it comes on again. */
static const rec_event *alarm_next(const recording *r, const rec_event *on, int action) {
    const rec_event *e;
    for (e = on + 1; e < r->event + r->nevent; e++) {
        if (e->channel != on->channel || e->level != on->level || e->type != on->type) continue;
        if (is_alarm(e, 1)) break;
        if (is_alarm(e, action)) return e;
    }
    return NULL;
}

/* Row number and time of row (-1 and 0 for row -1). */
static void at(const recording *r, int row, int *dataNo, int *sec, int *msec) {
    *dataNo = row;
    row_time(r, row, sec, msec);
}

int DllCXGetSampleDataInfo(int handle, int *trigIdx, int *trigTime, int *trigmsec, int *interval, int *dataNum,
                           int *channelNum, int *alarmNum, int *alarmLevelNum) {
    int rc = DllDXADVGetSampleDataInfo(handle, trigIdx, trigTime, trigmsec, interval, dataNum, channelNum, alarmNum,
                                       alarmLevelNum);
    if (rc != DXADV_OK) return rc;
    for (*alarmNum = 0; alarm_on(rec_get(handle), *alarmNum);) (*alarmNum)++;
    return DXADV_OK;
}

int DllCXGetAlarmEventData(int handle, int index, int *chIndex, int *scanDataNo, int *alarmTime, int *alarmmsec,
                           int *level, int *alarmType, int *action, int *endDataNo, int *endTime, int *endmsec,
                           int *ackDataNo, int *ackTime, int *ackmsec, int *ackAction, int *ackUserFlag) {
    recording *r = rec_get(handle);
    const rec_event *on = r ? alarm_on(r, index) : NULL, *off, *ack;
    if (!on) return DXADV_ERROR;
    off = alarm_next(r, on, 2);
    ack = alarm_next(r, on, 3);
    *chIndex = rec_channel_index(r, on->channel);
    at(r, on->sample, scanDataNo, alarmTime, alarmmsec);
    *level = on->level;
    *alarmType = on->type;
    *action = !off && !ack ? 1 : !ack || (off && off > ack) ? 2 : 3;
    at(r, off ? off->sample : -1, endDataNo, endTime, endmsec);
    at(r, ack ? ack->sample : -1, ackDataNo, ackTime, ackmsec);
    *ackAction = ack ? ack->group : 0;
    *ackUserFlag = ack && ack->user[0];
    return DXADV_OK;
}

int DllCXGetCtrlModeNum(int handle, int *num) {
    return count(handle, "ctrlmode", num);
}

int DllCXGetCtrlModeInfo(int handle, int index, int *dataNo, int *modeTime, int *modemsec, int *progRun, int *hold,
                         int *wait, int *adv, int *progExsit, int *loopNo, int *run, int *changeMode, int *status,
                         char *tag, char *comment, int *remote) {
    const rec_event *e = event(handle, "ctrlmode", index);
    if (!e) return DXADV_ERROR;
    at(rec_get(handle), e->sample, dataNo, modeTime, modemsec);
    *progRun = e->level & 1;
    *hold = e->level >> 1 & 1;
    *wait = e->level >> 2 & 1;
    *adv = e->level >> 3 & 1;
    *progExsit = e->level >> 4 & 1;
    *run = e->level >> 5 & 1;
    *remote = e->level >> 6 & 1;
    *loopNo = e->channel;
    *changeMode = e->type;
    *status = e->action;
    rec_text(tag, e->user, 32);
    rec_text(comment, e->text, 50);
    return DXADV_OK;
}

int DllCXGetTPVEventNum(int handle, int *num) {
    return count(handle, "pvevent", num);
}

int DllCXGetTPVEventInfo(int handle, int index, int *onDataNo, int *onTime, int *onmsec, int *offDataNo, int *offTime,
                         int *offmsec, int *eventType, int *level, int *loopNo, int *kind) {
    const rec_event *e = event(handle, "pvevent", index);
    if (!e) return DXADV_ERROR;
    at(rec_get(handle), e->sample, onDataNo, onTime, onmsec);
    at(rec_get(handle), e->group, offDataNo, offTime, offmsec);
    *eventType = e->type;
    *level = e->level;
    *loopNo = e->channel;
    *kind = e->action;
    return DXADV_OK;
}
