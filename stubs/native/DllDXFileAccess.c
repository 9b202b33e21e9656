/* Stand-in for the recorder maker's native library "DllDXFileAccess" (DX display and event files),
 * which cannot be had here. It answers the DllDX* calls of Module DllDXFileAccess from a recording
 * (see recording.h); text goes into Ansi ByVal String buffers, 0 is success.
 *
 * Keys it reads (N counts from 0; a list is comma-separated):
 *   serialNo, startTime, startmsec, endTime, endmsec, fileType, timeChangeCnt, startFactor, endFactor
 *   hardName, fileText, crcStatus
 *   trigIdx, trigTime, trig_msec, interval, alarmLevelNum
 *   channel.N.chType (0 meas, 1 math, 2 ext), .name, .tag, .unit, .decPnt, .min, .max, .color,
 *     .yAxis, .linScl, .logMin, .logMax
 *   data.N.min, data.N.max         raw samples of channel N; sample i is at startTime/startmsec
 *                                  plus i * interval ms; dataNum is the length of data.0.min
 *   chNumPerGroup, group.N.name, .groupNo, .valid, .chIdx (list of channel indexes)
 *   startAction, stopAction, startUser, stopUser, batchValidFlag
 *   batchName, lotNo, application, supervisor, manager
 *   comment.N.CmtTime, .Cmtmsec, .userName, .comment
 *   message.N.dataIdx, .userName, .msgNo, .msgStr, .action, .msgTime, .msgmsec
 *   alarm.N.chIdx, .level, .alarmType, .startDataNo, .startTime, .startmsec, .endDataNo,
 *     .endTime, .endmsec
 * Channels and groups are counted up to the first N without .name, comments without .comment,
 * messages without .msgStr, alarms without .chIdx. */
#include "recording.h"

#define DX_ERROR 1
#define DX_NODATA 3
#define DX_NOCHANNEL 4
#define DX_OPENERROR 7

#define REC(h) recording *r = rec_get(h); if (!r) return DX_ERROR

static int count(recording *r, const char *fmt)
{
    int n = 0;
    while (*rec_str(r, fmt, n))
        n++;
    return n;
}

int DllDXopenReadFile(const char *Filename, int *Handle)
{
    *Handle = rec_open(Filename);
    return *Handle ? 0 : DX_OPENERROR;
}

void DllDXcloseReadFile(int *Handle)
{
    rec_close(*Handle);
}

int DllDXGetCnctInfo(int Handle, char *serialNo, int *startTime, int *startmsec, int *endTime,
                     int *endmsec, int *fileType, int *timeChangeCnt, int *startFactor, int *endFactor)
{
    REC(Handle);
    put_ansi(serialNo, rec_str(r, "serialNo"));
    *startTime = rec_int(r, "startTime");
    *startmsec = rec_int(r, "startmsec");
    *endTime = rec_int(r, "endTime");
    *endmsec = rec_int(r, "endmsec");
    *fileType = rec_int(r, "fileType");
    *timeChangeCnt = rec_int(r, "timeChangeCnt");
    *startFactor = rec_int(r, "startFactor");
    *endFactor = rec_int(r, "endFactor");
    return 0;
}

int DllDXGetCommonInfo(int Handle, char *hardName, char *fileText, int *crcStatus)
{
    REC(Handle);
    put_ansi(hardName, rec_str(r, "hardName"));
    put_ansi(fileText, rec_str(r, "fileText"));
    *crcStatus = rec_int(r, "crcStatus");
    return 0;
}

int DllDXGetSampleDataInfo(int Handle, int *trigIdx, int *trigTime, int *trig_msec, int *interval,
                           int *dataNum, int *channelNum, int *alarmEventNum, int *alarmLevelNum)
{
    REC(Handle);
    *trigIdx = rec_int(r, "trigIdx");
    *trigTime = rec_int(r, "trigTime");
    *trig_msec = rec_int(r, "trig_msec");
    *interval = rec_int(r, "interval");
    *dataNum = rec_count(r, "data.0.min");
    *channelNum = count(r, "channel.%d.name");
    *alarmEventNum = count(r, "alarm.%d.chIdx");
    *alarmLevelNum = rec_int(r, "alarmLevelNum");
    return 0;
}

