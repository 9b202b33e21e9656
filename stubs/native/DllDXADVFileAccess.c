/* Stand-in for the recorder maker's native library "DllDXADVFileAccess" (DXAdvanced display and
 * event files), built as libDllDXADVFileAccess.so. It answers the DllDXADV* calls of norviza's
 * DXADV readers from a recording (recording.h); it reads no real recorder file.
 *
 * Reuse under another prefix: a file DllXYZFileAccess.c holding
 *     #define PFX(n) DllXYZ##n
 *     #include "DllDXADVFileAccess.c"
 * builds libDllXYZFileAccess.so with the same functions named DllXYZ<Name>.
 *
 * Recording keys (i, j = record index from 0; lists are comma-separated; times are seconds since
 * 1970-01-01 UTC plus a msec key):
 *   serialNo startDataNo endDataNo startTime startmsec endTime endmsec fileType timeChangeCnt
 *   startFactor endFactor guid (hex bytes) fileNo
 *   hardName dstFlag timeZone tagChannel logDigit fileText langCode crcStatus
 *   trigIdx trigTime trig_msec interval alarmLevelNum chNumPerGroup
 *   channel.i.name .tag .unit .chType (0 meas, 1 math, 2 ext) .dataType .decPnt .min .max .color
 *     .yAxis .linScl .logMin .logMax            channels are counted by channel.i.name
 *   data.time, data.msec                        per-sample time lists; dataNum is their count
 *   data.i.min, data.i.max, data.i.alarm        raw per-sample lists of channel index i
 *   alarm.i.channelNo (channel index) .scanDataNo .alarmTime .alarmmsec .level .type .action
 *   message.i.dataIdx .userName .msgNo .msgStr .action .writeGroup .msgTime .msgmsec .actTime .actmsec
 *   group.i.name .groupNo .groupValidFlag .ch (list of channel indexes)
 *     group.i.j.show .min .max .minPos .maxPos .tripASw .tripBSw .tripA .tripB .color .yAxisShow .yAxis
 *   startAction stopAction startUser stopUser batchValidFlag batchName lotNo lotNoDigit
 *   batch.desc.i.title .text                    counted by batch.desc.i.title
 *   batch.comment.i.time .msec .userName .comment
 *   user.i.loginMode .signinAuth .userName .userID .password .pwdStatus .accountStatus .accountLevel
 *   log.i.logSerial .logTime .logmsec .factor .action .userName .actionInfo1 .actionInfo2
 *     .actionInfoString, log.i.sub.j (sub-entry text)
 *   sign.i.status .userName .comment .signTime .signmsec
 *   calib.i.true, calib.i.meas                  calibration points of channel index i (set 0)
 *   setting.i                                   setting-command lines for ExportSettingCommand
 */
#include "recording.h"
#include <stdio.h>
#include <string.h>
#include <time.h>

#ifndef PFX
#define PFX(n) DllDXADV##n
#endif

#define ERR_NONE 0
#define ERR_NODATA 3
#define ERR_NOCHANNEL 4
#define ERR_OPEN 7
#define ERR_WRITE 9

#define ERR_ERROR 1

/* A handle that is 0, closed or unknown reads as an empty recording: every output is written
 * (0 or blank text) and the call returns ERR_ERROR. */
#define GET(h) recording *r = rec_get(h)
#define DONE return r ? ERR_NONE : ERR_ERROR

/* Number of records fmt names, counted while its key (with the record index last) has a value. */
static int count1(recording *r, const char *fmt)
{
    int n = 0;
    while (*rec_str(r, fmt, n))
        n++;
    return n;
}

static int count2(recording *r, const char *fmt, int a)
{
    int n = 0;
    while (*rec_str(r, fmt, a, n))
        n++;
    return n;
}

static int channels(recording *r) { return count1(r, "channel.%d.name"); }
static int samples(recording *r) { return rec_count(r, "data.time"); }

