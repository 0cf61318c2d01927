/*
 * Stand-in for Global_Interface.dll, the Ralvinex device driver, and for the devices behind it.
 * It holds only the functions that NamingControlLibrary calls, with the layouts that Naming.vb and
 * ITF_Definitions.vb declare, and opens no socket. Built as libGlobal_Interface.so beside the
 * program, where Mono looks for "Global_Interface.dll".
 *
 * The devices are the sub-folders of the folder that the environment variable RALVINEX_DEVICES
 * names (no folder, no devices). A device folder holds:
 *   naming.ini   its fixed data (MAC, SerialNumber, Description, BoardCode, ...) and behaviour
 *                (TSKWriteMode, LostStatusAnswers), Key = Value lines;
 *   files/       its flash file system; files/device.ini, where it has them, gives the network
 *                values (IP, NetMask, Gateway, DNS, WINS, TimeServer, DHCP, NetBiosName),
 *                else naming.ini does;
 *   program.tsk  the TSK program last written;
 *   errors.txt   the error list, one error a line: code;message;source file;line;system timer;
 *   outputs      the state the outputs were last set to;
 *   image        what an image read returns.
 * Date and time written are kept as an offset to the PC clock; a device that was shut down does
 * not answer until this library is loaded again.
 */
#include <ctype.h>
#include <dirent.h>
#include <limits.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <sys/time.h>
#include <time.h>
#include <unistd.h>

/* Enum_ITF_ERROR_CODE */
#define ITF_OK 0
#define ITF_ERROR 1
#define ITF_ERROR_TIMEOUT 2
#define ITF_ERROR_DIMENSION 3
#define ITF_ERROR_VALUE 6
#define ITF_ERROR_CH_HANDLE 17
#define ITF_ERROR_CODE_NOT_FOUND 20
#define ITF_ERROR_FILE_NOT_FOUND 3902

/* Enum_ITF_ETHERNET_NAMING_DEVICE_STATUS and _TSK_WRITE_MODE */
#define DEVICE_READY 0
#define TSK_WRITE_BLOCK 0
#define TSK_WRITE_ALL_ASYNC 1

#define PARAMETER_SERIAL_NUMBER 0
#define PARAMETER_MAC_ADDRESS 10000
#define PARAMETER_IP_ADDRESS 10001
#define PARAMETER_DHCP 10006
#define PARAMETER_NETBIOSNAME 10008
#define PARAMETER_DEVICE_INFORMATIONS 10010
#define PARAMETER_DATE 10025
#define PARAMETER_TIME 10026
#define PARAMETER_END (-1)

#define MAX_CHANNELS 64
#define MAX_PARAMETERS 16
#define ERROR_RECORD 128
#define ERROR_HEADER 104

typedef struct { unsigned char Adr4, Adr3, Adr2, Adr1; } ITF_AddressIP;
typedef struct { unsigned char Adr6, Adr5, Adr4, Adr3, Adr2, Adr1, empty2, empty1; } ITF_MacAddress;
typedef struct { int dDay, dMonth, dYear; } ITF_Date;
typedef struct { int tSecond, tMinute, tHour, tMillisecond; } ITF_Time;
typedef struct { short wYear, wMonth, wDayOfWeek, wDay, wHour, wMinute, wSecond, wMilliseconds; } SYSTEMTIME;
typedef struct { int TSKWriteMode, Status; } ITF_NamingStatus;
typedef struct { int BytesToRead, BytesToWrite, BytesWritten, BytesRead, IsFinished, Status; } ITF_AsynchStatus;
typedef struct {
    ITF_AddressIP IPAddressPC;
    int PortPC;
    ITF_AddressIP IPAddressDevice;
    int PortDevice;
    int TypeConnection;
} ITF_OpenParameter;

typedef struct {
    int used;
    ITF_AddressIP target;
    int parameters[MAX_PARAMETERS];
    int devices;
    char **device;
    ITF_AsynchStatus status;
    unsigned char *data;       /* what AsynchGetData hands on */
    int data_size;
    char tsk_device[PATH_MAX]; /* a TSK write in progress goes to this device */
} Channel;

typedef struct { char *device; long long offset_ms; } ClockOffset;

static Channel channels[MAX_CHANNELS];
static char **shut_down;
static int shut_down_count;
static ClockOffset *clocks;
static int clock_count;
static char lost_device[PATH_MAX];
static int lost_answers;

/* ---------------------------------------------------------------- text and files */

static char *read_file(const char *path, int *size)
{
    FILE *f = fopen(path, "rb");
    char *data;
    long length;
    if (!f)
        return NULL;
    fseek(f, 0, SEEK_END);
    length = ftell(f);
    fseek(f, 0, SEEK_SET);
    data = malloc((size_t)length + 1);
    if (fread(data, 1, (size_t)length, f) != (size_t)length) {
        free(data);
        fclose(f);
        return NULL;
    }
    data[length] = 0;
    fclose(f);
    *size = (int)length;
    return data;
}

