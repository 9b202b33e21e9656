/* Stand-in for the recorder maker's native library "DllCXFileAccess" (CX data files), which cannot
 * be had here. It exports only the functions the module DllCXFileAccess calls and answers from a
 * recording (see recording.h): counts are counted, data ranges are sliced from the lists.
 * Every function returns 0, or 1 (error) for a handle that is 0, closed or unknown; outputs are
 * then written as 0 or blank text. Opening a missing file gives 7 (open error) and handle 0.
 *
 * Keys read (N = index from 0; a list is comma-separated; times are seconds since 1970 UTC):
 *   cnct.serialNo, cnct.startTime, cnct.startmsec, cnct.endTime, cnct.endmsec, cnct.fileType,
 *   cnct.timeChangeCnt
 *   common.hardName, common.fileText, common.crcStatus
 *   sample.trigIdx, sample.trigTime, sample.trig_msec, sample.interval (ms), sample.alarmLevelNum
 *   data.time, data.msec: lists, one item per sample (dataNum = their count)
 *   channel.N.type (0 meas, 1 math, 2 ext, 3 ctrl), .dataType (0 short, 1 long), .name, .tag,
 *     .unit, .decPnt, .min, .max, .color, .yAxis, .linScl, .logMin, .logMax
 *   data.N.min, data.N.max, data.N.alarm: lists of raw values of channel N
 *   group.chNumPerGroup; group.N.name, .groupNo, .valid, .channels (list of channel indexes)
 *   batch.valid, batch.startAction, batch.stopAction, batch.startUser, batch.stopUser,
 *     batch.name, batch.lotNo, batch.application, batch.level.0 .. batch.level.2
 *   batch.comment.N.time, .msec, .user, .text
 *   message.N.time, .msec, .dataIdx, .user, .msgNo, .text, .action, .groupNo
 *   alarm.N.startTime, .startmsec, .startDataNo, .chIdx, .level, .type, .action, .endDataNo,
 *     .endTime, .endmsec, .ackDataNo, .ackTime, .ackmsec, .ackAction, .ackUserFlag
 *   ctrlmode.N.time, .msec, .dataNo, .progRun, .hold, .wait, .adv, .progExist, .loopNo, .run,
 *     .changeMode, .status, .tag, .comment, .remote
 *   tpv.N.onTime, .onmsec, .onDataNo, .offDataNo, .offTime, .offmsec, .type, .level, .loopNo,
 *     .kind (0 time, 1 PV)
 * A record counts while its first listed key (e.g. channel.N.name, alarm.N.startTime) is present.
 */
#include "recording.h"
#include <stddef.h>

#define OPEN_ERROR 7
#define RET(r) return (r) ? 0 : 1

/* Number of records whose key fmt (with one %d) is present, counting from 0. */
static int count(recording *r, const char *fmt)
{
    int n = 0;
    while (*rec_str(r, fmt, n))
        n++;
    return n;
}

int DllCXopenReadFile(const char *filename, int *handle)
{
    *handle = rec_open(filename);
    return *handle ? 0 : OPEN_ERROR;
}

void DllCXcloseReadFile(int *handle)
{
    rec_close(*handle);
    *handle = 0;
}

int DllCXGetCnctInfo(int h, char *serialNo, int *startTime, int *startmsec, int *endTime,
                     int *endmsec, int *fileType, int *timeChangeCnt)
{
    recording *r = rec_get(h);
    put_ansi(serialNo, rec_str(r, "cnct.serialNo"));
    *startTime = rec_int(r, "cnct.startTime");
    *startmsec = rec_int(r, "cnct.startmsec");
    *endTime = rec_int(r, "cnct.endTime");
    *endmsec = rec_int(r, "cnct.endmsec");
    *fileType = rec_int(r, "cnct.fileType");
    *timeChangeCnt = rec_int(r, "cnct.timeChangeCnt");
    RET(r);
}

int DllCXGetCommonInfo(int h, char *hardName, char *fileText, int *crcStatus)
{
    recording *r = rec_get(h);
    put_ansi(hardName, rec_str(r, "common.hardName"));
    put_ansi(fileText, rec_str(r, "common.fileText"));
    *crcStatus = rec_int(r, "common.crcStatus");
    RET(r);
}