int PFX(OpenReadFile)(const char *filename, int *handle)
{
    *handle = rec_open(filename);
    return *handle ? ERR_NONE : ERR_OPEN;
}

void PFX(CloseFile)(int *handle)
{
    rec_close(*handle);
    *handle = 0;
}

int PFX(GetCnctInfo)(int h, char *serialNo, int64_t *startDataNo, int64_t *endDataNo, int *startTime,
                     int *startmsec, int *endTime, int *endmsec, int *fileType, int *timeChangeCnt,
                     int *startFactor, int *endFactor, unsigned char *guid, int *fileNo)
{
    const char *g;
    int i;
    GET(h);
    put_ansi(serialNo, rec_str(r, "serialNo"));
    *startDataNo = rec_int(r, "startDataNo");
    *endDataNo = rec_int(r, "endDataNo");
    *startTime = (int)rec_int(r, "startTime");
    *startmsec = (int)rec_int(r, "startmsec");
    *endTime = (int)rec_int(r, "endTime");
    *endmsec = (int)rec_int(r, "endmsec");
    *fileType = (int)rec_int(r, "fileType");
    *timeChangeCnt = (int)rec_int(r, "timeChangeCnt");
    *startFactor = (int)rec_int(r, "startFactor");
    *endFactor = (int)rec_int(r, "endFactor");
    *fileNo = (int)rec_int(r, "fileNo");
    g = rec_str(r, "guid");
    for (i = 0; i < 16 && g[2 * i] && g[2 * i + 1]; i++) {
        unsigned int b = 0;
        sscanf(g + 2 * i, "%2x", &b);
        guid[i] = (unsigned char)b;
    }
    DONE;
}

int PFX(GetCommonInfo)(int h, char *hardName, int *dstFlag, int *timeZone, int *tagChannel,
                       int *logDigit, char *fileText, int *langCode, int *crcStatus)
{
    GET(h);
    put_ansi(hardName, rec_str(r, "hardName"));
    *dstFlag = (int)rec_int(r, "dstFlag");
    *timeZone = (int)rec_int(r, "timeZone");
    *tagChannel = (int)rec_int(r, "tagChannel");
    *logDigit = (int)rec_int(r, "logDigit");
    put_ansi(fileText, rec_str(r, "fileText"));
    *langCode = (int)rec_int(r, "langCode");
    *crcStatus = (int)rec_int(r, "crcStatus");
    DONE;
}

int PFX(GetSampleDataInfo)(int h, int *trigIdx, int *trigTime, int *trig_msec, int *interval,
                           int *dataNum, int *channelNum, int *alarmEventNum, int *alarmLevelNum)
{
    GET(h);
    *trigIdx = (int)rec_int(r, "trigIdx");
    *trigTime = (int)rec_int(r, "trigTime");
    *trig_msec = (int)rec_int(r, "trig_msec");
    *interval = (int)rec_int(r, "interval");
    *dataNum = samples(r);
    *channelNum = channels(r);
    *alarmEventNum = count1(r, "alarm.%d.channelNo");
    *alarmLevelNum = (int)rec_int(r, "alarmLevelNum");
    DONE;
}

/* Batch */
int PFX(GetBatchInfo)(int h, int *startAction, int *stopAction, char *startUser, char *stopUser,
                      int *batchValidFlag)
{
    GET(h);
    *startAction = (int)rec_int(r, "startAction");
    *stopAction = (int)rec_int(r, "stopAction");
    put_ansi(startUser, rec_str(r, "startUser"));
    put_ansi(stopUser, rec_str(r, "stopUser"));
    *batchValidFlag = (int)rec_int(r, "batchValidFlag");
    DONE;
}

int PFX(GetBatchNames)(int h, char *batchName, int *lotNo, int *lotNoDigit)
{
    GET(h);
    put_ansi(batchName, rec_str(r, "batchName"));
    *lotNo = (int)rec_int(r, "lotNo");
    *lotNoDigit = (int)rec_int(r, "lotNoDigit");
    DONE;
}

