/* Stand-in for the recorder maker's native GX file-access library (DllGXFileAccess), for the GX
 * readers of norviza (DllGXFileAccess.vb, DLLGXFileAccessFkt*.vb). It answers from a recording
 * (see recording.h) instead of a GX data file. Only the functions the readers call are exported.
 *
 * Conventions: every function returns 0 on success, 1 when the file cannot be opened, 5 for a
 * handle that is not open (outputs then 0 or empty text), 6 for an index out of range. Times are
 * seconds since 1970-01-01 UTC plus a separate msec key. Text outputs are UTF-16 buffers of the
 * documented size + 1 units, NUL-terminated. The path arrives as the platform's char*.
 *
 * Keys read (N = index from 0, M = sub index; a missing key reads as 0 or empty text):
 *   fileSerial fileType(1 display, 2 event) recordGuid fileGuid(lists of 16 bytes) hardwareID
 *   timeChangeFlag startSerial endSerial startTimeSec startTimeMsec endTimeSec endTimeMsec
 *   startFactor endFactor
 *   modeCode fileHeader scanInterval(ms) dstFlag timeZone logDigit crcStatus trigIdx trigTimeSec
 *   trigTimeMsec
 *   startAction stopAction startUser stopUser processType
 *   batch.used batch.name batch.lotNo batch.lotNoDigit
 *   batchComment.N.{timeSec,timeMsec,user,comment}   batchText.N.{title,text}
 *   group.N.{valid,no,name,channels(list of channel indexes)}
 *   channel.N.{type,dataType,deciPos,scaleFmt,linearMin,linearMax,logMin,logMax,color,name,tagNo,
 *              tagComment,unit,low,high,calibMode,calibInput(list),calibOutput(list)}
 *   data.N, alarmdata.N, status.N: lists of raw values, one per sample (event file); on a display
 *              file data.N.min/.max, alarmdata.N.min/.max, status.N.min/.max (two values a sample)
 *   alarm.N.{serial,chIdx,status,level,type,dataIndex,timeSec,timeMsec}
 *   message.N.{no,serial,dataIndex,action,groupID,actTimeSec,actTimeMsec,dataTimeSec,
 *              dataTimeMsec,user,text}
 *   log.N.{serial,timeSec,timeMsec,factor,action,user}   log.N.sub.M (sub-log texts)
 *   sign.N.{status,user,comment,timeSec,timeMsec}
 *   user.N.{loginMode,signinAuth,name,accountSts,accountLevel,id,password,pwdStatus}
 *   image.N.no (counted only)
 * Counts are counted: channels, groups, alarms, ... by their name/first key, the measuring, math
 * and communication channels by channel.N.type (1, 2, 3), dataNum by the list of channel 0.
 */
#include "recording.h"
#include <string.h>

#define OK 0
#define ERR_OPEN 1
#define ERR_NOTREADY 5
#define ERR_INDEX 6

typedef struct {
    int32_t low;
    int32_t high;
} T64;

/* A closed or unknown handle gives r = NULL: the function still runs, every key then reads as 0
 * or empty text, so its outputs are cleared, and RET returns ERR_NOTREADY. */
#define REC(h) recording *r = rec_get(h)
#define CHECK(idx, n)            \
    if (r && ((idx) < 0 || (idx) >= (n))) \
        return ERR_INDEX;
#define RET(r) return (r) ? OK : ERR_NOTREADY

static void put64(T64 *t, long long v)
{
    t->low = (int32_t)v;
    t->high = (int32_t)(v >> 32);
}

/* Number of entries prefix.N.field, counted from N = 0 up to the first missing one. */
static int count(recording *r, const char *prefix, const char *field)
{
    int n = 0;
    while (*rec_str(r, "%s.%d.%s", prefix, n, field))
        n++;
    return n;
}

static int display(recording *r)
{
    return rec_int(r, "fileType") == 1;
}

static int channels(recording *r)
{
    return count(r, "channel", "name");
}

static int channels_of_type(recording *r, int type)
{
    int i, n = 0;
    for (i = 0; i < channels(r); i++)
        n += rec_int(r, "channel.%d.type", i) == type;
    return n;
}

/* Samples of a channel's list kind ("data", "alarmdata", "status"). */
static int samples(recording *r, const char *kind, int ch)
{
    return display(r) ? rec_count(r, "%s.%d.min", kind, ch) : rec_count(r, "%s.%d", kind, ch);
}

/* Entries begin.. of a channel's list, at most num, into int32 (size 4) or byte (size 1) values:
 * one value an entry on an event file, min and max on a display file. */