static int write_file(const char *path, const void *data, int size)
{
    FILE *f = fopen(path, "wb");
    int ok;
    if (!f)
        return 0;
    ok = fwrite(data, 1, (size_t)size, f) == (size_t)size;
    return fclose(f) == 0 && ok;
}

static char *trim(char *s)
{
    char *end;
    while (isspace((unsigned char)*s))
        s++;
    end = s + strlen(s);
    while (end > s && isspace((unsigned char)end[-1]))
        *--end = 0;
    return s;
}

/* Finds "Key = Value" in an ini file, ignoring sections, comments and the key's case. */
static int ini_value(const char *path, const char *key, char *value, size_t size)
{
    int length, found = 0;
    char *text = read_file(path, &length), *line, *next;
    if (!text)
        return 0;
    for (line = text; line && !found; line = next) {
        char *equal;
        next = strchr(line, '\n');
        if (next)
            *next++ = 0;
        equal = strchr(line, '=');
        if (!equal || *line == ';' || *line == '#')
            continue;
        *equal = 0;
        if (strcasecmp(trim(line), key) == 0) {
            snprintf(value, size, "%s", trim(equal + 1));
            found = 1;
        }
    }
    free(text);
    return found;
}

static void device_path(char *out, const char *device, const char *name)
{
    snprintf(out, PATH_MAX, "%s/%s", device, name);
}

static int device_value(const char *device, const char *key, char *value, size_t size)
{
    char path[PATH_MAX];
    device_path(path, device, "naming.ini");
    return ini_value(path, key, value, size);
}

/* Network values come from the device's own files/device.ini where it has them. */
static int network_value(const char *device, const char *key, char *value, size_t size)
{
    char path[PATH_MAX];
    device_path(path, device, "files/device.ini");
    return ini_value(path, key, value, size) || device_value(device, key, value, size);
}

static int parse_ip(const char *text, ITF_AddressIP *ip)
{
    unsigned int a, b, c, d;
    if (sscanf(text, "%u.%u.%u.%u", &a, &b, &c, &d) != 4 || a > 255 || b > 255 || c > 255 || d > 255)
        return 0;
    ip->Adr1 = (unsigned char)a;
    ip->Adr2 = (unsigned char)b;
    ip->Adr3 = (unsigned char)c;
    ip->Adr4 = (unsigned char)d;
    return 1;
}

static int parse_mac(const char *text, ITF_MacAddress *mac)
{
    unsigned int b[6];
    memset(mac, 0, sizeof *mac);
    if (sscanf(text, "%x:%x:%x:%x:%x:%x", &b[0], &b[1], &b[2], &b[3], &b[4], &b[5]) != 6)
        return 0;
    mac->Adr1 = (unsigned char)b[0];
    mac->Adr2 = (unsigned char)b[1];
    mac->Adr3 = (unsigned char)b[2];
    mac->Adr4 = (unsigned char)b[3];
    mac->Adr5 = (unsigned char)b[4];
    mac->Adr6 = (unsigned char)b[5];
    return 1;
}

/* ---------------------------------------------------------------- devices */

static int is_shut_down(const char *device)
{
    int i;
    for (i = 0; i < shut_down_count; i++)
        if (strcmp(shut_down[i], device) == 0)
            return 1;
    return 0;
}

static int answers(const char *device)
{
    struct stat st;
    return !is_shut_down(device) && stat(device, &st) == 0 && S_ISDIR(st.st_mode);
}

static int compare_names(const void *a, const void *b)
{
    return strcmp(*(char *const *)a, *(char *const *)b);
}

/* Listing lines compare by the name after the 8-character size. */
static int compare_listing(const void *a, const void *b)
{
    return strcmp(*(char *const *)a + 8, *(char *const *)b + 8);
}

/* Every answering device under RALVINEX_DEVICES, in name order. */
static char **list_devices(int *count)
{
    const char *root = getenv("RALVINEX_DEVICES");
    char **list = NULL;
    struct dirent *entry;
    DIR *dir;
    *count = 0;
    if (!root || !(dir = opendir(root)))
        return NULL;
    while ((entry = readdir(dir))) {
        char path[PATH_MAX];
        if (entry->d_name[0] == '.')
            continue;
        snprintf(path, sizeof path, "%s/%s", root, entry->d_name);
        if (!answers(path))
            continue;
        list = realloc(list, sizeof(char *) * (size_t)(*count + 1));
        list[(*count)++] = strdup(path);
    }
    closedir(dir);
    qsort(list, (size_t)*count, sizeof(char *), compare_names);
    return list;
}

static void free_list(char **list, int count)
{
    int i;
    for (i = 0; i < count; i++)
        free(list[i]);
    free(list);
}