int PFX(GetBatchDescriptionNum)(int h)
{
    recording *r = rec_get(h);
    return r ? count1(r, "batch.desc.%d.title") : 0;
}

int PFX(GetBatchDescription)(int h, int index, char *title, char *text)
{
    GET(h);
    put_ansi(title, rec_str(r, "batch.desc.%d.title", index));
    put_ansi(text, rec_str(r, "batch.desc.%d.text", index));
    return index < count1(r, "batch.desc.%d.title") ? ERR_NONE : ERR_NODATA;
}

int PFX(GetBatchComment)(int h, int index, int *CmtTime, int *Cmtmsec, char *userName, char *comment)
{
    GET(h);
    *CmtTime = (int)rec_int(r, "batch.comment.%d.time", index);
    *Cmtmsec = (int)rec_int(r, "batch.comment.%d.msec", index);
    put_ansi(userName, rec_str(r, "batch.comment.%d.userName", index));
    put_ansi(comment, rec_str(r, "batch.comment.%d.comment", index));
    DONE;
}

/* Messages */
int PFX(GetMessageNum)(int h, int *messageNum)
{
    GET(h);
    *messageNum = count1(r, "message.%d.msgTime");
    DONE;
}

int PFX(GetMessage)(int h, int index, int *dataIdx, char *userName, int *msgNo, char *msgStr,
                    int *action, int64_t *writeGroup, int *msgTime, int *msgmsec, int *actTime,
                    int *actmsec)
{
    GET(h);
    *dataIdx = (int)rec_int(r, "message.%d.dataIdx", index);
    put_ansi(userName, rec_str(r, "message.%d.userName", index));
    *msgNo = (int)rec_int(r, "message.%d.msgNo", index);
    put_ansi(msgStr, rec_str(r, "message.%d.msgStr", index));
    *action = (int)rec_int(r, "message.%d.action", index);
    *writeGroup = rec_int(r, "message.%d.writeGroup", index);
    *msgTime = (int)rec_int(r, "message.%d.msgTime", index);
    *msgmsec = (int)rec_int(r, "message.%d.msgmsec", index);
    *actTime = (int)rec_int(r, "message.%d.actTime", index);
    *actmsec = (int)rec_int(r, "message.%d.actmsec", index);
    return index < count1(r, "message.%d.msgTime") ? ERR_NONE : ERR_NODATA;
}

/* Groups */
int PFX(GetGroupNumInfo)(int h, int *groupNum, int *chNumPerGroup)
{
    GET(h);
    *groupNum = count1(r, "group.%d.name");
    *chNumPerGroup = (int)rec_int(r, "chNumPerGroup");
    DONE;
}

int PFX(GetGroupInfo)(int h, int index, char *name, int *channelNum, int *groupNo, int *groupValidFlag)
{
    GET(h);
    put_ansi(name, rec_str(r, "group.%d.name", index));
    *channelNum = rec_count(r, "group.%d.ch", index);
    *groupNo = (int)rec_int(r, "group.%d.groupNo", index);
    *groupValidFlag = (int)rec_int(r, "group.%d.groupValidFlag", index);
    DONE;
}

