/* Stand-in for the recorder maker's native library "DllDXPFileAccess" (DXP display and event
 * files), exporting only the DllDXP* functions norviza's DllDXPFileAccess module calls. It answers
 * from a recording (see recording.h): return 0 = no error, 1 = error (bad handle), 3 = no data
 * (index out of range), 7 = open error (file cannot be read). Text outputs are Ansi ByVal String
 * buffers (put_ansi).
 *
 * Keys read (N counts from 0; a list is comma-separated; times are seconds since 1970-01-01 UTC):
 *   fileType (1 event, 2 display), serialNo, startTime, startmsec, endTime, endmsec,
 *   timeChangeCnt, startFactor, endFactor, hardName, fileText, crcStatus, userFlag,
 *   trigIdx, trigTime, trig_msec, interval (ms), alarmLevelNum,
 *   startAction, stopAction, startUser, stopUser,
 *   channel.N.{chType (0 meas, 1 math), name, tag, unit, decPnt, min, max, color, yAxis, linScl,
 *     logMin, logMax}, data.N.min, data.N.max (raw integer lists; the time of sample i is
 *     startTime/startmsec + i * interval),
 *   chNumPerGroup, group.N.{name, valid, channels (list of channel indexes)},
 *   alarm.N.{chIdx, level, alarmType, startDataNo, startTime, startmsec, endDataNo, endTime,
 *     endmsec, ackDataNo, ackTime, ackmsec, ackUserFlag, ackUser} (a part not recorded: -1),
 *   message.N.{dataIdx, msgNo, action, msgStr, userName, msgTime, msgmsec},
 *   batchFlag, batchName, lotNo, application, supervisor, manager,
 *   comment.N.{CmtTime, Cmtmsec, userName, comment},
 *   opelog.N.{logNo, logSerial, configSerial, dataNo, logTime, logmsec, inputType, action, userName},
 *   sign.L.{status (-1 unsigned, 0 pass, 1 fail), hardFlag, userName, comment, signTime, signmsec}
 *     for levels L = 1..3 (a level not recorded is unsigned),
 *   user.N.{userName, userID, password}.
 * Counts are counted: channels by channel.N.name, groups by group.N.name, alarms by
 * alarm.N.alarmType, messages by message.N.msgTime, comments by comment.N.comment, log entries by
 * opelog.N.logTime, users by user.N.userName; samples are the items of data.0.min. */
#include "recording.h"

#define R_OK 0
#define R_ERROR 1
#define R_NODATA 3
#define R_OPEN 7

#define GET(h) \
    recording *r = rec_get(h); \
    if (!r) \
        return R_ERROR

/* Number of consecutive records N whose key fmt (with N) is present. */
static int count(recording *r, const char *fmt)
{
    int n = 0;
    while (*rec_str(r, fmt, n))
        n++;
    return n;
}

/* A record part that the file may lack: -1 when absent. */
static int part(recording *r, const char *fmt, int i)
{
    return *rec_str(r, fmt, i) ? (int)rec_int(r, fmt, i) : -1;
}

int DllDXPopenReadFile(const char *filename, int *fileType, int *handle)
{
    int h = rec_open(filename);
    *handle = h;
    if (!h)
        return R_OPEN;
    *fileType = (int)rec_int(rec_get(h), "fileType");
    return R_OK;
}

void DllDXPcloseReadFile(int handle)
{
    rec_close(handle);
}

int DllDXPGetCnctInfo(int h, char *serialNo, int *fileType, int *startTime, int *startmsec,
                      int *endTime, int *endmsec, int *timeChangeCnt, int *startFactor, int *endFactor)
{
    GET(h);
    put_ansi(serialNo, rec_str(r, "serialNo"));
    *fileType = (int)rec_int(r, "fileType");
    *startTime = (int)rec_int(r, "startTime");
    *startmsec = (int)rec_int(r, "startmsec");
    *endTime = (int)rec_int(r, "endTime");
    *endmsec = (int)rec_int(r, "endmsec");
    *timeChangeCnt = (int)rec_int(r, "timeChangeCnt");
    *startFactor = (int)rec_int(r, "startFactor");
    *endFactor = (int)rec_int(r, "endFactor");
    return R_OK;
}

