/*
 * Stand-in for the native layer of the tine client library (libtine.so) and for the servers
 * behind it. It keeps the structure registry, converts values between the formats TDataType
 * uses, and answers links from a property store on disk instead of the network:
 * address /CTX/SERVER[/DEVICE] with property P is the file CTX/SERVER[/DEVICE]/P in the folder
 * named by the environment variable TINE_STORE (default /tmp/tine-store). An entry is a header
 * (format, number of elements, element size, 16 character tag) followed by the element bytes.
 * A link that asks for output reads the entry; one with input only stores it; one with neither
 * stores an empty entry, so that a command such as RESTART leaves a trace. As the state server
 * does, a write to STATELIST or PROCLIST merges its records into the stored ones by name, and a
 * read of P.NAM that no entry answers lists the devices below the address that hold P.
 */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <dirent.h>
#include <sys/stat.h>

typedef struct {
    uint32_t dArrayLength;
    int16_t dFormat;
    int32_t dStamp;
    int32_t sysStamp;
    double dTimeStamp;
    char dTag[16];
    void *data;
} DTYPE;

typedef struct {
    int32_t prpSize;
    int16_t prpFormat;
} PrpQueryStruct;

typedef struct {
    int32_t format;
    uint32_t length;
    uint32_t elemSize;
    char tag[16];
} EntryHeader;

enum { fDOUBLE = 0, fINT16 = 1, fBYTE = 2, fINT32 = 3, fCHAR = 4, fFLOAT = 5, fINT64 = 6,
       fTAGGED = 7, fBOOL = 33, fNAME64 = 36, fINVALID = 255,
       /* unsigned sources of the Put calls, known only here */
       fUINT16 = 1001, fUINT32 = 1003 };

#define ERR_INVALID_FORMAT 2
#define ERR_INVALID_ARGUMENT 23
#define ERR_NO_ENTRY 53 /* the entry does not exist: no such server, device or property */

#define FMT(d) ((d)->dFormat % 256)

static struct { char name[64]; int size; } structs[256];
static int nstructs;

int RegisterStruct(const char *name, int size)
{
    int i;
    for (i = 0; i < nstructs && strcmp(structs[i].name, name) != 0; i++)
        ;
    if (i == nstructs) {
        if (nstructs == 256)
            return ERR_INVALID_ARGUMENT;
        snprintf(structs[nstructs++].name, sizeof structs[i].name, "%s", name);
    }
    structs[i].size = size;
    return 0;
}

/* the registered size of a structure by its name or by its (16 character) tag; 0 if unknown */
static int struct_size(const char *name, size_t n)
{
    for (int i = 0; name && i < nstructs; i++)
        if (strncmp(structs[i].name, name, n) == 0)
            return structs[i].size;
    return 0;
}

int GetStructSize(const char *name)
{
    return struct_size(name, sizeof structs[0].name);
}

static int format_size(int f)
{
    switch (f) {
    case fBYTE: case fCHAR: case fTAGGED: case fBOOL: case 57: return 1;
    case fINT16: case fUINT16: return 2;
    case fINT32: case fUINT32: case fFLOAT: return 4;
    case fDOUBLE: case fINT64: case 8: case 14: case 15: case 31: return 8;
    case 9: case 27: case 29: case 30: case 34: case 35: case 40: return 16;
    case 18: case 20: case 25: case 26: case 43: return 12;
    case 10: case 42: case 48: return 24;
    case 13: case 41: return 32;
    case 19: case 44: return 48;
    case 21: return 20;
    case 22: return 36;
    case 23: return 52;
    case 24: return 96;
    case 36: return 64;
    case 37: return 68;
    case 45: return 80;
    case 49: return 88;
    case 54: return 72;
    default: return 0;
    }
}

static int element_size(const DTYPE *d)
{
    return FMT(d) == fTAGGED ? struct_size(d->dTag, sizeof d->dTag) : format_size(FMT(d));
}

static int is_number(int f)
{
    return f == fDOUBLE || f == fFLOAT || f == fINT16 || f == fINT32 || f == fINT64 || f == fBYTE
        || f == fBOOL || f == fUINT16 || f == fUINT32;
}