int DllCXGetSampleDataInfo(int h, int *trigIdx, int *trigTime, int *trig_msec, int *interval,
                           int *dataNum, int *channelNum, int *alarmEventNum, int *alarmLevelNum)
{
    recording *r = rec_get(h);
    *trigIdx = rec_int(r, "sample.trigIdx");
    *trigTime = rec_int(r, "sample.trigTime");
    *trig_msec = rec_int(r, "sample.trig_msec");
    *interval = rec_int(r, "sample.interval");
    *dataNum = rec_count(r, "data.time");
    *channelNum = count(r, "channel.%d.name");
    *alarmEventNum = count(r, "alarm.%d.startTime");
    *alarmLevelNum = rec_int(r, "sample.alarmLevelNum");
    RET(r);
}

int DllCXGetCtrlEventNum(int h, int *ctrlModeNum, int *tpvEventNum)
{
    recording *r = rec_get(h);
    *ctrlModeNum = count(r, "ctrlmode.%d.time");
    *tpvEventNum = count(r, "tpv.%d.onTime");
    RET(r);
}

int DllCXGetChannelNumInfo(int h, int *totalNum, int *measChNum, int *mathChNum, int *extChNum,
                           int *ctrlChNum)
{
    recording *r = rec_get(h);
    int i, n[4] = {0, 0, 0, 0};
    *totalNum = count(r, "channel.%d.name");
    for (i = 0; i < *totalNum; i++) {
        int t = rec_int(r, "channel.%d.type", i);
        if (t >= 0 && t < 4)
            n[t]++;
    }
    *measChNum = n[0];
    *mathChNum = n[1];
    *extChNum = n[2];
    *ctrlChNum = n[3];
    RET(r);
}

int DllCXGetChannelInfo(int h, int chIdx, int *chType, int *dataType, char *name, char *tag,
                        char *unit, int *decPnt, double *min, double *max, int *color, int *yAxis,
                        int *linScl, int *logMin, int *logMax)
{
    recording *r = rec_get(h);
    if (chIdx < 0 || chIdx >= count(r, "channel.%d.name"))
        r = NULL;
    *chType = rec_int(r, "channel.%d.type", chIdx);
    *dataType = rec_int(r, "channel.%d.dataType", chIdx);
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
    RET(r);
}

int DllCXGetGroupNumInfo(int h, int *groupNum, int *chNumPerGroup)
{
    recording *r = rec_get(h);
    *groupNum = count(r, "group.%d.name");
    *chNumPerGroup = rec_int(r, "group.chNumPerGroup");
    RET(r);
}

int DllCXGetGroupInfo(int h, int index, char *name, int *channelNum, int *groupNo,
                      int *groupValidFlag)
{
    recording *r = rec_get(h);
    put_ansi(name, rec_str(r, "group.%d.name", index));
    *channelNum = rec_count(r, "group.%d.channels", index);
    *groupNo = rec_int(r, "group.%d.groupNo", index);
    *groupValidFlag = rec_int(r, "group.%d.valid", index);
    RET(r);
}

/* chIdx is -1 for a slot past the group's channels or a group that is not valid. */
int DllCXGetGroupChInfo(int h, int groupIdx, int chIdxInGr, int *chIdx)
{
    recording *r = rec_get(h);
    *chIdx = -1;
    if (rec_int(r, "group.%d.valid", groupIdx) && chIdxInGr >= 0 &&
        chIdxInGr < rec_count(r, "group.%d.channels", groupIdx))
        *chIdx = rec_item(r, chIdxInGr, "group.%d.channels", groupIdx);
    RET(r);
}

int DllCXGetBatchInfo(int h, int *startAction, int *stopAction, char *startUser, char *stopUser,
                      int *batchValidFlag)
{
    recording *r = rec_get(h);
    *startAction = rec_int(r, "batch.startAction");
    *stopAction = rec_int(r, "batch.stopAction");
    put_ansi(startUser, rec_str(r, "batch.startUser"));
    put_ansi(stopUser, rec_str(r, "batch.stopUser"));
    *batchValidFlag = rec_int(r, "batch.valid");
    RET(r);
}