static long long now_ms(void)
{
    struct timeval now;
    gettimeofday(&now, NULL);
    return (long long)now.tv_sec * 1000 + now.tv_usec / 1000;
}

static ClockOffset *clock_of(const char *device)
{
    int i;
    for (i = 0; i < clock_count; i++)
        if (strcmp(clocks[i].device, device) == 0)
            return &clocks[i];
    clocks = realloc(clocks, sizeof(ClockOffset) * (size_t)(clock_count + 1));
    clocks[clock_count].device = strdup(device);
    clocks[clock_count].offset_ms = 0;
    return &clocks[clock_count++];
}

/* The device's clock as local time and milliseconds. */
static void device_time(const char *device, struct tm *local, int *ms)
{
    long long t = now_ms() + clock_of(device)->offset_ms;
    time_t seconds = (time_t)(t / 1000);
    localtime_r(&seconds, local);
    *ms = (int)(t % 1000);
}

static void fill_date(const struct tm *local, ITF_Date *date)
{
    date->dDay = local->tm_mday;
    date->dMonth = local->tm_mon + 1;
    date->dYear = local->tm_year + 1900;
}

static void fill_time(const struct tm *local, int ms, ITF_Time *time)
{
    time->tHour = local->tm_hour;
    time->tMinute = local->tm_min;
    time->tSecond = local->tm_sec;
    time->tMillisecond = ms;
}

static void set_device_time(const char *device, struct tm *local, int ms)
{
    local->tm_isdst = -1;
    clock_of(device)->offset_ms = (long long)mktime(local) * 1000 + ms - now_ms();
}

/* ---------------------------------------------------------------- channels */

static Channel *channel(int handle)
{
    if (handle < 1 || handle > MAX_CHANNELS || !channels[handle - 1].used)
        return NULL;
    return &channels[handle - 1];
}

/* The device at a channel's index, or NULL (with the code to return) when none answers there. */
static const char *device_at(int handle, int index, int *code)
{
    Channel *ch = channel(handle);
    if (!ch) {
        *code = ITF_ERROR_CH_HANDLE;
        return NULL;
    }
    if (index < 0 || index >= ch->devices) {
        *code = ITF_ERROR_VALUE;
        return NULL;
    }
    if (!answers(ch->device[index])) {
        *code = ITF_ERROR_TIMEOUT;
        return NULL;
    }
    *code = ITF_OK;
    return ch->device[index];
}

static void finish(Channel *ch, int status, unsigned char *data, int size)
{
    free(ch->data);
    ch->data = data;
    ch->data_size = size;
    memset(&ch->status, 0, sizeof ch->status);
    ch->status.BytesToRead = size;
    ch->status.BytesRead = size;
    ch->status.IsFinished = 1;
    ch->status.Status = status;
    ch->tsk_device[0] = 0;
}

static int open_channel(ITF_AddressIP target)
{
    int i;
    for (i = 0; i < MAX_CHANNELS; i++)
        if (!channels[i].used) {
            memset(&channels[i], 0, sizeof channels[i]);
            channels[i].used = 1;
            channels[i].target = target;
            return i + 1;
        }
    return 0;
}

/* Finds the devices a channel reaches: all of them through 255.255.255.255, else the one with
   the channel's IP. */
static void search(Channel *ch)
{
    int count, i;
    char **all = list_devices(&count);
    int broadcast = ch->target.Adr1 == 255 && ch->target.Adr2 == 255 && ch->target.Adr3 == 255 && ch->target.Adr4 == 255;
    free_list(ch->device, ch->devices);
    ch->device = NULL;
    ch->devices = 0;
    for (i = 0; i < count; i++) {
        char text[64];
        ITF_AddressIP ip;
        if (!broadcast && !(network_value(all[i], "IP", text, sizeof text) && parse_ip(text, &ip) && memcmp(&ip, &ch->target, 4) == 0))
            continue;
        ch->device = realloc(ch->device, sizeof(char *) * (size_t)(ch->devices + 1));
        ch->device[ch->devices++] = strdup(all[i]);
    }
    free_list(all, count);
}

/* ---------------------------------------------------------------- the info buffer */

typedef struct { int *word; int words; } Buffer;

static void put(Buffer *b, int code, const void *data, int size)
{
    int padded = (size + 3) / 4 * 4;
    b->word = realloc(b->word, sizeof(int) * (size_t)(b->words + 2 + padded / 4));
    b->word[b->words] = code;
    b->word[b->words + 1] = padded;
    memset(b->word + b->words + 2, 0, (size_t)padded);
    memcpy(b->word + b->words + 2, data, (size_t)size);
    b->words += 2 + padded / 4;
}

static void put_string(Buffer *b, int code, const char *text)
{
    put(b, code, text, (int)strlen(text) + 1);
}