static int values(int h, const char *kind, int ch, int begin, int num, void *out, int size, int *realNum)
{
    int i, k, n, per;
    REC(h);
    CHECK(ch, channels(r));
    per = display(r) ? 2 : 1;
    n = samples(r, kind, ch) - begin;
    if (n > num)
        n = num;
    if (begin < 0 || n < 0)
        n = 0;
    for (i = 0; i < n; i++)
        for (k = 0; k < per; k++) {
            long long v = per == 1 ? rec_item(r, begin + i, "%s.%d", kind, ch)
                                   : rec_item(r, begin + i, k ? "%s.%d.max" : "%s.%d.min", kind, ch);
            if (size == 1)
                ((uint8_t *)out)[i * per + k] = (uint8_t)v;
            else
                ((int32_t *)out)[i * per + k] = (int32_t)v;
        }
    *realNum = n;
    RET(r);
}

int DllGXFAOpenFile(const char *path, int *handle)
{
    *handle = rec_open(path);
    return *handle ? OK : ERR_OPEN;
}

void DllGXFACloseFile(int *handle)
{
    if (handle)
        rec_close(*handle);
}

int DllGXFAGetCommonInfo(int h, uint16_t *modeCode, uint16_t *fileHeader, int *dataNum, int *scanInterval,
                         int *dstFlag, int *gxTimeZone, int *logDigit, int *crcStatus, int *trigIdx,
                         T64 *trigTimeSec, int *trigTimeMsec)
{
    REC(h);
    put_u16(modeCode, 25, rec_str(r, "modeCode"));
    put_u16(fileHeader, 257, rec_str(r, "fileHeader"));
    *dataNum = channels(r) ? samples(r, "data", 0) : 0;
    *scanInterval = rec_int(r, "scanInterval");
    *dstFlag = rec_int(r, "dstFlag");
    *gxTimeZone = rec_int(r, "timeZone");
    *logDigit = rec_int(r, "logDigit");
    *crcStatus = rec_int(r, "crcStatus");
    *trigIdx = rec_int(r, "trigIdx");
    put64(trigTimeSec, rec_int(r, "trigTimeSec"));
    *trigTimeMsec = rec_int(r, "trigTimeMsec");
    RET(r);
}

int DllGXFAGetConnectInfo(int h, int *fileSerial, int *fileType, uint8_t *recordGuid, uint8_t *fileGuid,
                          uint16_t *hardwareID, int *timeChangeFlag, T64 *startSerial, T64 *endSerial,
                          T64 *startTimeSec, int *startTimeMsec, T64 *endTimeSec, int *endTimeMsec,
                          int *startFactor, int *endFactor)
{
    int i;
    REC(h);
    *fileSerial = rec_int(r, "fileSerial");
    *fileType = rec_int(r, "fileType");
    for (i = 0; i < 16; i++) {
        recordGuid[i] = (uint8_t)rec_item(r, i, "recordGuid");
        fileGuid[i] = (uint8_t)rec_item(r, i, "fileGuid");
    }
    put_u16(hardwareID, 41, rec_str(r, "hardwareID"));
    *timeChangeFlag = rec_int(r, "timeChangeFlag");
    put64(startSerial, rec_int(r, "startSerial"));
    put64(endSerial, rec_int(r, "endSerial"));
    put64(startTimeSec, rec_int(r, "startTimeSec"));
    *startTimeMsec = rec_int(r, "startTimeMsec");
    put64(endTimeSec, rec_int(r, "endTimeSec"));
    *endTimeMsec = rec_int(r, "endTimeMsec");
    *startFactor = rec_int(r, "startFactor");
    *endFactor = rec_int(r, "endFactor");
    RET(r);
}

int DllGXFAGetUserActionInfo(int h, int *startAction, int *stopAction, uint16_t *startUser, uint16_t *stopUser)
{
    REC(h);
    *startAction = rec_int(r, "startAction");
    *stopAction = rec_int(r, "stopAction");
    put_u16(startUser, 33, rec_str(r, "startUser"));
    put_u16(stopUser, 33, rec_str(r, "stopUser"));
    RET(r);
}

int DllGXFAGetBatchInfo(int h, int *usedFlag, uint16_t *batchName, int *lotNo, int *lotNoDigit)
{
    REC(h);
    *usedFlag = rec_int(r, "batch.used");
    put_u16(batchName, 49, rec_str(r, "batch.name"));
    *lotNo = rec_int(r, "batch.lotNo");
    *lotNoDigit = rec_int(r, "batch.lotNoDigit");
    RET(r);
}

