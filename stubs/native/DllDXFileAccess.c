/* Stand-in for DllDXFileAccess.dll, the file-access library of the DX recorders (DEV, DDS files;
 * not to be had), which Mono loads as libDllDXFileAccess.so for `Lib "DllDXFileAccess"`. It answers
 * from a made-up recording in the layout of recording.c, read as the DX Advanced stand-in reads it:
 * its entry points are those of DllDXADVFileAccess.c under the DX names (same shapes, header keys
 * and E kinds), except the alarms. A DX file keeps each alarm with its start and its end:
 *   alarm   an alarm of channel (number) from row sample to row action (where it went off): type =
 *           alarm type, level = alarm level 1 to 4.
 * The batch descriptions are the DX batch texts, in the order application, supervisor, manager. */
#include "DllDXADVFileAccess.c"

#define DX_AS(dx, dxadv) extern __typeof__(dxadv) dx __attribute__((alias(#dxadv)));

DX_AS(DllDXopenReadFile, DllDXADVOpenReadFile)
DX_AS(DllDXcloseReadFile, DllDXADVCloseFile)
DX_AS(DllDXGetCnctInfo, DllDXADVGetCnctInfo)
DX_AS(DllDXGetFileInfo, DllDXADVGetFileInfo)
DX_AS(DllDXGetSampleDataInfo, DllDXADVGetSampleDataInfo)
DX_AS(DllDXGetChannelNumInfo, DllDXADVGetChannelNumInfo)
DX_AS(DllDXGetChannelInfo, DllDXADVGetChannelInfo)
DX_AS(DllDXGetShortData, DllDXADVGetShortData)
DX_AS(DllDXGetLongData, DllDXADVGetLongData)
DX_AS(DllDXGetAlarmData, DllDXADVGetAlarmData)
DX_AS(DllDXGetMessageNum, DllDXADVGetMessageNum)
DX_AS(DllDXGetMessage, DllDXADVGetMessage)
DX_AS(DllDXGetBatchInfo, DllDXADVGetBatchInfo)
DX_AS(DllDXGetBatchNames, DllDXADVGetBatchNames)
DX_AS(DllDXGetBatchComment, DllDXADVGetBatchComment)
DX_AS(DllDXGetBatchDescription, DllDXADVGetBatchDescription)
DX_AS(DllDXGetGroupNum, DllDXADVGetGroupNum)
DX_AS(DllDXGetGroupInfo, DllDXADVGetGroupInfo)
DX_AS(DllDXGetGroupChannel, DllDXADVGetGroupChannel)
DX_AS(DllDXGetUserNum, DllDXADVGetUserNum)

int DllDXGetAlarmInfo(int handle, int index, int *chIndex, int *level, int *alarmType, int *startDataNo,
                      int *startTime, int *startmsec, int *endDataNo, int *endTime, int *endmsec) {
    const rec_event *e = event(handle, "alarm", index);
    if (!e) return DXADV_ERROR;
    *chIndex = rec_channel_index(rec_get(handle), e->channel);
    *level = e->level;
    *alarmType = e->type;
    *startDataNo = e->sample;
    row_time(rec_get(handle), e->sample, startTime, startmsec);
    *endDataNo = e->action;
    row_time(rec_get(handle), e->action, endTime, endmsec);
    return DXADV_OK;
}