int DllDXPGetCommonInfo(int h, char *hardName, char *fileText, int *crcStatus, int *userFlag)
{
    GET(h);
    put_ansi(hardName, rec_str(r, "hardName"));
    put_ansi(fileText, rec_str(r, "fileText"));
    *crcStatus = (int)rec_int(r, "crcStatus");
    *userFlag = (int)rec_int(r, "userFlag");
    return R_OK;
}

int DllDXPGetSampleDataInfo(int h, int *trigIdx, int *trigTime, int *trig_msec, int *interval,
                            int *dataNum, int *alarmNum, int *alarmLevelNum)
{
    GET(h);
    *trigIdx = (int)rec_int(r, "trigIdx");
    *trigTime = (int)rec_int(r, "trigTime");
    *trig_msec = (int)rec_int(r, "trig_msec");
    *interval = (int)rec_int(r, "interval");
    *dataNum = rec_count(r, "data.0.min");
    *alarmNum = count(r, "alarm.%d.alarmType");
    *alarmLevelNum = (int)rec_int(r, "alarmLevelNum");
    return R_OK;
}

int DllDXPGetUserActionInfo(int h, int *startAction, int *stopAction, char *startUser, char *stopUser)
{
    GET(h);
    *startAction = (int)rec_int(r, "startAction");
    *stopAction = (int)rec_int(r, "stopAction");
    put_ansi(startUser, rec_str(r, "startUser"));
    put_ansi(stopUser, rec_str(r, "stopUser"));
    return R_OK;
}

int DllDXPGetChannelNumInfo(int h, int *totalNum, int *measChNum, int *mathChNum)
{
    int i, n;
    GET(h);
    n = count(r, "channel.%d.name");
    *totalNum = n;
    *measChNum = 0;
    *mathChNum = 0;
    for (i = 0; i < n; i++)
        if (rec_int(r, "channel.%d.chType", i) == 1)
            ++*mathChNum;
        else
            ++*measChNum;
    return R_OK;
}

int DllDXPGetChannelInfo(int h, int ch, int *chType, char *name, char *tag, char *unit, int *decPnt,
                         double *min, double *max, int *color, int *yAxis, int *linScl,
                         int *logMin, int *logMax)
{
    GET(h);
    if (ch < 0 || ch >= count(r, "channel.%d.name"))
        return R_NODATA;
    *chType = (int)rec_int(r, "channel.%d.chType", ch);
    put_ansi(name, rec_str(r, "channel.%d.name", ch));
    put_ansi(tag, rec_str(r, "channel.%d.tag", ch));
    put_ansi(unit, rec_str(r, "channel.%d.unit", ch));
    *decPnt = (int)rec_int(r, "channel.%d.decPnt", ch);
    *min = rec_dbl(r, "channel.%d.min", ch);
    *max = rec_dbl(r, "channel.%d.max", ch);
    *color = (int)rec_int(r, "channel.%d.color", ch);
    *yAxis = (int)rec_int(r, "channel.%d.yAxis", ch);
    *linScl = (int)rec_int(r, "channel.%d.linScl", ch);
    *logMin = (int)rec_int(r, "channel.%d.logMin", ch);
    *logMax = (int)rec_int(r, "channel.%d.logMax", ch);
    return R_OK;
}

int DllDXPGetGroupNumInfo(int h, int *groupNum, int *chNumPerGroup)
{
    GET(h);
    *groupNum = count(r, "group.%d.name");
    *chNumPerGroup = (int)rec_int(r, "chNumPerGroup");
    return R_OK;
}

int DllDXPGetGroupInfo(int h, int index, char *name, int *channelNum, int *groupValidFlag)
{
    GET(h);
    if (index < 0 || index >= count(r, "group.%d.name"))
        return R_NODATA;
    put_ansi(name, rec_str(r, "group.%d.name", index));
    *channelNum = rec_count(r, "group.%d.channels", index);
    *groupValidFlag = (int)rec_int(r, "group.%d.valid", index);
    return R_OK;
}