static void get_number(const void *p, int f, int i, double *d, long long *l)
{
    switch (f) {
    case fDOUBLE: *d = ((const double *)p)[i]; *l = (long long)*d; return;
    case fFLOAT: *d = ((const float *)p)[i]; *l = (long long)*d; return;
    case fINT16: *l = ((const int16_t *)p)[i]; break;
    case fUINT16: *l = ((const uint16_t *)p)[i]; break;
    case fINT32: *l = ((const int32_t *)p)[i]; break;
    case fUINT32: *l = ((const uint32_t *)p)[i]; break;
    case fINT64: *l = ((const int64_t *)p)[i]; break;
    default: *l = ((const uint8_t *)p)[i]; break;
    }
    *d = (double)*l;
}

static void put_number(void *p, int f, int i, double d, long long l)
{
    switch (f) {
    case fDOUBLE: ((double *)p)[i] = d; break;
    case fFLOAT: ((float *)p)[i] = (float)d; break;
    case fINT16: case fUINT16: ((int16_t *)p)[i] = (int16_t)l; break;
    case fINT32: case fUINT32: ((int32_t *)p)[i] = (int32_t)l; break;
    case fINT64: ((int64_t *)p)[i] = l; break;
    case fBOOL: ((uint8_t *)p)[i] = l != 0; break;
    default: ((uint8_t *)p)[i] = (uint8_t)l; break;
    }
}

/* copies n elements from src (format sf) to dst (format df) starting at element doff of dst */
static int convert(const void *src, int sf, void *dst, int df, int doff, int n)
{
    double d;
    long long l;
    if (n <= 0)
        return 0;
    if (sf == df) {
        memcpy((char *)dst + (size_t)doff * format_size(df), src, (size_t)n * format_size(df));
        return 0;
    }
    if (!is_number(sf) || !is_number(df))
        return ERR_INVALID_FORMAT;
    for (int i = 0; i < n; i++) {
        get_number(src, sf, i, &d, &l);
        put_number(dst, df, doff + i, d, l);
    }
    return 0;
}

/* reads at most num values of d into out (format of), from element offset of out on */
static int get_values(DTYPE *d, void *out, int of, int num, int offset)
{
    if (d == NULL || d->data == NULL || out == NULL || num < 0 || offset < 0)
        return ERR_INVALID_ARGUMENT;
    return convert(d->data, FMT(d), out, of % 256, offset, num < (int)d->dArrayLength ? num : (int)d->dArrayLength);
}

/* writes at most num values of in (format sf) into d, from element offset of d on */
static int put_values(DTYPE *d, const void *in, int sf, int num, int offset)
{
    int room;
    if (d == NULL || d->data == NULL || in == NULL || num < 0 || offset < 0 || offset > (int)d->dArrayLength)
        return ERR_INVALID_ARGUMENT;
    room = (int)d->dArrayLength - offset;
    return convert(in, sf, d->data, FMT(d), offset, num < room ? num : room);
}

int GetValuesAsShort(DTYPE *d, int16_t *out, int num) { return get_values(d, out, fINT16, num, 0); }
int GetValuesAsLong(DTYPE *d, int32_t *out, int num) { return get_values(d, out, fINT32, num, 0); }
int GetValuesAsFloat(DTYPE *d, float *out, int num) { return get_values(d, out, fFLOAT, num, 0); }
int GetValuesAsDouble(DTYPE *d, double *out, int num) { return get_values(d, out, fDOUBLE, num, 0); }
int GetValuesAsByte(DTYPE *d, uint8_t *out, int num) { return get_values(d, out, fBYTE, num, 0); }
int GetValuesAsStringEx(DTYPE *d, char *out, short fmt, int num, int offset) { return get_values(d, out, fmt, num, offset); }
int GetValuesAsAny(DTYPE *d, void *out, short fmt, int siz, int num, int offset) { (void)siz; return get_values(d, out, fmt, num, offset); }

int PutValuesFromByteEx(DTYPE *d, const uint8_t *in, int num, int offset) { return put_values(d, in, fBYTE, num, offset); }
int PutValuesFromShortEx(DTYPE *d, const int16_t *in, int num, int offset) { return put_values(d, in, fINT16, num, offset); }
int PutValuesFromUnsignedShortEx(DTYPE *d, const uint16_t *in, int num, int offset) { return put_values(d, in, fUINT16, num, offset); }
int PutValuesFromLongEx(DTYPE *d, const int32_t *in, int num, int offset) { return put_values(d, in, fINT32, num, offset); }
int PutValuesFromUnsignedLongEx(DTYPE *d, const uint32_t *in, int num, int offset) { return put_values(d, in, fUINT32, num, offset); }
int PutValuesFromFloatEx(DTYPE *d, const float *in, int num, int offset) { return put_values(d, in, fFLOAT, num, offset); }
int PutValuesFromDoubleEx(DTYPE *d, const double *in, int num, int offset) { return put_values(d, in, fDOUBLE, num, offset); }
int PutValuesFromAny(DTYPE *d, const void *in, short fmt, int dims, int siz, int num, int offset)
{
    (void)dims; (void)siz;
    return put_values(d, in, fmt % 256, num, offset);
}