int DllGXFAGetBatchCommentNum(int h, int *num)
{
    REC(h);
    *num = count(r, "batchComment", "comment");
    RET(r);
}

int DllGXFAGetBatchComment(int h, int index, T64 *sec, int *msec, uint16_t *user, uint16_t *comment)
{
    REC(h);
    CHECK(index, count(r, "batchComment", "comment"));
    put64(sec, rec_int(r, "batchComment.%d.timeSec", index));
    *msec = rec_int(r, "batchComment.%d.timeMsec", index);
    put_u16(user, 33, rec_str(r, "batchComment.%d.user", index));
    put_u16(comment, 57, rec_str(r, "batchComment.%d.comment", index));
    RET(r);
}

int DllGXFAGetBatchTextNum(int h, int *num)
{
    REC(h);
    *num = count(r, "batchText", "title");
    RET(r);
}

int DllGXFAGetBatchText(int h, int index, uint16_t *title, uint16_t *text)
{
    REC(h);
    CHECK(index, count(r, "batchText", "title"));
    put_u16(title, 25, rec_str(r, "batchText.%d.title", index));
    put_u16(text, 73, rec_str(r, "batchText.%d.text", index));
    RET(r);
}

int DllGXFAGetGroupNum(int h, int *num)
{
    REC(h);
    *num = count(r, "group", "name");
    RET(r);
}

int DllGXFAGetGroupInfo(int h, int index, int *validFlag, int *no, int *channelNum, uint16_t *name)
{
    REC(h);
    CHECK(index, count(r, "group", "name"));
    *validFlag = rec_int(r, "group.%d.valid", index);
    *no = rec_int(r, "group.%d.no", index);
    *channelNum = rec_count(r, "group.%d.channels", index);
    put_u16(name, 33, rec_str(r, "group.%d.name", index));
    RET(r);
}

/* Only the channel's index in the file comes from the recording; the display settings of a group
 * channel (show, zone, trip points, colour, axis) are not recorded and read as 0. */
int DllGXFAGetGroupChInfo(int h, int groupIdx, int chIdxInGrp, int *chIdxInFile, int *show, double *min,
                          double *max, int *zoneMin, int *zoneMax, int *tripShow01, int *tripColor01,
                          double *tripValue01, int *tripShow02, int *tripColor02, double *tripValue02,
                          int *tripShow03, int *tripColor03, double *tripValue03, int *tripShow04,
                          int *tripColor04, double *tripValue04, int *chColor, int *yAxisShow, int *yAxisType)
{
    int idx;
    REC(h);
    CHECK(groupIdx, count(r, "group", "name"));
    CHECK(chIdxInGrp, rec_count(r, "group.%d.channels", groupIdx));
    idx = (int)rec_item(r, chIdxInGrp, "group.%d.channels", groupIdx);
    *chIdxInFile = idx;
    *show = *zoneMin = *zoneMax = *chColor = *yAxisShow = *yAxisType = 0;
    *tripShow01 = *tripColor01 = *tripShow02 = *tripColor02 = 0;
    *tripShow03 = *tripColor03 = *tripShow04 = *tripColor04 = 0;
    *tripValue01 = *tripValue02 = *tripValue03 = *tripValue04 = 0;
    *min = rec_dbl(r, "channel.%d.linearMin", idx);
    *max = rec_dbl(r, "channel.%d.linearMax", idx);
    RET(r);
}

int DllGXFAGetChannelNumInfo(int h, int *measNum, int *mathNum, int *commNum)
{
    REC(h);
    *measNum = channels_of_type(r, 1);
    *mathNum = channels_of_type(r, 2);
    *commNum = channels_of_type(r, 3);
    RET(r);
}