int DllCXGetBatchNames(int h, char *batchName, int *lotNo, char *application)
{
    recording *r = rec_get(h);
    put_ansi(batchName, rec_str(r, "batch.name"));
    *lotNo = rec_int(r, "batch.lotNo");
    put_ansi(application, rec_str(r, "batch.application"));
    RET(r);
}

int DllCXGetBatchLevel(int h, int index, char *level)
{
    recording *r = rec_get(h);
    put_ansi(level, rec_str(r, "batch.level.%d", index));
    RET(r);
}

int DllCXGetBatchCommentNum(int h, int *num)
{
    recording *r = rec_get(h);
    *num = count(r, "batch.comment.%d.time");
    RET(r);
}

int DllCXGetBatchComment(int h, int index, int *cmtTime, int *cmtmsec, char *userName,
                         char *comment)
{
    recording *r = rec_get(h);
    *cmtTime = rec_int(r, "batch.comment.%d.time", index);
    *cmtmsec = rec_int(r, "batch.comment.%d.msec", index);
    put_ansi(userName, rec_str(r, "batch.comment.%d.user", index));
    put_ansi(comment, rec_str(r, "batch.comment.%d.text", index));
    RET(r);
}

int DllCXGetMessageNum(int h, int *messageNum)
{
    recording *r = rec_get(h);
    *messageNum = count(r, "message.%d.time");
    RET(r);
}

int DllCXGetMessage(int h, int index, int *dataIdx, char *userName, int *msgNo, char *msgStr,
                    int *action, int *groupNo, int *msgTime, int *msgmsec)
{
    recording *r = rec_get(h);
    *dataIdx = rec_int(r, "message.%d.dataIdx", index);
    put_ansi(userName, rec_str(r, "message.%d.user", index));
    *msgNo = rec_int(r, "message.%d.msgNo", index);
    put_ansi(msgStr, rec_str(r, "message.%d.text", index));
    *action = rec_int(r, "message.%d.action", index);
    *groupNo = rec_int(r, "message.%d.groupNo", index);
    *msgTime = rec_int(r, "message.%d.time", index);
    *msgmsec = rec_int(r, "message.%d.msec", index);
    RET(r);
}

/* Times of sample readDataIdx; values readDataIdx .. readDataIdx+dataNum-1 of the series. */
static int get_data(int h, int chIdx, int readDataIdx, int minmax, int dataNum, short *sdata,
                    int *ldata, int *firstDataTime, int *firstDatamsec)
{
    recording *r = rec_get(h);
    const char *series = minmax ? "data.%d.max" : "data.%d.min";
    int i;
    for (i = 0; i < dataNum; i++) {
        long long v = rec_item(r, readDataIdx + i, series, chIdx);
        if (sdata)
            sdata[i] = (short)v;
        else
            ldata[i] = (int)v;
    }
    *firstDataTime = rec_item(r, readDataIdx, "data.time");
    *firstDatamsec = rec_item(r, readDataIdx, "data.msec");
    RET(r);
}

int DllCXGetShortData(int h, int chIdx, int readDataIdx, int minmax, int dataNum, short *data,
                      int *firstDataTime, int *firstDatamsec)
{
    return get_data(h, chIdx, readDataIdx, minmax, dataNum, data, NULL, firstDataTime,
                    firstDatamsec);
}

int DllCXGetLongData(int h, int chIdx, int readDataIdx, int minmax, int dataNum, int *data,
                     int *firstDataTime, int *firstDatamsec)
{
    return get_data(h, chIdx, readDataIdx, minmax, dataNum, NULL, data, firstDataTime,
                    firstDatamsec);
}

int DllCXGetAlarmData(int h, int chIdx, int readDataIdx, int dataNum, unsigned char *alarmData)
{
    recording *r = rec_get(h);
    int i;
    for (i = 0; i < dataNum; i++)
        alarmData[i] = (unsigned char)rec_item(r, readDataIdx + i, "data.%d.alarm", chIdx);
    RET(r);
}