int DllDXPGetGroupChInfo(int h, int groupIdx, int chIdxInGr, int *chIdx)
{
    GET(h);
    if (chIdxInGr < 0 || chIdxInGr >= rec_count(r, "group.%d.channels", groupIdx)) {
        *chIdx = -1;
        return R_NODATA;
    }
    *chIdx = (int)rec_item(r, chIdxInGr, "group.%d.channels", groupIdx);
    return R_OK;
}

/* dataNum samples from readDataIdx of the min (0) or max (1) list of a channel, and the time of
 * the first of them. */
int DllDXPGetData(int h, int ch, int readDataIdx, int minmax, int dataNum, int *data,
                  int *firstDataTime, int *firstDatamsec)
{
    const char *key = minmax ? "data.%d.max" : "data.%d.min";
    int i, n;
    long long ms;
    GET(h);
    n = rec_count(r, key, ch);
    if (readDataIdx < 0 || readDataIdx >= n)
        return R_NODATA;
    for (i = 0; i < dataNum && readDataIdx + i < n; i++)
        data[i] = (int)rec_item(r, readDataIdx + i, key, ch);
    ms = rec_int(r, "startmsec") + (long long)readDataIdx * rec_int(r, "interval");
    *firstDataTime = (int)(rec_int(r, "startTime") + ms / 1000);
    *firstDatamsec = (int)(ms % 1000);
    return R_OK;
}

int DllDXPGetAlarmInfo(int h, int index, int *chIdx, int *level, int *alarmType,
                       int *startDataNo, int *startTime, int *startmsec,
                       int *endDataNo, int *endTime, int *endmsec,
                       int *ackDataNo, int *ackTime, int *ackmsec, int *ackUserFlag, char *ackUser)
{
    GET(h);
    if (index < 0 || index >= count(r, "alarm.%d.alarmType"))
        return R_NODATA;
    *chIdx = (int)rec_int(r, "alarm.%d.chIdx", index);
    *level = (int)rec_int(r, "alarm.%d.level", index);
    *alarmType = (int)rec_int(r, "alarm.%d.alarmType", index);
    *startDataNo = part(r, "alarm.%d.startDataNo", index);
    *startTime = (int)rec_int(r, "alarm.%d.startTime", index);
    *startmsec = (int)rec_int(r, "alarm.%d.startmsec", index);
    *endDataNo = part(r, "alarm.%d.endDataNo", index);
    *endTime = (int)rec_int(r, "alarm.%d.endTime", index);
    *endmsec = (int)rec_int(r, "alarm.%d.endmsec", index);
    *ackDataNo = part(r, "alarm.%d.ackDataNo", index);
    *ackTime = (int)rec_int(r, "alarm.%d.ackTime", index);
    *ackmsec = (int)rec_int(r, "alarm.%d.ackmsec", index);
    *ackUserFlag = (int)rec_int(r, "alarm.%d.ackUserFlag", index);
    put_ansi(ackUser, rec_str(r, "alarm.%d.ackUser", index));
    return R_OK;
}

int DllDXPGetMessageNum(int h, int *messageNum)
{
    GET(h);
    *messageNum = count(r, "message.%d.msgTime");
    return R_OK;
}

int DllDXPGetMessage(int h, int index, int *dataIdx, int *msgNo, int *action, char *msgStr,
                     char *userName, int *msgTime, int *msgmsec)
{
    GET(h);
    if (index < 0 || index >= count(r, "message.%d.msgTime"))
        return R_NODATA;
    *dataIdx = (int)rec_int(r, "message.%d.dataIdx", index);
    *msgNo = (int)rec_int(r, "message.%d.msgNo", index);
    *action = (int)rec_int(r, "message.%d.action", index);
    put_ansi(msgStr, rec_str(r, "message.%d.msgStr", index));
    put_ansi(userName, rec_str(r, "message.%d.userName", index));
    *msgTime = (int)rec_int(r, "message.%d.msgTime", index);
    *msgmsec = (int)rec_int(r, "message.%d.msgmsec", index);
    return R_OK;
}