int DllGXFAGetChannelInfo(int h, int index, int *chType, int *dataType, int *deciPos, int *scaleFmt,
                          double *linearMin, double *linearMax, int *logMin, int *logMax, int *color,
                          uint16_t *name, uint16_t *tagNo, uint16_t *tagComment, uint16_t *unit,
                          uint16_t *low, uint16_t *high)
{
    REC(h);
    CHECK(index, channels(r));
    *chType = rec_int(r, "channel.%d.type", index);
    *dataType = rec_int(r, "channel.%d.dataType", index);
    *deciPos = rec_int(r, "channel.%d.deciPos", index);
    *scaleFmt = rec_int(r, "channel.%d.scaleFmt", index);
    *linearMin = rec_dbl(r, "channel.%d.linearMin", index);
    *linearMax = rec_dbl(r, "channel.%d.linearMax", index);
    *logMin = rec_int(r, "channel.%d.logMin", index);
    *logMax = rec_int(r, "channel.%d.logMax", index);
    *color = rec_int(r, "channel.%d.color", index);
    put_u16(name, 25, rec_str(r, "channel.%d.name", index));
    put_u16(tagNo, 25, rec_str(r, "channel.%d.tagNo", index));
    put_u16(tagComment, 41, rec_str(r, "channel.%d.tagComment", index));
    put_u16(unit, 17, rec_str(r, "channel.%d.unit", index));
    put_u16(low, 17, rec_str(r, "channel.%d.low", index));
    put_u16(high, 17, rec_str(r, "channel.%d.high", index));
    RET(r);
}

int DllGXFAGetBoolData(int h, int chIdx, int beginDataIdx, int dataNum, int32_t *data, int *realNum)
{
    return values(h, "data", chIdx, beginDataIdx, dataNum, data, 4, realNum);
}

int DllGXFAGetShortData(int h, int chIdx, int beginDataIdx, int dataNum, int32_t *data, int *realNum)
{
    return values(h, "data", chIdx, beginDataIdx, dataNum, data, 4, realNum);
}

int DllGXFAGetLongData(int h, int chIdx, int beginDataIdx, int dataNum, int32_t *data, int *realNum)
{
    return values(h, "data", chIdx, beginDataIdx, dataNum, data, 4, realNum);
}

int DllGXFAGetStatus(int h, int chIdx, int beginStatusIdx, int statusNum, int32_t *status, int *realNum)
{
    return values(h, "status", chIdx, beginStatusIdx, statusNum, status, 4, realNum);
}

int DllGXFAGetAlarmData(int h, int chIdx, int beginAlarmIdx, int alarmNum, uint8_t *alarm, int *realNum)
{
    return values(h, "alarmdata", chIdx, beginAlarmIdx, alarmNum, alarm, 1, realNum);
}

int DllGXFAGetAlarmNum(int h, int *num)
{
    REC(h);
    *num = count(r, "alarm", "chIdx");
    RET(r);
}

int DllGXFAGetAlarmInfo(int h, int index, int *serial, int *chIdx, int *status, int *level, int *alarmType,
                        int *dataIndex, T64 *alarmTimeSec, int *alarmTimeMsec)
{
    REC(h);
    CHECK(index, count(r, "alarm", "chIdx"));
    *serial = rec_int(r, "alarm.%d.serial", index);
    *chIdx = rec_int(r, "alarm.%d.chIdx", index);
    *status = rec_int(r, "alarm.%d.status", index);
    *level = rec_int(r, "alarm.%d.level", index);
    *alarmType = rec_int(r, "alarm.%d.type", index);
    *dataIndex = rec_int(r, "alarm.%d.dataIndex", index);
    put64(alarmTimeSec, rec_int(r, "alarm.%d.timeSec", index));
    *alarmTimeMsec = rec_int(r, "alarm.%d.timeMsec", index);
    RET(r);
}

int DllGXFAGetMessageNum(int h, int *num)
{
    REC(h);
    *num = count(r, "message", "text");
    RET(r);
}

int DllGXFAGetMessageInfo(int h, int index, int *no, int *serial, int *dataIndex, int *action, T64 *groupID,
                          T64 *actTimeSec, int *actTimeMsec, T64 *dataTimeSec, int *dataTimeMsec,
                          uint16_t *userName, uint16_t *text)
{
    REC(h);
    CHECK(index, count(r, "message", "text"));
    *no = rec_int(r, "message.%d.no", index);
    *serial = rec_int(r, "message.%d.serial", index);
    *dataIndex = rec_int(r, "message.%d.dataIndex", index);
    *action = rec_int(r, "message.%d.action", index);
    put64(groupID, rec_int(r, "message.%d.groupID", index));
    put64(actTimeSec, rec_int(r, "message.%d.actTimeSec", index));
    *actTimeMsec = rec_int(r, "message.%d.actTimeMsec", index);
    put64(dataTimeSec, rec_int(r, "message.%d.dataTimeSec", index));
    *dataTimeMsec = rec_int(r, "message.%d.dataTimeMsec", index);
    put_u16(userName, 33, rec_str(r, "message.%d.user", index));
    put_u16(text, 41, rec_str(r, "message.%d.text", index));
    RET(r);
}

