/* Stand-in for DllFX1KFileAccess.dll, the file-access library of the FX1K recorders (FX1K, FX2K,
 * FX3K; not to be had), which Mono loads as libDllFX1KFileAccess.so for `Lib "DllFX1KFileAccess"`.
 * Their DAD and DAE files have the shape of the DX Advanced ones, so this library answers as the DX
 * Advanced stand-in does, from a made-up recording in the layout of recording.c: the entry points
 * norviza's DllFX1KFileAccess module declares are those of DllDXADVFileAccess.c (where the header
 * keys and E kinds they read are listed) under the name DllFX1K...; the other entry points of that
 * file come along under their own names, unused. The device type that tells an FX1K file from the
 * files of other recorders is the recording's header value `device` (FX1012, ...). */
#define DllDXADVOpenReadFile DllFX1KOpenReadFile
#define DllDXADVCloseFile DllFX1KCloseFile
#define DllDXADVGetCnctInfo DllFX1KGetCnctInfo
#define DllDXADVGetFileInfo DllFX1KGetFileInfo
#define DllDXADVGetSampleDataInfo DllFX1KGetSampleDataInfo
#define DllDXADVGetChannelNumInfo DllFX1KGetChannelNumInfo
#define DllDXADVGetChannelInfo DllFX1KGetChannelInfo
#define DllDXADVGetShortData DllFX1KGetShortData
#define DllDXADVGetLongData DllFX1KGetLongData
#define DllDXADVGetAlarmData DllFX1KGetAlarmData
#define DllDXADVGetAlarmEventData DllFX1KGetAlarmEventData
#define DllDXADVGetMessageNum DllFX1KGetMessageNum
#define DllDXADVGetMessage DllFX1KGetMessage
#define DllDXADVGetBatchInfo DllFX1KGetBatchInfo
#define DllDXADVGetBatchNames DllFX1KGetBatchNames
#define DllDXADVGetBatchComment DllFX1KGetBatchComment
#define DllDXADVGetBatchDescriptionNum DllFX1KGetBatchDescriptionNum
#define DllDXADVGetBatchDescription DllFX1KGetBatchDescription
#define DllDXADVGetGroupNum DllFX1KGetGroupNum
#define DllDXADVGetGroupInfo DllFX1KGetGroupInfo
#define DllDXADVGetGroupChannel DllFX1KGetGroupChannel
#include "DllDXADVFileAccess.c"