int DllDXPGetBatchInfo(int h, int *batchFlag, char *batchName, int *lotNo, char *application,
                       char *supervisor, char *manager, int *commentNum)
{
    GET(h);
    *batchFlag = (int)rec_int(r, "batchFlag");
    put_ansi(batchName, rec_str(r, "batchName"));
    *lotNo = (int)rec_int(r, "lotNo");
    put_ansi(application, rec_str(r, "application"));
    put_ansi(supervisor, rec_str(r, "supervisor"));
    put_ansi(manager, rec_str(r, "manager"));
    *commentNum = count(r, "comment.%d.comment");
    return R_OK;
}

int DllDXPGetBatchComment(int h, int index, int *CmtTime, int *Cmtmsec, char *userName, char *comment)
{
    GET(h);
    if (index < 0 || index >= count(r, "comment.%d.comment"))
        return R_NODATA;
    *CmtTime = (int)rec_int(r, "comment.%d.CmtTime", index);
    *Cmtmsec = (int)rec_int(r, "comment.%d.Cmtmsec", index);
    put_ansi(userName, rec_str(r, "comment.%d.userName", index));
    put_ansi(comment, rec_str(r, "comment.%d.comment", index));
    return R_OK;
}

int DllDXPGetOpeLogNum(int h, int *num)
{
    GET(h);
    *num = count(r, "opelog.%d.logTime");
    return R_OK;
}

int DllDXPGetOpeLogInfo(int h, int index, int *logNo, int *logSerial, int *configSerial, int *dataNo,
                        int *logTime, int *logmsec, int *inputType, int *action, char *userName)
{
    GET(h);
    if (index < 0 || index >= count(r, "opelog.%d.logTime"))
        return R_NODATA;
    *logNo = (int)rec_int(r, "opelog.%d.logNo", index);
    *logSerial = (int)rec_int(r, "opelog.%d.logSerial", index);
    *configSerial = (int)rec_int(r, "opelog.%d.configSerial", index);
    *dataNo = (int)rec_int(r, "opelog.%d.dataNo", index);
    *logTime = (int)rec_int(r, "opelog.%d.logTime", index);
    *logmsec = (int)rec_int(r, "opelog.%d.logmsec", index);
    *inputType = (int)rec_int(r, "opelog.%d.inputType", index);
    *action = (int)rec_int(r, "opelog.%d.action", index);
    put_ansi(userName, rec_str(r, "opelog.%d.userName", index));
    return R_OK;
}

int DllDXPGetSignatureInfo(int h, int level, int *status, int *hardFlag, char *userName, char *comment,
                           int *signTime, int *signmsec)
{
    GET(h);
    if (!*rec_str(r, "sign.%d.status", level)) {
        *status = -1;
        return R_NODATA;
    }
    *status = (int)rec_int(r, "sign.%d.status", level);
    *hardFlag = (int)rec_int(r, "sign.%d.hardFlag", level);
    put_ansi(userName, rec_str(r, "sign.%d.userName", level));
    put_ansi(comment, rec_str(r, "sign.%d.comment", level));
    *signTime = (int)rec_int(r, "sign.%d.signTime", level);
    *signmsec = (int)rec_int(r, "sign.%d.signmsec", level);
    return R_OK;
}

int DllDXPGetLoginUserNum(int h, int *num)
{
    GET(h);
    *num = count(r, "user.%d.userName");
    return R_OK;
}

int DllDXPGetLoginUserInfo(int h, int index, char *userName, char *userID, char *password)
{
    GET(h);
    if (index < 0 || index >= count(r, "user.%d.userName"))
        return R_NODATA;
    put_ansi(userName, rec_str(r, "user.%d.userName", index));
    put_ansi(userID, rec_str(r, "user.%d.userID", index));
    put_ansi(password, rec_str(r, "user.%d.password", index));
    return R_OK;
}