static const struct { const char *key; int code; } numbers[] = {
    {"SerialNumber", PARAMETER_SERIAL_NUMBER}, {"WiFiRadioSNR", 10011}, {"WiFiStatus", 10012},
    {"BoardCode", 10013}, {"BoardRevision", 10014}, {"FFSTotalSize", 10015}, {"FFSUsedSize", 10016},
    {"FFSFreeSize", 10017}, {"FFSDeadSize", 10018}, {"Temperature", 10019}, {"FPGAVersion", 10020},
    {"CPUTime", 10021}, {"MemoryTotalSize", 10022}, {"MemoryUsedSize", 10023}, {"MemoryFreeSize", 10024},
    {"HDFreeSize", 10027}, {"HDTotalSize", 10028}, {"HDUsedSize", 10029}, {"HDTotalClusters", 10030},
    {"HDBytesPerSector", 10031}, {"HDSectorsPerCluster", 10032}, {"BootVersion", 10033},
    {"DeviceSerialNumber", 10034}, {"DeviceType", 10035}, {"FPGAFrontEndVersion", 10036},
    {"FPGAFrontEndSwVersion", 10037}, {"FPGARamSize", 10038}, {"FPGASwVersion", 10039},
    {"FPGASubVersion", 10040},
};

static const struct { const char *key; int code; } addresses[] = {
    {"IP", PARAMETER_IP_ADDRESS}, {"NetMask", 10002}, {"Gateway", 10003}, {"DNS", 10004},
    {"WINS", 10005}, {"TimeServer", 10009},
};

/* Code, size and data padded to 4 bytes, for every value the device has, then an end mark. */
static Buffer device_info(const char *device)
{
    Buffer b = {NULL, 0};
    char text[256];
    size_t i;
    ITF_MacAddress mac;
    ITF_AddressIP ip;
    ITF_Date date;
    ITF_Time time;
    struct tm local;
    int ms, number;

    for (i = 0; i < sizeof numbers / sizeof numbers[0]; i++)
        if (device_value(device, numbers[i].key, text, sizeof text)) {
            number = atoi(text);
            put(&b, numbers[i].code, &number, 4);
        }
    if (device_value(device, "MAC", text, sizeof text) && parse_mac(text, &mac))
        put(&b, PARAMETER_MAC_ADDRESS, &mac, sizeof mac);
    if (device_value(device, "Description", text, sizeof text))
        put_string(&b, PARAMETER_DEVICE_INFORMATIONS, text);
    for (i = 0; i < sizeof addresses / sizeof addresses[0]; i++)
        if (network_value(device, addresses[i].key, text, sizeof text) && parse_ip(text, &ip))
            put(&b, addresses[i].code, &ip, sizeof ip);
    if (network_value(device, "DHCP", text, sizeof text)) {
        number = atoi(text) != 0;
        put(&b, PARAMETER_DHCP, &number, 4);
    }
    if (network_value(device, "NetBiosName", text, sizeof text))
        put_string(&b, PARAMETER_NETBIOSNAME, text);

    device_time(device, &local, &ms);
    fill_date(&local, &date);
    fill_time(&local, ms, &time);
    put(&b, PARAMETER_DATE, &date, sizeof date);
    put(&b, PARAMETER_TIME, &time, sizeof time);
    put(&b, PARAMETER_END, NULL, 0);
    return b;
}

int itf_SearchParameter(int *offset, const int *buffer, int size, int code)
{
    int position = 0;
    while (buffer && position + 8 <= size && buffer[position / 4] != PARAMETER_END) {
        if (buffer[position / 4] == code) {
            *offset = position;
            return ITF_OK;
        }
        if (buffer[position / 4 + 1] < 0)
            break;
        position += 8 + buffer[position / 4 + 1];
    }
    return ITF_ERROR_CODE_NOT_FOUND;
}

/* ---------------------------------------------------------------- channel calls */

int itf_ethNamingInitOpenParameter(ITF_OpenParameter *parameter)
{
    memset(parameter, 0, sizeof *parameter);
    parameter->PortDevice = 1003;
    memset(&parameter->IPAddressDevice, 255, sizeof parameter->IPAddressDevice);
    return ITF_OK;
}

int itf_ethNamingOpen(ITF_OpenParameter *parameter)
{
    return open_channel(parameter->IPAddressDevice);
}

int itf_ethNamingClose(int *handle)
{
    Channel *ch = channel(*handle);
    if (!ch)
        return ITF_ERROR_CH_HANDLE;
    free_list(ch->device, ch->devices);
    free(ch->data);
    memset(ch, 0, sizeof *ch);
    return ITF_OK;
}

int itf_ethNamingSetParameter(int handle, int code, const int *value, int size)
{
    Channel *ch = channel(handle);
    if (!ch)
        return ITF_ERROR_CH_HANDLE;
    if (code < 0 || code >= MAX_PARAMETERS || !value || size != 4)
        return ITF_ERROR_VALUE;
    ch->parameters[code] = *value;
    return ITF_OK;
}

