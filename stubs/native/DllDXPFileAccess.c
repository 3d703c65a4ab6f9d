/* Stand-in for DllDXPFileAccess.dll, the file-access library of the DXP recorders (DBD, DBE files;
 * not to be had), which Mono loads as libDllDXPFileAccess.so for `Lib "DllDXPFileAccess"`. It
 * answers from a made-up recording in the layout of recording.c.
 *
 * Where a DXP entry point has the shape and the data of a DX Advanced one, it is the DX Advanced
 * stand-in's own code under the DXP name (the aliases below): the header keys, channels, groups,
 * sample data and the E kinds message, comment, description and user read as described at the top
 * of DllDXADVFileAccess.c. What the DXP entry points read besides:
 * - DllDXPopenReadFile gives the file type (header key filetype, as GetCnctInfo) with the handle.
 * - DllDXPGetFileInfo gives the user flag (header key userflag, default 0: recorded without login)
 *   where the DX Advanced one gives the block count.
 * - E records, by kind (fields: sample;channel;group;type;level;action;user;text):
 *   alarm  an alarm of channel (number) that comes at row sample and goes at row group (-1: still
 *          on), acknowledged at row action (-1: not acknowledged) by user (empty: acknowledged
 *          without login); type = alarm type, level = alarm level 1 to 4. Row -1 has the time 0.
 *   log    an operating log record at row sample (its data number and time): group = log serial
 *          number, level = setting serial number, type = how it was entered (as the message
 *          actions), action = the operation's code, user.
 *   sign   a signature at the time of row sample: type = status (-1 unsigned, 1 pass, 2 fail),
 *          level = signature level, action = how it was given (as the message actions), user,
 *          text = comment. DllDXPGetSignData gives the last one.
 * Text outputs are char buffers of the sizes of the module's buffers, NUL included: user names 20,
 * comments 50. */
#include "recording.h"
#include <stdint.h>
#include <string.h>
/* The DX Advanced code is hidden here, so that this library calls its own copy, on its own
 * handles, also where the DX Advanced stand-in is loaded into the same process. */
#pragma GCC visibility push(hidden)
#include "DllDXADVFileAccess.c"
#pragma GCC visibility pop

/* Defines dxp as the DX Advanced entry point dxadv under the DXP name. */
#define DXP_AS(dxp, dxadv) __typeof__(dxadv) dxp __attribute__((alias(#dxadv)));

DXP_AS(DllDXPcloseReadFile, DllDXADVCloseFile)
DXP_AS(DllDXPGetCnctInfo, DllDXADVGetCnctInfo)
DXP_AS(DllDXPtoDateTime, DllDXADVtoDateTime)
DXP_AS(DllDXPGetSampleDataInfo, DllDXADVGetSampleDataInfo)
DXP_AS(DllDXPGetChannelNumInfo, DllDXADVGetChannelNumInfo)
DXP_AS(DllDXPGetChannelInfo, DllDXADVGetChannelInfo)
DXP_AS(DllDXPGetShortData, DllDXADVGetShortData)
DXP_AS(DllDXPGetLongData, DllDXADVGetLongData)
DXP_AS(DllDXPGetAlarmData, DllDXADVGetAlarmData)
DXP_AS(DllDXPGetMessageNum, DllDXADVGetMessageNum)
DXP_AS(DllDXPGetMessage, DllDXADVGetMessage)
DXP_AS(DllDXPGetBatchInfo, DllDXADVGetBatchInfo)
DXP_AS(DllDXPGetBatchNames, DllDXADVGetBatchNames)
DXP_AS(DllDXPGetBatchComment, DllDXADVGetBatchComment)
DXP_AS(DllDXPGetBatchDescriptionNum, DllDXADVGetBatchDescriptionNum)
DXP_AS(DllDXPGetBatchDescription, DllDXADVGetBatchDescription)
DXP_AS(DllDXPGetGroupNum, DllDXADVGetGroupNum)
DXP_AS(DllDXPGetGroupInfo, DllDXADVGetGroupInfo)
DXP_AS(DllDXPGetGroupChannel, DllDXADVGetGroupChannel)
DXP_AS(DllDXPGetUserNum, DllDXADVGetUserNum)
DXP_AS(DllDXPGetUserInfo, DllDXADVGetUserInfo)
DXP_AS(DllDXPGetOpeLogNum, DllDXADVGetLogNum)

int DllDXPopenReadFile(const char *fileName, int *fileType, int *handle) {
    int rc = DllDXADVOpenReadFile(fileName, handle);
    *fileType = rc ? 0 : (int)rec_header_int(rec_get(*handle), "filetype", 0x12);
    return rc;
}

int DllDXPGetFileInfo(int handle, char *deviceType, char *fileMessage, int *crcStatus, int *userFlag) {
    int blockNum;
    if (DllDXADVGetFileInfo(handle, deviceType, fileMessage, crcStatus, &blockNum) != DXADV_OK) return DXADV_ERROR;
    *userFlag = (int)rec_header_int(rec_get(handle), "userflag", 0);
    return DXADV_OK;
}

int DllDXPGetAlarmInfo(int handle, int index, int *chIndex, int *alarmType, int *level, int *startNo, int *startTime,
                       int *startmsec, int *endNo, int *endTime, int *endmsec, int *ackNo, int *ackTime, int *ackmsec,
                       int *ackUserFlag, char *ackUser) {
    const rec_event *e = event(handle, "alarm", index);
    recording *r = rec_get(handle);
    if (!e) return DXADV_ERROR;
    *chIndex = rec_channel_index(r, e->channel);
    *alarmType = e->type;
    *level = e->level;
    *startNo = e->sample;
    row_time(r, e->sample, startTime, startmsec);
    *endNo = e->group;
    row_time(r, e->group, endTime, endmsec);
    *ackNo = e->action;
    row_time(r, e->action, ackTime, ackmsec);
    *ackUserFlag = e->user[0] != 0;
    rec_text(ackUser, e->user, 20);
    return DXADV_OK;
}

int DllDXPGetOpeLogInfo(int handle, int index, int *logSerial, int *configSerial, int *dataNo, int *inputType,
                        int *action, char *userName, int *logTime, int *logmsec) {
    const rec_event *e = event(handle, "log", index);
    if (!e) return DXADV_ERROR;
    *logSerial = e->group;
    *configSerial = e->level;
    *dataNo = e->sample;
    *inputType = e->type;
    *action = e->action;
    rec_text(userName, e->user, 20);
    row_time(rec_get(handle), e->sample, logTime, logmsec);
    return DXADV_OK;
}

int DllDXPGetSignData(int handle, int *level, int *status, char *userName, char *comment, int *signTime,
                      int *signmsec, int *action) {
    int num;
    const rec_event *e;
    count(handle, "sign", &num);
    if (!(e = event(handle, "sign", num - 1))) return DXADV_ERROR;
    *level = e->level;
    *status = e->type;
    rec_text(userName, e->user, 20);
    rec_text(comment, e->text, 50);
    row_time(rec_get(handle), e->sample, signTime, signmsec);
    *action = e->action;
    return DXADV_OK;
}