/* chIdx is -1 for an empty slot and for every slot of an invalid group. */
int PFX(GetGroupChInfo)(int h, int groupIdx, int chIdxInGr, int *chIdx, int *show, double *min,
                        double *max, int *minPos, int *maxPos, int *tripASw, int *tripBSw,
                        double *tripA, double *tripB, int *color, int *yAxisShow, int *yAxis)
{
    int g = groupIdx, j = chIdxInGr;
    *chIdx = -1;
    GET(h);
    if (!rec_int(r, "group.%d.groupValidFlag", g) || j >= rec_count(r, "group.%d.ch", g))
        return ERR_NOCHANNEL;
    *chIdx = (int)rec_item(r, j, "group.%d.ch", g);
    *show = (int)rec_int(r, "group.%d.%d.show", g, j);
    *min = rec_dbl(r, "group.%d.%d.min", g, j);
    *max = rec_dbl(r, "group.%d.%d.max", g, j);
    *minPos = (int)rec_int(r, "group.%d.%d.minPos", g, j);
    *maxPos = (int)rec_int(r, "group.%d.%d.maxPos", g, j);
    *tripASw = (int)rec_int(r, "group.%d.%d.tripASw", g, j);
    *tripBSw = (int)rec_int(r, "group.%d.%d.tripBSw", g, j);
    *tripA = rec_dbl(r, "group.%d.%d.tripA", g, j);
    *tripB = rec_dbl(r, "group.%d.%d.tripB", g, j);
    *color = (int)rec_int(r, "group.%d.%d.color", g, j);
    *yAxisShow = (int)rec_int(r, "group.%d.%d.yAxisShow", g, j);
    *yAxis = (int)rec_int(r, "group.%d.%d.yAxis", g, j);
    DONE;
}

/* Channels: indexes run measured, then math, then extended, as the recording lists them. */
int PFX(GetChannelNumInfo)(int h, int *totalNum, int *measChNum, int *mathChNum, int *extChNum)
{
    int i, n;
    GET(h);
    *measChNum = *mathChNum = *extChNum = 0;
    n = channels(r);
    for (i = 0; i < n; i++) {
        long long t = rec_int(r, "channel.%d.chType", i);
        if (t == 1)
            (*mathChNum)++;
        else if (t == 2)
            (*extChNum)++;
        else
            (*measChNum)++;
    }
    *totalNum = n;
    DONE;
}

int PFX(GetChannelInfo)(int h, int chIdx, int *chType, int *dataType, char *name, char *tag,
                        char *unit, int *decPnt, double *min, double *max, int *color, int *yAxis,
                        int *linScl, int *logMin, int *logMax)
{
    GET(h);
    *chType = (int)rec_int(r, "channel.%d.chType", chIdx);
    *dataType = (int)rec_int(r, "channel.%d.dataType", chIdx);
    put_ansi(name, rec_str(r, "channel.%d.name", chIdx));
    put_ansi(tag, rec_str(r, "channel.%d.tag", chIdx));
    put_ansi(unit, rec_str(r, "channel.%d.unit", chIdx));
    *decPnt = (int)rec_int(r, "channel.%d.decPnt", chIdx);
    *min = rec_dbl(r, "channel.%d.min", chIdx);
    *max = rec_dbl(r, "channel.%d.max", chIdx);
    *color = (int)rec_int(r, "channel.%d.color", chIdx);
    *yAxis = (int)rec_int(r, "channel.%d.yAxis", chIdx);
    *linScl = (int)rec_int(r, "channel.%d.linScl", chIdx);
    *logMin = (int)rec_int(r, "channel.%d.logMin", chIdx);
    *logMax = (int)rec_int(r, "channel.%d.logMax", chIdx);
    return !r ? ERR_ERROR : chIdx >= 0 && chIdx < channels(r) ? ERR_NONE : ERR_NOCHANNEL;
}

/* Samples readDataIdx .. readDataIdx+dataNum-1 of a channel's min (0) or max (1) list; the time
 * outputs belong to sample readDataIdx. */
static int get_data(int h, int chIdx, int readDataIdx, int minmax, int dataNum, short *s, int *l,
                    int *firstDataTime, int *firstDatamsec)
{
    const char *key = minmax ? "data.%d.max" : "data.%d.min";
    int i;
    *firstDataTime = *firstDatamsec = 0;
    GET(h);
    if (chIdx < 0 || chIdx >= channels(r))
        return ERR_NOCHANNEL;
    if (readDataIdx < 0 || readDataIdx >= samples(r))
        return ERR_NODATA;
    if (dataNum > samples(r) - readDataIdx)
        dataNum = samples(r) - readDataIdx;
    for (i = 0; i < dataNum; i++) {
        long long v = rec_item(r, readDataIdx + i, key, chIdx);
        if (s)
            s[i] = (short)v;
        else
            l[i] = (int)v;
    }
    *firstDataTime = (int)rec_item(r, readDataIdx, "data.time");
    *firstDatamsec = (int)rec_item(r, readDataIdx, "data.msec");
    DONE;
}