int itf_ethNamingGetParameter(int handle, int code, int *value, int size)
{
    Channel *ch = channel(handle);
    if (!ch)
        return ITF_ERROR_CH_HANDLE;
    if (code < 0 || code >= MAX_PARAMETERS || !value || size != 4)
        return ITF_ERROR_VALUE;
    *value = ch->parameters[code];
    return ITF_OK;
}

int itf_ethNamingSearch(int handle, int *devices, int *max_size)
{
    Channel *ch = channel(handle);
    int i;
    if (!ch)
        return ITF_ERROR_CH_HANDLE;
    search(ch);
    *devices = ch->devices;
    *max_size = 0;
    for (i = 0; i < ch->devices; i++) {
        Buffer b = device_info(ch->device[i]);
        /* Room for values that grow after the search, such as a longer NetBIOS name. */
        if (b.words * 4 + 256 > *max_size)
            *max_size = b.words * 4 + 256;
        free(b.word);
    }
    return ITF_OK;
}

int itf_ethNamingSearchAll(int handle, int *devices, int *max_size)
{
    return itf_ethNamingSearch(handle, devices, max_size);
}

int itf_ethNamingUpdateInfo(int handle, int index)
{
    int code;
    device_at(handle, index, &code);
    return code;
}

int itf_ethNamingGetInfo(int handle, int index, int *data, int size, int *read)
{
    int code;
    const char *device = device_at(handle, index, &code);
    Buffer b;
    if (!device)
        return code;
    b = device_info(device);
    *read = b.words * 4;
    if (size < b.words * 4 || !data)
        code = ITF_ERROR_DIMENSION;
    else
        memcpy(data, b.word, (size_t)b.words * 4);
    free(b.word);
    return code;
}

/* The TSK write mode that naming.ini gives (TSKWriteMode), else whole files at once. */
static int tsk_write_mode(const char *device)
{
    char text[64];
    return device_value(device, "TSKWriteMode", text, sizeof text) ? atoi(text) : TSK_WRITE_ALL_ASYNC;
}

/* After a flash command, a device leaves as many status reads unanswered as its naming.ini gives
   as LostStatusAnswers. */
static void lose_status_answers(const char *device)
{
    char text[64];
    snprintf(lost_device, sizeof lost_device, "%s", device);
    lost_answers = device_value(device, "LostStatusAnswers", text, sizeof text) ? atoi(text) : 0;
}

int itf_ethNamingReadStatus(int handle, int index, ITF_NamingStatus *status)
{
    int code;
    const char *device = device_at(handle, index, &code);
    if (!device)
        return code;
    if (lost_answers > 0 && strcmp(device, lost_device) == 0) {
        lost_answers--;
        return ITF_ERROR_TIMEOUT;
    }
    status->TSKWriteMode = tsk_write_mode(device);
    status->Status = DEVICE_READY;
    return ITF_OK;
}

int itf_ethNamingResetDevice(int handle, int index)
{
    int code;
    device_at(handle, index, &code);
    return code;
}

int itf_ethNamingShutDown(int handle, int index)
{
    int code;
    const char *device = device_at(handle, index, &code);
    if (!device)
        return code;
    shut_down = realloc(shut_down, sizeof(char *) * (size_t)(shut_down_count + 1));
    shut_down[shut_down_count++] = strdup(device);
    return ITF_OK;
}

int itf_ethNamingFreeMemory(int handle, int index)
{
    int code;
    device_at(handle, index, &code);
    return code;
}

/* OK for a MAC that an answering device has, or for FF:FF:FF:FF:FF:FF. */
int itf_ethNamingLinker(int handle, const ITF_MacAddress *mac)
{
    static const unsigned char all[6] = {255, 255, 255, 255, 255, 255};
    int count, i, found = 0;
    char **list;
    if (!channel(handle))
        return ITF_ERROR_CH_HANDLE;
    if (memcmp(mac, all, 6) == 0)
        return ITF_OK;
    list = list_devices(&count);
    for (i = 0; i < count && !found; i++) {
        char text[64];
        ITF_MacAddress own;
        found = device_value(list[i], "MAC", text, sizeof text) && parse_mac(text, &own) && memcmp(&own, mac, 6) == 0;
    }
    free_list(list, count);
    return found ? ITF_OK : ITF_ERROR_TIMEOUT;
}

int itf_ethNamingDigitalIO(int handle, int index, int state)
{
    int code;
    const char *device = device_at(handle, index, &code);
    char path[PATH_MAX], text[32];
    if (!device)
        return code;
    device_path(path, device, "outputs");
    snprintf(text, sizeof text, "%d\r\n", state);
    return write_file(path, text, (int)strlen(text)) ? ITF_OK : ITF_ERROR;
}

/* ---------------------------------------------------------------- date and time */