/* the text's characters, at most num of them */
int PutValuesFromString(DTYPE *d, const char *text, short fmt, int num, int offset)
{
    int len = text ? (int)strlen(text) : 0;
    return put_values(d, text, fmt % 256, num < len ? num : len, offset);
}

/* the entry's file: each part of the address, then the property */
static int entry_path(const char *devName, const char *devProperty, char *path, size_t size)
{
    const char *dir = getenv("TINE_STORE");
    char parts[4096], *part, *rest;
    size_t n;
    if (devName == NULL || devProperty == NULL || *devProperty == 0)
        return ERR_INVALID_ARGUMENT;
    n = (size_t)snprintf(path, size, "%s", dir ? dir : "/tmp/tine-store");
    snprintf(parts, sizeof parts, "%s", devName);
    for (part = strtok_r(parts, "/", &rest); part && n < size; part = strtok_r(NULL, "/", &rest))
        n += (size_t)snprintf(path + n, size - n, "/%s", part);
    if (n < size)
        n += (size_t)snprintf(path + n, size - n, "/%s", devProperty);
    return n < size ? 0 : ERR_INVALID_ARGUMENT;
}

static void make_folders(char *path)
{
    for (char *p = strchr(path + 1, '/'); p; p = strchr(p + 1, '/')) {
        *p = 0;
        mkdir(path, 0777);
        *p = '/';
    }
}

static int read_header(const char *path, FILE **f, EntryHeader *h)
{
    if ((*f = fopen(path, "rb")) == NULL)
        return ERR_NO_ENTRY;
    if (fread(h, sizeof *h, 1, *f) != 1) {
        fclose(*f);
        return ERR_NO_ENTRY;
    }
    return 0;
}

/* gives d at most its capacity of the n elements in buf, and the number of elements that came */
static int deliver(DTYPE *d, const char *buf, int format, uint32_t elemSize, int n)
{
    int status = 0, es = element_size(d);
    if ((uint32_t)n > d->dArrayLength)
        n = (int)d->dArrayLength;
    if (format == FMT(d))
        for (int i = 0; i < n; i++)
            memcpy((char *)d->data + (size_t)i * es, buf + (size_t)i * elemSize, elemSize < (uint32_t)es ? elemSize : (uint32_t)es);
    else if (n > 0)
        status = convert(buf, format, d->data, FMT(d), 0, n);
    if (status == 0)
        d->dArrayLength = (uint32_t)n;
    return status;
}

/* reads the entry into d, at most its capacity */
static int read_entry(const char *path, DTYPE *d)
{
    EntryHeader h;
    FILE *f;
    char *buf;
    int status, n = (int)d->dArrayLength;
    if (d->data == NULL || element_size(d) == 0)
        return ERR_INVALID_ARGUMENT;
    if ((status = read_header(path, &f, &h)) != 0)
        return status;
    if (h.length < (uint32_t)n)
        n = (int)h.length;
    buf = calloc((size_t)n + 1, h.elemSize + 1);
    if (fread(buf, h.elemSize, (size_t)n, f) != (size_t)n)
        status = ERR_INVALID_ARGUMENT;
    else
        status = deliver(d, buf, h.format, h.elemSize, n);
    free(buf);
    fclose(f);
    return status;
}

static int by_name(const void *a, const void *b)
{
    return strcmp(a, b);
}