int DllDXGetChannelNumInfo(int Handle, int *totalNum, int *measChNum, int *mathChNum, int *extChNum)
{
    int i;
    REC(Handle);
    *totalNum = count(r, "channel.%d.name");
    *measChNum = *mathChNum = *extChNum = 0;
    for (i = 0; i < *totalNum; i++)
        switch (rec_int(r, "channel.%d.chType", i)) {
        case 1: (*mathChNum)++; break;
        case 2: (*extChNum)++; break;
        default: (*measChNum)++;
        }
    return 0;
}

int DllDXGetChannelInfo(int Handle, int chIdx, int *chType, char *name, char *tag, char *unit,
                        int *decPnt, double *min, double *max, int *color, int *yAxis, int *linScl,
                        int *logMin, int *logMax)
{
    REC(Handle);
    if (chIdx < 0 || chIdx >= count(r, "channel.%d.name"))
        return DX_NOCHANNEL;
    *chType = rec_int(r, "channel.%d.chType", chIdx);
    put_ansi(name, rec_str(r, "channel.%d.name", chIdx));
    put_ansi(tag, rec_str(r, "channel.%d.tag", chIdx));
    put_ansi(unit, rec_str(r, "channel.%d.unit", chIdx));
    *decPnt = rec_int(r, "channel.%d.decPnt", chIdx);
    *min = rec_dbl(r, "channel.%d.min", chIdx);
    *max = rec_dbl(r, "channel.%d.max", chIdx);
    *color = rec_int(r, "channel.%d.color", chIdx);
    *yAxis = rec_int(r, "channel.%d.yAxis", chIdx);
    *linScl = rec_int(r, "channel.%d.linScl", chIdx);
    *logMin = rec_int(r, "channel.%d.logMin", chIdx);
    *logMax = rec_int(r, "channel.%d.logMax", chIdx);
    return 0;
}

/* dataNum samples from readDataIdx on, minmax 0 the min list, 1 the max list; the time is the
 * first sample's. */
int DllDXGetShortData(int Handle, int chIdx, int readDataIdx, int minmax, int dataNum, short *data,
                      int *firstDataTime, int *firstDatamsec)
{
    const char *list = minmax ? "data.%d.max" : "data.%d.min";
    long long t;
    int i, n;
    REC(Handle);
    n = rec_count(r, list, chIdx);
    if (readDataIdx < 0 || readDataIdx >= n)
        return DX_NODATA;
    for (i = 0; i < dataNum && readDataIdx + i < n; i++)
        data[i] = (short)rec_item(r, readDataIdx + i, list, chIdx);
    t = rec_int(r, "startmsec") + (long long)readDataIdx * rec_int(r, "interval");
    *firstDataTime = rec_int(r, "startTime") + t / 1000;
    *firstDatamsec = t % 1000;
    return 0;
}

int DllDXGetGroupNumInfo(int Handle, int *groupNum, int *chNumPerGroup)
{
    REC(Handle);
    *groupNum = count(r, "group.%d.name");
    *chNumPerGroup = rec_int(r, "chNumPerGroup");
    return 0;
}

int DllDXGetGroupInfo(int Handle, int Index, char *name, int *channelNum, int *groupNo,
                      int *groupValidFlag)
{
    REC(Handle);
    if (Index < 0 || Index >= count(r, "group.%d.name"))
        return DX_NODATA;
    put_ansi(name, rec_str(r, "group.%d.name", Index));
    *channelNum = rec_count(r, "group.%d.chIdx", Index);
    *groupNo = rec_int(r, "group.%d.groupNo", Index);
    *groupValidFlag = rec_int(r, "group.%d.valid", Index);
    return 0;
}