int itf_ethNamingReadDate(int handle, int index, ITF_Date *date)
{
    int code, ms;
    const char *device = device_at(handle, index, &code);
    struct tm local;
    if (!device)
        return code;
    device_time(device, &local, &ms);
    fill_date(&local, date);
    return ITF_OK;
}

int itf_ethNamingWriteDate(int handle, int index, const ITF_Date *date)
{
    int code, ms;
    const char *device = device_at(handle, index, &code);
    struct tm local;
    if (!device)
        return code;
    device_time(device, &local, &ms);
    local.tm_mday = date->dDay;
    local.tm_mon = date->dMonth - 1;
    local.tm_year = date->dYear - 1900;
    set_device_time(device, &local, ms);
    return ITF_OK;
}

int itf_ethNamingReadTime(int handle, int index, ITF_Time *time)
{
    int code, ms;
    const char *device = device_at(handle, index, &code);
    struct tm local;
    if (!device)
        return code;
    device_time(device, &local, &ms);
    fill_time(&local, ms, time);
    return ITF_OK;
}

int itf_ethNamingWriteTime(int handle, int index, const ITF_Time *time)
{
    int code, ms;
    const char *device = device_at(handle, index, &code);
    struct tm local;
    if (!device)
        return code;
    device_time(device, &local, &ms);
    local.tm_hour = time->tHour;
    local.tm_min = time->tMinute;
    local.tm_sec = time->tSecond;
    set_device_time(device, &local, time->tMillisecond);
    return ITF_OK;
}

/* Adds ms milliseconds to a local date and time. */
int itf_DiffSystemTime(SYSTEMTIME *out, const SYSTEMTIME *in, double ms)
{
    struct tm local;
    long long t;
    time_t seconds;
    memset(&local, 0, sizeof local);
    local.tm_year = in->wYear - 1900;
    local.tm_mon = in->wMonth - 1;
    local.tm_mday = in->wDay;
    local.tm_hour = in->wHour;
    local.tm_min = in->wMinute;
    local.tm_sec = in->wSecond;
    local.tm_isdst = -1;
    t = (long long)mktime(&local) * 1000 + in->wMilliseconds + (long long)ms;
    seconds = (time_t)(t / 1000);
    if (t % 1000 < 0)
        seconds--;
    localtime_r(&seconds, &local);
    out->wYear = (short)(local.tm_year + 1900);
    out->wMonth = (short)(local.tm_mon + 1);
    out->wDayOfWeek = (short)local.tm_wday;
    out->wDay = (short)local.tm_mday;
    out->wHour = (short)local.tm_hour;
    out->wMinute = (short)local.tm_min;
    out->wSecond = (short)local.tm_sec;
    out->wMilliseconds = (short)(((t % 1000) + 1000) % 1000);
    return ITF_OK;
}

/* ---------------------------------------------------------------- the flash file system */

static int file_path(char *out, const char *device, const char *name)
{
    char folder[PATH_MAX];
    device_path(folder, device, "files");
    mkdir(folder, 0755);
    return snprintf(out, PATH_MAX, "%s/%s", folder, name) < PATH_MAX;
}

/* One line a file (size right-aligned in 8 characters, then the name), a blank line, a count. */
int itf_ethNamingAsynchDir(int handle, int index)
{
    int code, count = 0, i;
    const char *device = device_at(handle, index, &code);
    char folder[PATH_MAX], **names = NULL, *listing;
    size_t length = 64;
    struct dirent *entry;
    DIR *dir;
    if (!device)
        return code;
    device_path(folder, device, "files");
    if ((dir = opendir(folder))) {
        while ((entry = readdir(dir))) {
            char path[2 * PATH_MAX];
            struct stat st;
            snprintf(path, sizeof path, "%s/%s", folder, entry->d_name);
            if (stat(path, &st) != 0 || !S_ISREG(st.st_mode))
                continue;
            names = realloc(names, sizeof(char *) * (size_t)(count + 1));
            names[count] = malloc(strlen(entry->d_name) + 24);
            sprintf(names[count], "%8lld%s\r\n", (long long)st.st_size, entry->d_name);
            length += strlen(names[count++]);
        }
        closedir(dir);
    }
    qsort(names, (size_t)count, sizeof(char *), compare_listing);
    listing = malloc(length);
    listing[0] = 0;
    for (i = 0; i < count; i++)
        strcat(listing, names[i]);
    sprintf(listing + strlen(listing), "\r\n%d file(s)\r\n", count);
    free_list(names, count);
    finish(channel(handle), ITF_OK, (unsigned char *)listing, (int)strlen(listing));
    return ITF_OK;
}