/* answers path, ADDRESS/P.NAM, with the sorted names (NAME64) of the devices below ADDRESS that hold an entry P */
static int read_names(const char *path, DTYPE *d)
{
    char dir[4096], entry[8192], *buf = NULL;
    const char *prp = strrchr(path, '/') + 1;
    struct dirent *e;
    struct stat st;
    DIR *dp;
    int n = 0, status;
    snprintf(dir, sizeof dir, "%.*s", (int)(prp - 1 - path), path);
    if ((dp = opendir(dir)) == NULL)
        return ERR_NO_ENTRY;
    while ((e = readdir(dp)) != NULL) {
        snprintf(entry, sizeof entry, "%s/%s/%.*s", dir, e->d_name, (int)strlen(prp) - 4, prp);
        if (e->d_name[0] == '.' || stat(entry, &st) != 0 || !S_ISREG(st.st_mode))
            continue;
        buf = realloc(buf, (size_t)(n + 1) * 64);
        memset(buf + (size_t)n * 64, 0, 64);
        snprintf(buf + (size_t)n++ * 64, 64, "%.63s", e->d_name);
    }
    closedir(dp);
    qsort(buf, (size_t)n, 64, by_name);
    status = n == 0 ? ERR_NO_ENTRY : deliver(d, buf, fNAME64, 64, n);
    free(buf);
    return status;
}

/* stores d (its format, length, tag and bytes), or an empty entry when d is NULL */
static int write_entry(char *path, const DTYPE *d)
{
    EntryHeader h;
    FILE *f;
    memset(&h, 0, sizeof h);
    h.format = fINVALID;
    if (d != NULL) {
        h.format = FMT(d);
        h.length = d->dArrayLength;
        h.elemSize = (uint32_t)element_size(d);
        memcpy(h.tag, d->dTag, sizeof h.tag);
        if (h.elemSize == 0 || (d->data == NULL && h.length > 0))
            return ERR_INVALID_FORMAT;
    }
    make_folders(path);
    if ((f = fopen(path, "wb")) == NULL)
        return ERR_NO_ENTRY;
    fwrite(&h, sizeof h, 1, f);
    if (h.length > 0)
        fwrite(d->data, h.elemSize, h.length, f);
    fclose(f);
    return 0;
}

/* merges the records of d into the stored entry by name (a record's first 64 bytes): a stored
 * record of that name is replaced, a new name is appended, the others stay */
static int merge_entry(char *path, const DTYPE *d)
{
    EntryHeader h;
    FILE *f;
    DTYPE merged = *d;
    char *buf, *rec;
    uint32_t i, k, es = (uint32_t)element_size(d);
    int status, stored;
    if (read_header(path, &f, &h) != 0)
        return write_entry(path, d);
    buf = calloc((size_t)h.length + d->dArrayLength + 1, es + 1);
    stored = h.format == FMT(d) && h.elemSize == es && fread(buf, es, h.length, f) == h.length;
    fclose(f);
    if (!stored) {
        free(buf);
        return write_entry(path, d);
    }
    for (i = 0; i < d->dArrayLength; i++) {
        rec = (char *)d->data + (size_t)i * es;
        for (k = 0; k < h.length && strncmp(buf + (size_t)k * es, rec, 64) != 0; k++)
            ;
        memcpy(buf + (size_t)k * es, rec, es);
        if (k == h.length)
            h.length++;
    }
    merged.data = buf;
    merged.dArrayLength = h.length;
    status = write_entry(path, &merged);
    free(buf);
    return status;
}

int ExecLink(const char *devName, const char *devProperty, DTYPE *dout, DTYPE *din, short mode, int timeout)
{
    char path[4096];
    size_t len;
    int status = entry_path(devName, devProperty, path, sizeof path);
    (void)mode; (void)timeout;
    if (status != 0)
        return status;
    if (dout != NULL && FMT(dout) != fINVALID) {
        status = read_entry(path, dout);
        len = strlen(devProperty);
        if (status == ERR_NO_ENTRY && len > 4 && strcmp(devProperty + len - 4, ".NAM") == 0)
            status = read_names(path, dout);
        return status;
    }
    if (din != NULL && FMT(din) != fINVALID && (strcmp(devProperty, "STATELIST") == 0 || strcmp(devProperty, "PROCLIST") == 0))
        return merge_entry(path, din);
    return write_entry(path, din != NULL && FMT(din) != fINVALID ? din : NULL);
}

/* answers a stored entry's number of elements and format */
int GetPropertyInformation(const char *srvName, const char *devProperty, PrpQueryStruct *prpList, int *count)
{
    char path[4096];
    EntryHeader h;
    FILE *f;
    int status = entry_path(srvName, devProperty, path, sizeof path);
    if (status == 0 && (prpList == NULL || *count < 1))
        status = ERR_INVALID_ARGUMENT;
    if (status == 0 && (status = read_header(path, &f, &h)) == 0) {
        fclose(f);
        prpList[0].prpSize = (int32_t)h.length;
        prpList[0].prpFormat = (int16_t)h.format;
        *count = 1;
    }
    return status;
}