int DllGXFAGetImageNum(int h, int *num)
{
    REC(h);
    *num = count(r, "image", "no");
    RET(r);
}

int DllGXFAGetProcessType(int h, int *procType)
{
    REC(h);
    *procType = rec_int(r, "processType");
    RET(r);
}

int DllGXFAGetLoginUserNum(int h, int *num)
{
    REC(h);
    *num = count(r, "user", "name");
    RET(r);
}

int DllGXFAGetLoginUserInfoEx(int h, int index, int *loginMode, int *signinAuth, uint16_t *userName,
                              int *accountSts, int *accountLevel, uint16_t *userID, uint16_t *userPW,
                              int *pwdStatus)
{
    REC(h);
    CHECK(index, count(r, "user", "name"));
    *loginMode = rec_int(r, "user.%d.loginMode", index);
    *signinAuth = rec_int(r, "user.%d.signinAuth", index);
    put_u16(userName, 33, rec_str(r, "user.%d.name", index));
    *accountSts = rec_int(r, "user.%d.accountSts", index);
    *accountLevel = rec_int(r, "user.%d.accountLevel", index);
    put_u16(userID, 33, rec_str(r, "user.%d.id", index));
    put_u16(userPW, 33, rec_str(r, "user.%d.password", index));
    *pwdStatus = rec_int(r, "user.%d.pwdStatus", index);
    RET(r);
}

int DllGXFAGetLogNum(int h, int *num)
{
    REC(h);
    *num = count(r, "log", "user");
    RET(r);
}

int DllGXFAGetLogInfo(int h, int index, int *logSerial, T64 *logTimeSec, int *logTimeMsec, int *factor,
                      int *action, uint16_t *userName, int *subLogNum)
{
    REC(h);
    CHECK(index, count(r, "log", "user"));
    *logSerial = rec_int(r, "log.%d.serial", index);
    put64(logTimeSec, rec_int(r, "log.%d.timeSec", index));
    *logTimeMsec = rec_int(r, "log.%d.timeMsec", index);
    *factor = rec_int(r, "log.%d.factor", index);
    *action = rec_int(r, "log.%d.action", index);
    put_u16(userName, 33, rec_str(r, "log.%d.user", index));
    *subLogNum = 0;
    while (*rec_str(r, "log.%d.sub.%d", index, *subLogNum))
        (*subLogNum)++;
    RET(r);
}

int DllGXFAGetSubLogInfo(int h, int index, int subIndex, uint16_t *subDetail)
{
    REC(h);
    CHECK(index, count(r, "log", "user"));
    if (r && (subIndex < 0 || !*rec_str(r, "log.%d.sub.%d", index, subIndex)))
        return ERR_INDEX;
    put_u16(subDetail, 257, rec_str(r, "log.%d.sub.%d", index, subIndex));
    RET(r);
}

int DllGXFAGetSignatureNum(int h, int *num)
{
    REC(h);
    *num = count(r, "sign", "user");
    RET(r);
}

int DllGXFAGetSignatureInfo(int h, int index, int *signinSts, uint16_t *userName, uint16_t *comment,
                            T64 *signinTimeSec, int *signinTimeMsec)
{
    REC(h);
    CHECK(index, count(r, "sign", "user"));
    *signinSts = rec_int(r, "sign.%d.status", index);
    put_u16(userName, 33, rec_str(r, "sign.%d.user", index));
    put_u16(comment, 41, rec_str(r, "sign.%d.comment", index));
    put64(signinTimeSec, rec_int(r, "sign.%d.timeSec", index));
    *signinTimeMsec = rec_int(r, "sign.%d.timeMsec", index);
    RET(r);
}

int DllGXFAGetChannelCalibInfo(int h, int chIdx, int *calibMode, int *calibPointNum)
{
    REC(h);
    CHECK(chIdx, channels(r));
    *calibMode = rec_int(r, "channel.%d.calibMode", chIdx);
    *calibPointNum = rec_count(r, "channel.%d.calibInput", chIdx);
    RET(r);
}

int DllGXFAGetChannelCalibValue(int h, int chIdx, int calibPtIdx, int *inputCalibValue, int *outputCalibValue)
{
    REC(h);
    CHECK(chIdx, channels(r));
    CHECK(calibPtIdx, rec_count(r, "channel.%d.calibInput", chIdx));
    *inputCalibValue = rec_item(r, calibPtIdx, "channel.%d.calibInput", chIdx);
    *outputCalibValue = rec_item(r, calibPtIdx, "channel.%d.calibOutput", chIdx);
    RET(r);
}