int itf_ethNamingReadFile(int handle, int index, const char *name, unsigned char *data, int size, int *read)
{
    int code, length;
    const char *device = device_at(handle, index, &code);
    char path[PATH_MAX], *content;
    if (!device)
        return code;
    if (!file_path(path, device, name) || !(content = read_file(path, &length)))
        return ITF_ERROR_FILE_NOT_FOUND;
    *read = length;
    if (size < length || (length > 0 && !data))
        code = ITF_ERROR_DIMENSION;
    else
        memcpy(data, content, (size_t)length);
    free(content);
    return code;
}

int itf_ethNamingAsynchWriteFileAsynch(int handle, int index, const char *name, const unsigned char *data, int size)
{
    int code;
    const char *device = device_at(handle, index, &code);
    char path[PATH_MAX];
    Channel *ch;
    if (!device)
        return code;
    if (!file_path(path, device, name) || !write_file(path, data, size))
        return ITF_ERROR;
    ch = channel(handle);
    finish(ch, ITF_OK, NULL, 0);
    ch->status.BytesToWrite = ch->status.BytesWritten = size;
    return ITF_OK;
}

int itf_ethNamingDeleteFile(int handle, int index, const char *name)
{
    int code;
    const char *device = device_at(handle, index, &code);
    char path[PATH_MAX];
    if (!device)
        return code;
    if (!file_path(path, device, name) || unlink(path) != 0)
        return ITF_ERROR_FILE_NOT_FOUND;
    return ITF_OK;
}

int itf_ethNamingFormatFFS(int handle, int index)
{
    int code;
    const char *device = device_at(handle, index, &code);
    char folder[PATH_MAX];
    struct dirent *entry;
    DIR *dir;
    if (!device)
        return code;
    device_path(folder, device, "files");
    if ((dir = opendir(folder))) {
        while ((entry = readdir(dir))) {
            char path[2 * PATH_MAX];
            struct stat st;
            snprintf(path, sizeof path, "%s/%s", folder, entry->d_name);
            if (stat(path, &st) == 0 && S_ISREG(st.st_mode))
                unlink(path);
        }
        closedir(dir);
    }
    lose_status_answers(device);
    return ITF_OK;
}

int itf_ethNamingDefragFFS(int handle, int index)
{
    int code;
    const char *device = device_at(handle, index, &code);
    if (device)
        lose_status_answers(device);
    return code;
}

/* ---------------------------------------------------------------- TSK programs */

/* Starts sending a TSK file; AsynchGetStatus reports its progress over several reads. A device
   in block write mode takes it only in packets: a whole file sent to it ends with an error. */
static int write_tsk(int handle, int index, const char *pc_path, int whole)
{
    int code, size;
    const char *device = device_at(handle, index, &code);
    Channel *ch = channel(handle);
    char *content;
    if (!device)
        return code;
    if (whole && tsk_write_mode(device) == TSK_WRITE_BLOCK) {
        finish(ch, ITF_ERROR, NULL, 0);
        return ITF_ERROR;
    }
    if (!(content = read_file(pc_path, &size)))
        return ITF_ERROR_FILE_NOT_FOUND;
    finish(ch, ITF_OK, (unsigned char *)content, size);
    memset(&ch->status, 0, sizeof ch->status);
    ch->status.BytesToWrite = size;
    snprintf(ch->tsk_device, sizeof ch->tsk_device, "%s", device);
    return ITF_OK;
}

int itf_ethNamingAsynchWriteTsk(int handle, int index, const char *pc_path)
{
    return write_tsk(handle, index, pc_path, 1);
}

int itf_ethNamingAsynchPacketWriteTsk(int handle, int index, const char *pc_path, int packet_size)
{
    (void)packet_size;
    return write_tsk(handle, index, pc_path, 0);
}

int itf_ethNamingReadTsk(int handle, int index, const char *pc_path)
{
    int code, size;
    const char *device = device_at(handle, index, &code);
    char path[PATH_MAX], *content;
    if (!device)
        return code;
    device_path(path, device, "program.tsk");
    if (!(content = read_file(path, &size)))
        return ITF_ERROR_FILE_NOT_FOUND;
    code = write_file(pc_path, content, size) ? ITF_OK : ITF_ERROR;
    free(content);
    return code;
}

/* ---------------------------------------------------------------- asynchronous results */

int itf_ethNamingAsynchGetStatus(int handle, ITF_AsynchStatus *status)
{
    Channel *ch = channel(handle);
    if (!ch)
        return ITF_ERROR_CH_HANDLE;
    if (ch->tsk_device[0] && !ch->status.IsFinished) {
        ch->status.BytesWritten += ch->status.BytesToWrite / 4 + 1;
        if (ch->status.BytesWritten >= ch->status.BytesToWrite) {
            char path[PATH_MAX];
            ch->status.BytesWritten = ch->status.BytesToWrite;
            ch->status.IsFinished = 1;
            device_path(path, ch->tsk_device, "program.tsk");
            ch->status.Status = write_file(path, ch->data, ch->data_size) ? ITF_OK : ITF_ERROR;
        }
    }
    *status = ch->status;
    return ITF_OK;
}

