/* Stand-in for the recorder maker's native library DllMXFileAccess (MX data files), which cannot
 * be had here: it answers the DllMX* calls of norviza's DllMXFileAccess module from a recording
 * (see recording.h and stubs/samples/mx.txt).
 *
 * Keys it reads (N, G, A, M count from 0; a list is comma-separated):
 *   fileType hardName serialNo fileText fileStatus post creator crcStatus userFlag unitNum refFileNum
 *   startTime startmsec endTime endmsec      seconds since 1970-01-01 UTC, milliseconds
 *   interval                                 sample interval in ms
 *   startFactor stopFactor chNumPerGroup
 *   channel.N.chNo .chType .dataType .comment .tag .unit .decPnt .color .min .max
 *            .originMin .originMax .rangeMin .rangeMax      (channels counted by .chNo)
 *   data.N        raw values of channel N      alarmData.N   alarm byte per sample of channel N
 *   group.G.name .valid .channels (channel indexes)         (groups counted by .name)
 *   alarm.A.chIdx .alarmType .onValue .offValue             (alarm settings counted by .chIdx)
 *   mark.M.color .dataType .group .message                  (marks counted by .dataType)
 * dataNum is the length of data.0; sample i of a channel is timed startTime/startmsec + i * interval.
 * Return codes: 0 no error, 1 error (bad handle), 3 no data, 4 no channel/index, 7 open error. */
#include "recording.h"

#define MX_OK 0
#define MX_ERROR 1
#define MX_NODATA 3
#define MX_NOCHANNEL 4
#define MX_OPENERROR 7

/* Number of consecutive entries prefix.N.key with a value. */
static int count(recording *r, const char *prefix, const char *key)
{
    int n = 0;
    while (*rec_str(r, "%s.%d.%s", prefix, n, key))
        n++;
    return n;
}

int DllMXOpenReadFile(const char *filename, int *handle)
{
    *handle = rec_open(filename);
    return *handle ? MX_OK : MX_OPENERROR;
}

void DllMXCloseReadFile(int handle)
{
    rec_close(handle);
}

int DllMXGetFileInfo(int handle, int *fileType, char *hardName, char *serialNo, char *fileText,
                     char *fileStatus, char *post, char *creator, int *crcStatus, int *userFlag,
                     int *unitNum, int *refFileNum)
{
    recording *r = rec_get(handle);
    if (!r)
        return MX_ERROR;
    *fileType = (int)rec_int(r, "fileType");
    put_ansi(hardName, rec_str(r, "hardName"));
    put_ansi(serialNo, rec_str(r, "serialNo"));
    put_ansi(fileText, rec_str(r, "fileText"));
    put_ansi(fileStatus, rec_str(r, "fileStatus"));
    put_ansi(post, rec_str(r, "post"));
    put_ansi(creator, rec_str(r, "creator"));
    *crcStatus = (int)rec_int(r, "crcStatus");
    *userFlag = (int)rec_int(r, "userFlag");
    *unitNum = (int)rec_int(r, "unitNum");
    *refFileNum = (int)rec_int(r, "refFileNum");
    return MX_OK;
}

int DllMXGetSampleInfo(int handle, int *startTime, int *startmsec, int *endTime, int *endmsec,
                       int *interval, int *dataNum, int *startFactor, int *stopFactor)
{
    recording *r = rec_get(handle);
    if (!r)
        return MX_ERROR;
    *startTime = (int)rec_int(r, "startTime");
    *startmsec = (int)rec_int(r, "startmsec");
    *endTime = (int)rec_int(r, "endTime");
    *endmsec = (int)rec_int(r, "endmsec");
    *interval = (int)rec_int(r, "interval");
    *dataNum = rec_count(r, "data.0");
    *startFactor = (int)rec_int(r, "startFactor");
    *stopFactor = (int)rec_int(r, "stopFactor");
    return MX_OK;
}

int DllMXGetChannelNum(int handle, int *measChNum)
{
    recording *r = rec_get(handle);
    if (!r)
        return MX_ERROR;
    *measChNum = count(r, "channel", "chNo");
    return MX_OK;
}

int DllMXGetChannelInfo(int handle, int chIdx, int *chNo, int *chType, int *dataType,
                        char *comment, char *tag, char *unit, int *decPnt, int *color,
                        double *min, double *max, double *originMin, double *originMax,
                        double *rangeMin, double *rangeMax)
{
    recording *r = rec_get(handle);
    if (!r)
        return MX_ERROR;
    if (chIdx < 0 || chIdx >= count(r, "channel", "chNo"))
        return MX_NOCHANNEL;
    *chNo = (int)rec_int(r, "channel.%d.chNo", chIdx);
    *chType = (int)rec_int(r, "channel.%d.chType", chIdx);
    *dataType = (int)rec_int(r, "channel.%d.dataType", chIdx);
    put_ansi(comment, rec_str(r, "channel.%d.comment", chIdx));
    put_ansi(tag, rec_str(r, "channel.%d.tag", chIdx));
    put_ansi(unit, rec_str(r, "channel.%d.unit", chIdx));
    *decPnt = (int)rec_int(r, "channel.%d.decPnt", chIdx);
    *color = (int)rec_int(r, "channel.%d.color", chIdx);
    *min = rec_dbl(r, "channel.%d.min", chIdx);
    *max = rec_dbl(r, "channel.%d.max", chIdx);
    *originMin = rec_dbl(r, "channel.%d.originMin", chIdx);
    *originMax = rec_dbl(r, "channel.%d.originMax", chIdx);
    *rangeMin = rec_dbl(r, "channel.%d.rangeMin", chIdx);
    *rangeMax = rec_dbl(r, "channel.%d.rangeMax", chIdx);
    return MX_OK;
}