/* chIdx is -1 past the group's channels. */
int DllDXGetGroupChInfo(int Handle, int groupIdx, int chIdxInGr, int *chIdx)
{
    REC(Handle);
    *chIdx = chIdxInGr >= 0 && chIdxInGr < rec_count(r, "group.%d.chIdx", groupIdx)
             ? rec_item(r, chIdxInGr, "group.%d.chIdx", groupIdx) : -1;
    return 0;
}

int DllDXGetBatchInfo(int Handle, int *startAction, int *stopAction, char *startUser,
                      char *stopUser, int *batchValidFlag)
{
    REC(Handle);
    *startAction = rec_int(r, "startAction");
    *stopAction = rec_int(r, "stopAction");
    put_ansi(startUser, rec_str(r, "startUser"));
    put_ansi(stopUser, rec_str(r, "stopUser"));
    *batchValidFlag = rec_int(r, "batchValidFlag");
    return 0;
}

int DllDXGetBatchNames(int Handle, char *batchName, int *lotNo, char *application,
                       char *supervisor, char *manager)
{
    REC(Handle);
    put_ansi(batchName, rec_str(r, "batchName"));
    *lotNo = rec_int(r, "lotNo");
    put_ansi(application, rec_str(r, "application"));
    put_ansi(supervisor, rec_str(r, "supervisor"));
    put_ansi(manager, rec_str(r, "manager"));
    return 0;
}

int DllDXGetBatchComment(int Handle, int Index, int *CmtTime, int *Cmtmsec, char *userName,
                         char *comment)
{
    REC(Handle);
    if (Index < 0 || Index >= count(r, "comment.%d.comment"))
        return DX_NODATA;
    *CmtTime = rec_int(r, "comment.%d.CmtTime", Index);
    *Cmtmsec = rec_int(r, "comment.%d.Cmtmsec", Index);
    put_ansi(userName, rec_str(r, "comment.%d.userName", Index));
    put_ansi(comment, rec_str(r, "comment.%d.comment", Index));
    return 0;
}

int DllDXGetMessageNum(int Handle, int *messageNum)
{
    REC(Handle);
    *messageNum = count(r, "message.%d.msgStr");
    return 0;
}

int DllDXGetMessage(int Handle, int Index, int *dataIdx, char *userName, int *msgNo, char *msgStr,
                    int *action, int *msgTime, int *msgmsec)
{
    REC(Handle);
    if (Index < 0 || Index >= count(r, "message.%d.msgStr"))
        return DX_NODATA;
    *dataIdx = rec_int(r, "message.%d.dataIdx", Index);
    put_ansi(userName, rec_str(r, "message.%d.userName", Index));
    *msgNo = rec_int(r, "message.%d.msgNo", Index);
    put_ansi(msgStr, rec_str(r, "message.%d.msgStr", Index));
    *action = rec_int(r, "message.%d.action", Index);
    *msgTime = rec_int(r, "message.%d.msgTime", Index);
    *msgmsec = rec_int(r, "message.%d.msgmsec", Index);
    return 0;
}

int DllDXGetAlarmEventData(int Handle, int Index, int *chIdx, int *level, int *alarmType,
                           int *startDataNo, int *startTime, int *startmsec, int *endDataNo,
                           int *endTime, int *endmsec)
{
    REC(Handle);
    if (Index < 0 || Index >= count(r, "alarm.%d.chIdx"))
        return DX_NODATA;
    *chIdx = rec_int(r, "alarm.%d.chIdx", Index);
    *level = rec_int(r, "alarm.%d.level", Index);
    *alarmType = rec_int(r, "alarm.%d.alarmType", Index);
    *startDataNo = rec_int(r, "alarm.%d.startDataNo", Index);
    *startTime = rec_int(r, "alarm.%d.startTime", Index);
    *startmsec = rec_int(r, "alarm.%d.startmsec", Index);
    *endDataNo = rec_int(r, "alarm.%d.endDataNo", Index);
    *endTime = rec_int(r, "alarm.%d.endTime", Index);
    *endmsec = rec_int(r, "alarm.%d.endmsec", Index);
    return 0;
}