int itf_ethNamingAsynchGetData(int handle, unsigned char *data, int size, int *read)
{
    Channel *ch = channel(handle);
    if (!ch)
        return ITF_ERROR_CH_HANDLE;
    *read = ch->data_size;
    if (size < ch->data_size || (ch->data_size > 0 && !data))
        return ITF_ERROR_DIMENSION;
    memcpy(data, ch->data, (size_t)ch->data_size);
    return ITF_OK;
}

/* ---------------------------------------------------------------- error lists */

static void put_text(unsigned char *at, int size, const char *text)
{
    memset(at, 0, (size_t)size);
    memcpy(at, text, strnlen(text, (size_t)size - 1));
}

static int header_number(const char *device, const char *key)
{
    char text[64];
    return device_value(device, key, text, sizeof text) ? atoi(text) : 0;
}

/* The header (texts and numbers from naming.ini) and up to `count` 128-byte error records. */
static int read_errors(int handle, int index, int count)
{
    int code, size = 0, records = 0;
    const char *device = device_at(handle, index, &code);
    char path[PATH_MAX], text[256], *content, *line, *next;
    unsigned char *data;
    if (!device)
        return code;
    device_path(path, device, "errors.txt");
    content = read_file(path, &size);
    data = calloc(1, ERROR_HEADER + (size_t)count * ERROR_RECORD);
    for (line = content; line && records < count; line = next) {
        unsigned char *r = data + ERROR_HEADER + records * ERROR_RECORD;
        char *field[5] = {0};
        int n = 0, number;
        next = strchr(line, '\n');
        if (next)
            *next++ = 0;
        if (!*trim(line))
            continue;
        for (field[n++] = line; n < 5 && (field[n] = strchr(field[n - 1], ';')); n++)
            *field[n]++ = 0;
        number = atoi(field[0]);
        memcpy(r + 64, &number, 4);
        put_text(r, 64, field[1] ? trim(field[1]) : "");
        put_text(r + 68, 32, field[2] ? trim(field[2]) : "");
        number = field[3] ? atoi(field[3]) : 0;
        memcpy(r + 100, &number, 4);
        number = field[4] ? atoi(field[4]) : 0;
        memcpy(r + 104, &number, 4);
        records++;
    }
    free(content);

    put_text(data, 40, device_value(device, "ProgramDescription", text, sizeof text) ? text : "");
    put_text(data + 40, 16, device_value(device, "ProgramDate", text, sizeof text) ? text : "");
    put_text(data + 56, 12, device_value(device, "ProgramTime", text, sizeof text) ? text : "");
    {
        int header[9] = {records, header_number(device, "MaxErrorEvent"), header_number(device, "SystemTimer"),
                         header_number(device, "FreeMemory"), header_number(device, "AllocatedMemory"),
                         header_number(device, "FreeStack"), 0, 0, records};
        memcpy(data + 68, header, sizeof header);
    }
    finish(channel(handle), ITF_OK, data, ERROR_HEADER + records * ERROR_RECORD);
    return ITF_OK;
}

int itf_ethNamingAsynchReadErrors(int handle, int index, int count)
{
    return read_errors(handle, index, count);
}

int itf_ethNamingAsynchReadErrorsNIOSM12(int handle, int index, int count)
{
    return read_errors(handle, index, count);
}

int itf_ethNamingResetErrors(int handle, int index)
{
    int code;
    const char *device = device_at(handle, index, &code);
    char path[PATH_MAX];
    if (!device)
        return code;
    device_path(path, device, "errors.txt");
    return write_file(path, "", 0) ? ITF_OK : ITF_ERROR;
}

/* ---------------------------------------------------------------- images */

/* Opens a channel to the one device with the IP given. */
int itf_OpenChannel(const char *ip, int *handle, int *rack, int *info, int *info_count, int buffer_size)
{
    ITF_AddressIP target;
    Channel *ch;
    (void)rack; (void)info; (void)info_count; (void)buffer_size;
    *handle = 0;
    if (!parse_ip(ip, &target))
        return ITF_ERROR_VALUE;
    *handle = open_channel(target);
    if (!(ch = channel(*handle)))
        return ITF_ERROR;
    search(ch);
    return ch->devices > 0 ? ITF_OK : ITF_ERROR_TIMEOUT;
}

int itf_ethWethReadImage(int handle, int index, unsigned char *data, int size, int *read)
{
    int code, length;
    const char *device = device_at(handle, 0, &code);
    char path[PATH_MAX], *content;
    (void)index;
    if (!device)
        return code;
    device_path(path, device, "image");
    if (!(content = read_file(path, &length)))
        return ITF_ERROR_FILE_NOT_FOUND;
    *read = length;
    if (size < length || !data)
        code = ITF_ERROR_DIMENSION;
    else
        memcpy(data, content, (size_t)length);
    free(content);
    return code;
}