int DllMXGetGroupNumInfo(int handle, int *groupNum, int *chNumPerGroup)
{
    recording *r = rec_get(handle);
    if (!r)
        return MX_ERROR;
    *groupNum = count(r, "group", "name");
    *chNumPerGroup = (int)rec_int(r, "chNumPerGroup");
    return MX_OK;
}

int DllMXGetGroupInfo(int handle, int index, char *name, int *channelNum, int *groupValidFlag)
{
    recording *r = rec_get(handle);
    if (!r)
        return MX_ERROR;
    if (index < 0 || index >= count(r, "group", "name"))
        return MX_NOCHANNEL;
    put_ansi(name, rec_str(r, "group.%d.name", index));
    *channelNum = rec_count(r, "group.%d.channels", index);
    *groupValidFlag = (int)rec_int(r, "group.%d.valid", index);
    return MX_OK;
}

int DllMXGetGroupChInfo(int handle, int groupIdx, int chIdxInGr, int *chIdx)
{
    recording *r = rec_get(handle);
    if (!r)
        return MX_ERROR;
    if (chIdxInGr < 0 || chIdxInGr >= rec_count(r, "group.%d.channels", groupIdx)) {
        *chIdx = -1;
        return MX_NOCHANNEL;
    }
    *chIdx = (int)rec_item(r, chIdxInGr, "group.%d.channels", groupIdx);
    return MX_OK;
}

int DllMXGetAlarmNum(int handle, int *num)
{
    recording *r = rec_get(handle);
    if (!r)
        return MX_ERROR;
    *num = count(r, "alarm", "chIdx");
    return MX_OK;
}

int DllMXGetAlarmInfo(int handle, int index, int *chIdx, int *alarmType, double *onValue,
                      double *offValue)
{
    recording *r = rec_get(handle);
    if (!r)
        return MX_ERROR;
    if (index < 0 || index >= count(r, "alarm", "chIdx"))
        return MX_NODATA;
    *chIdx = (int)rec_int(r, "alarm.%d.chIdx", index);
    *alarmType = (int)rec_int(r, "alarm.%d.alarmType", index);
    *onValue = rec_dbl(r, "alarm.%d.onValue", index);
    *offValue = rec_dbl(r, "alarm.%d.offValue", index);
    return MX_OK;
}

int DllMXGetMarkNum(int handle, int *num)
{
    recording *r = rec_get(handle);
    if (!r)
        return MX_ERROR;
    *num = count(r, "mark", "dataType");
    return MX_OK;
}

int DllMXGetMarkInfo(int handle, int index, int *color, int *dataType, int *group, char *message)
{
    recording *r = rec_get(handle);
    if (!r)
        return MX_ERROR;
    if (index < 0 || index >= count(r, "mark", "dataType"))
        return MX_NODATA;
    *color = (int)rec_int(r, "mark.%d.color", index);
    *dataType = (int)rec_int(r, "mark.%d.dataType", index);
    *group = (int)rec_int(r, "mark.%d.group", index);
    put_ansi(message, rec_str(r, "mark.%d.message", index));
    return MX_OK;
}

/* Checks handle, channel and start sample; the number of samples from readDataIdx on, or -1. */
static int samples(recording *r, int chIdx, int readDataIdx, int *ret)
{
    int n;
    if (!r) {
        *ret = MX_ERROR;
        return -1;
    }
    if (chIdx < 0 || chIdx >= count(r, "channel", "chNo")) {
        *ret = MX_NOCHANNEL;
        return -1;
    }
    n = rec_count(r, "data.%d", chIdx);
    if (readDataIdx < 0 || readDataIdx >= n) {
        *ret = MX_NODATA;
        return -1;
    }
    *ret = MX_OK;
    return n - readDataIdx;
}

int DllMXGetData(int handle, int chIdx, int readDataIdx, int dataNum, int *data,
                 int *firstDataTime, int *firstDatamsec)
{
    recording *r = rec_get(handle);
    int i, ret, n = samples(r, chIdx, readDataIdx, &ret);
    long long ms;
    if (n < 0)
        return ret;
    for (i = 0; i < dataNum && i < n; i++)
        data[i] = (int)rec_item(r, readDataIdx + i, "data.%d", chIdx);
    ms = rec_int(r, "startmsec") + (long long)readDataIdx * rec_int(r, "interval");
    *firstDataTime = (int)(rec_int(r, "startTime") + ms / 1000);
    *firstDatamsec = (int)(ms % 1000);
    return MX_OK;
}

int DllMXGetAlarmData(int handle, int chIdx, int readDataIdx, int dataNum, unsigned char *alarmData)
{
    recording *r = rec_get(handle);
    int i, ret, n = samples(r, chIdx, readDataIdx, &ret);
    if (n < 0)
        return ret;
    for (i = 0; i < dataNum && i < n; i++)
        alarmData[i] = (unsigned char)rec_item(r, readDataIdx + i, "alarmData.%d", chIdx);
    return MX_OK;
}