int PFX(GetShortData)(int h, int chIdx, int readDataIdx, int minmax, int dataNum, short *data,
                      int *firstDataTime, int *firstDatamsec)
{
    return get_data(h, chIdx, readDataIdx, minmax, dataNum, data, NULL, firstDataTime, firstDatamsec);
}

int PFX(GetLongData)(int h, int chIdx, int readDataIdx, int minmax, int dataNum, int *data,
                     int *firstDataTime, int *firstDatamsec)
{
    return get_data(h, chIdx, readDataIdx, minmax, dataNum, NULL, data, firstDataTime, firstDatamsec);
}

int PFX(GetAlarmData)(int h, int chIdx, int readDataIdx, int dataNum, unsigned char *alarmData)
{
    int i;
    GET(h);
    if (chIdx < 0 || chIdx >= channels(r))
        return ERR_NOCHANNEL;
    for (i = 0; i < dataNum && readDataIdx + i < samples(r); i++)
        alarmData[i] = (unsigned char)rec_item(r, readDataIdx + i, "data.%d.alarm", chIdx);
    DONE;
}

int PFX(GetAlarmEventData)(int h, int index, int *channelNo, int *scanDataNo, int *alarmTime,
                           int *alarmmsec, int *level, int *alarmtype, int *action)
{
    GET(h);
    *channelNo = (int)rec_int(r, "alarm.%d.channelNo", index);
    *scanDataNo = (int)rec_int(r, "alarm.%d.scanDataNo", index);
    *alarmTime = (int)rec_int(r, "alarm.%d.alarmTime", index);
    *alarmmsec = (int)rec_int(r, "alarm.%d.alarmmsec", index);
    *level = (int)rec_int(r, "alarm.%d.level", index);
    *alarmtype = (int)rec_int(r, "alarm.%d.type", index);
    *action = (int)rec_int(r, "alarm.%d.action", index);
    return index < count1(r, "alarm.%d.channelNo") ? ERR_NONE : ERR_NODATA;
}

void PFX(toDateTime)(int t, int *pYear, int *pMonth, int *pDay, int *pHour, int *pMinute, int *pSecond)
{
    time_t tt = t;
    struct tm tm;
    gmtime_r(&tt, &tm);
    *pYear = tm.tm_year + 1900;
    *pMonth = tm.tm_mon + 1;
    *pDay = tm.tm_mday;
    *pHour = tm.tm_hour;
    *pMinute = tm.tm_min;
    *pSecond = tm.tm_sec;
}

/* Login users */
int PFX(GetLoginUserNum)(int h, int *num)
{
    GET(h);
    *num = count1(r, "user.%d.userName");
    DONE;
}

int PFX(GetLoginUserInfo)(int h, int index, int *loginMode, int *signinAuth, char *userName,
                          char *userID, char *password, int *pwdStatus, int *accountStatus,
                          int *accountLevel)
{
    GET(h);
    *loginMode = (int)rec_int(r, "user.%d.loginMode", index);
    *signinAuth = (int)rec_int(r, "user.%d.signinAuth", index);
    put_ansi(userName, rec_str(r, "user.%d.userName", index));
    put_ansi(userID, rec_str(r, "user.%d.userID", index));
    put_ansi(password, rec_str(r, "user.%d.password", index));
    *pwdStatus = (int)rec_int(r, "user.%d.pwdStatus", index);
    *accountStatus = (int)rec_int(r, "user.%d.accountStatus", index);
    *accountLevel = (int)rec_int(r, "user.%d.accountLevel", index);
    DONE;
}