int DllCXGetAlarmEventData(int h, int index, int *chIdx, int *level, int *alarmType, int *action,
                           int *startDataNo, int *startTime, int *startmsec, int *endDataNo,
                           int *endTime, int *endmsec, int *ackDataNo, int *ackTime, int *ackmsec,
                           int *ackAction, int *ackUserFlag)
{
    recording *r = rec_get(h);
    *chIdx = rec_int(r, "alarm.%d.chIdx", index);
    *level = rec_int(r, "alarm.%d.level", index);
    *alarmType = rec_int(r, "alarm.%d.type", index);
    *action = rec_int(r, "alarm.%d.action", index);
    *startDataNo = rec_int(r, "alarm.%d.startDataNo", index);
    *startTime = rec_int(r, "alarm.%d.startTime", index);
    *startmsec = rec_int(r, "alarm.%d.startmsec", index);
    *endDataNo = rec_int(r, "alarm.%d.endDataNo", index);
    *endTime = rec_int(r, "alarm.%d.endTime", index);
    *endmsec = rec_int(r, "alarm.%d.endmsec", index);
    *ackDataNo = rec_int(r, "alarm.%d.ackDataNo", index);
    *ackTime = rec_int(r, "alarm.%d.ackTime", index);
    *ackmsec = rec_int(r, "alarm.%d.ackmsec", index);
    *ackAction = rec_int(r, "alarm.%d.ackAction", index);
    *ackUserFlag = rec_int(r, "alarm.%d.ackUserFlag", index);
    RET(r);
}

int DllCXGetCtrlModeInfo(int h, int index, int *dataNo, int *modeTime, int *modemsec,
                         int *progRun, int *hold, int *wait, int *adv, int *progExist,
                         int *loopNo, int *run, char *changeMode, char *status, char *tag,
                         char *comment, int *remote)
{
    recording *r = rec_get(h);
    *dataNo = rec_int(r, "ctrlmode.%d.dataNo", index);
    *modeTime = rec_int(r, "ctrlmode.%d.time", index);
    *modemsec = rec_int(r, "ctrlmode.%d.msec", index);
    *progRun = rec_int(r, "ctrlmode.%d.progRun", index);
    *hold = rec_int(r, "ctrlmode.%d.hold", index);
    *wait = rec_int(r, "ctrlmode.%d.wait", index);
    *adv = rec_int(r, "ctrlmode.%d.adv", index);
    *progExist = rec_int(r, "ctrlmode.%d.progExist", index);
    *loopNo = rec_int(r, "ctrlmode.%d.loopNo", index);
    *run = rec_int(r, "ctrlmode.%d.run", index);
    put_ansi(changeMode, rec_str(r, "ctrlmode.%d.changeMode", index));
    put_ansi(status, rec_str(r, "ctrlmode.%d.status", index));
    put_ansi(tag, rec_str(r, "ctrlmode.%d.tag", index));
    put_ansi(comment, rec_str(r, "ctrlmode.%d.comment", index));
    *remote = rec_int(r, "ctrlmode.%d.remote", index);
    RET(r);
}

int DllCXGetTPVEventInfo(int h, int index, int *onDataNo, int *onTime, int *onmsec,
                         int *offDataNo, int *offTime, int *offmsec, int *eventType, int *level,
                         int *loopNo, int *kind)
{
    recording *r = rec_get(h);
    *onDataNo = rec_int(r, "tpv.%d.onDataNo", index);
    *onTime = rec_int(r, "tpv.%d.onTime", index);
    *onmsec = rec_int(r, "tpv.%d.onmsec", index);
    *offDataNo = rec_int(r, "tpv.%d.offDataNo", index);
    *offTime = rec_int(r, "tpv.%d.offTime", index);
    *offmsec = rec_int(r, "tpv.%d.offmsec", index);
    *eventType = rec_int(r, "tpv.%d.type", index);
    *level = rec_int(r, "tpv.%d.level", index);
    *loopNo = rec_int(r, "tpv.%d.loopNo", index);
    *kind = rec_int(r, "tpv.%d.kind", index);
    RET(r);
}
