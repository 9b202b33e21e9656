/* Stand-in for the recorder maker's native library "DllFX1KFileAccess" (FX1000 display and event
 * files), built as libDllFX1KFileAccess.so. Its functions mirror the DllDXADV* ones, so this is the
 * DXADV stand-in's source (DllDXADVFileAccess.c) built with the prefix DllFX1K: the same recording
 * keys (listed at the top of DllDXADVFileAccess.c), read from an FX1000 recording whose hardName
 * starts with "FX1" (see stubs/samples/fx1k.txt). norviza's FX1K readers call OpenReadFile,
 * CloseFile, GetCnctInfo, GetCommonInfo, GetSampleDataInfo, GetBatchInfo, GetBatchNames,
 * GetBatchDescriptionNum, GetBatchDescription, GetBatchComment, GetMessageNum, GetMessage,
 * GetGroupNumInfo, GetGroupInfo, GetGroupChInfo, GetChannelNumInfo, GetChannelInfo, GetShortData,
 * GetLongData, GetAlarmData and GetAlarmEventData. */
#define PFX(n) DllFX1K##n
#include "DllDXADVFileAccess.c"