/* Signatures */
int PFX(GetSignatureNum)(int h, int *num)
{
    GET(h);
    *num = count1(r, "sign.%d.signTime");
    DONE;
}

int PFX(GetSignatureInfo)(int h, int index, int *status, char *userName, char *comment, int *signTime,
                          int *signmsec)
{
    GET(h);
    *status = (int)rec_int(r, "sign.%d.status", index);
    put_ansi(userName, rec_str(r, "sign.%d.userName", index));
    put_ansi(comment, rec_str(r, "sign.%d.comment", index));
    *signTime = (int)rec_int(r, "sign.%d.signTime", index);
    *signmsec = (int)rec_int(r, "sign.%d.signmsec", index);
    DONE;
}

/* Log */
int PFX(GetLogNum)(int h, int *num)
{
    GET(h);
    *num = count1(r, "log.%d.logTime");
    DONE;
}

int PFX(GetLogInfo)(int h, int index, int *logSerial, int *logTime, int *logmsec, int *factor,
                    int *action, char *userName, int *actionInfo1, int *actionInfo2,
                    char *actionInfoString, int *subLogNum)
{
    GET(h);
    *logSerial = (int)rec_int(r, "log.%d.logSerial", index);
    *logTime = (int)rec_int(r, "log.%d.logTime", index);
    *logmsec = (int)rec_int(r, "log.%d.logmsec", index);
    *factor = (int)rec_int(r, "log.%d.factor", index);
    *action = (int)rec_int(r, "log.%d.action", index);
    put_ansi(userName, rec_str(r, "log.%d.userName", index));
    *actionInfo1 = (int)rec_int(r, "log.%d.actionInfo1", index);
    *actionInfo2 = (int)rec_int(r, "log.%d.actionInfo2", index);
    put_ansi(actionInfoString, rec_str(r, "log.%d.actionInfoString", index));
    *subLogNum = count2(r, "log.%d.sub.%d", index);
    DONE;
}

int PFX(GetSubLogInfo)(int h, int index, int subIndex, int *logSerial, char *subLogString)
{
    GET(h);
    *logSerial = (int)rec_int(r, "log.%d.logSerial", index);
    put_ansi(subLogString, rec_str(r, "log.%d.sub.%d", index, subIndex));
    DONE;
}

/* Calibration: the point count of a channel's calibration set (only set 0 is recorded), and one
 * point's true and measured raw values. */
int PFX(GetchannelCalibinfo)(int h, short chIdx, short ccSet)
{
    recording *r = rec_get(h);
    return r && ccSet == 0 ? rec_count(r, "calib.%d.true", chIdx) : 0;
}

int PFX(GetChannelCalibValue)(int h, int chIdx, int ptIdx, int *calibValue, int *measValue)
{
    GET(h);
    *calibValue = (int)rec_item(r, ptIdx, "calib.%d.true", chIdx);
    *measValue = (int)rec_item(r, ptIdx, "calib.%d.meas", chIdx);
    return ptIdx < rec_count(r, "calib.%d.true", chIdx) ? ERR_NONE : ERR_NODATA;
}

/* Writes the setting-command lines to the file filename names (trailing spaces of the buffer
 * dropped). */
int PFX(ExportSettingCommand)(int h, const char *filename)
{
    char path[1024];
    size_t n;
    FILE *f;
    int i, lines;
    GET(h);
    if (!r)
        return ERR_ERROR;
    n = strlen(filename);
    if (n >= sizeof path)
        n = sizeof path - 1;
    memcpy(path, filename, n);
    while (n > 0 && path[n - 1] == ' ')
        n--;
    path[n] = 0;
    if (!(f = fopen(path, "w")))
        return ERR_WRITE;
    lines = count1(r, "setting.%d");
    for (i = 0; i < lines; i++)
        fprintf(f, "%s\r\n", rec_str(r, "setting.%d", i));
    fclose(f);
    DONE;
}
