/* Stand-in for the native DSS library heclib50.dll, built as libheclib50.so beside wmsdssnew.exe.
 * Only the routines dsslib calls, with the argument layout of its Declares (each string followed by
 * its length). One DSS file is open at a time. It is a plain text file of this stand-in's own:
 *   line 1: "# DSS stand-in file"
 *   then one block per record, each field on its own line:
 *   RTS, pathname, units, type, count, then count lines "<seconds from 01JAN1900 0000> <value>"
 *   PD, pathname, units 1, type 1, units 2, type 2, ordinates, curves, then ordinates * (curves + 1)
 *       lines of one value (the ordinates, then each curve)
 * Fortran units are plain files: FORTRANOPEN_ opens one, ZSET_("MUNIT") picks the message unit,
 * ZOPNCA_ opens the catalog "<dss file less its 3-letter extension>dsc" that ZCAT_ writes.
 * File names come as the caller wrote them: backslashes are turned into slashes. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>

#define HEADER "# DSS stand-in file"
#define MISSING -901.0f
#define NOREC -902.0f

typedef struct {
    int pd;                                 /* 0 regular time series, 1 paired data */
    char path[400], u1[64], t1[64], u2[64], t2[64];
    int n, nord, ncurve;                    /* n values; paired data has nord * (ncurve + 1) */
    long long *t;                           /* time series: seconds from 01JAN1900 0000 */
    float *v;
} Rec;

static FILE *units[100];
static int munit = 6;
static char dssname[1024];
static Rec *recs;
static int nrecs;

/* A Fortran string argument as a C string, trailing blanks and NULs removed. */
static void cstr(char *dst, size_t size, const char *s, int len) {
    size_t n = len < 0 ? 0 : (size_t)len;
    if (n >= size) n = size - 1;
    memcpy(dst, s, n);
    dst[n] = 0;
    n = strnlen(dst, n);
    while (n > 0 && (dst[n - 1] == ' ' || dst[n - 1] == '\t')) n--;
    dst[n] = 0;
}

/* A C string back into a Fortran string argument, padded with blanks. */
static void fstr(char *dst, int len, const char *s) {
    int n = (int)strlen(s);
    for (int i = 0; i < len; i++) dst[i] = i < n ? s[i] : ' ';
}

static void filename(char *dst, size_t size, const char *s, int len) {
    cstr(dst, size, s, len);
    for (char *p = dst; *p; p++) if (*p == '\\') *p = '/';
}

static void msg(const char *text, const char *arg) {
    FILE *f = munit >= 0 && munit < 100 ? units[munit] : NULL;
    if (f) { fprintf(f, " -----DSS--- %s %s\n", text, arg); fflush(f); }
}

static long long days_from_civil(long long y, int m, int d) {
    y -= m <= 2;
    long long era = (y >= 0 ? y : y - 399) / 400;
    long long yoe = y - era * 400;
    long long doy = (153 * (m + (m > 2 ? -3 : 9)) + 2) / 5 + d - 1;
    return era * 146097 + yoe * 365 + yoe / 4 - yoe / 100 + doy - 719468;
}

static void civil_from_days(long long z, int *y, int *m, int *d) {
    z += 719468;
    long long era = (z >= 0 ? z : z - 146096) / 146097;
    long long doe = z - era * 146097;
    long long yoe = (doe - doe / 1460 + doe / 36524 - doe / 146096) / 365;
    long long doy = doe - (365 * yoe + yoe / 4 - yoe / 100);
    long long mp = (5 * doy + 2) / 153;
    *d = (int)(doy - (153 * mp + 2) / 5 + 1);
    *m = (int)(mp < 10 ? mp + 3 : mp - 9);
    *y = (int)(yoe + era * 400 + (*m <= 2));
}

static const long long EPOCH = -25567;      /* days_from_civil(1900, 1, 1) */

/* "05JUN2000" (day of one or two digits, month in any case) and "hhmm" from 0000 to 2400. */
static int dss_time(const char *date, const char *time, long long *secs) {
    static const char *mon[] = {"JAN","FEB","MAR","APR","MAY","JUN","JUL","AUG","SEP","OCT","NOV","DEC"};
    int d, y, hh, mm, m = -1, used = 0;
    char mname[4];
    while (*date == ' ') date++;
    while (*time == ' ') time++;
    if (sscanf(date, "%2d%3[A-Za-z]%4d%n", &d, mname, &y, &used) != 3 || date[used] || strlen(mname) != 3) return 0;
    for (int i = 0; i < 12; i++) if (strcasecmp(mname, mon[i]) == 0) m = i + 1;
    if (m < 0 || d < 1 || d > 31) return 0;
    if (strlen(time) != 4 || !isdigit((unsigned char)time[0]) || !isdigit((unsigned char)time[1])
        || !isdigit((unsigned char)time[2]) || !isdigit((unsigned char)time[3])) return 0;
    hh = (time[0] - '0') * 10 + time[1] - '0';
    mm = (time[2] - '0') * 10 + time[3] - '0';
    if (mm > 59 || hh * 100 + mm > 2400) return 0;
    *secs = (days_from_civil(y, m, d) - EPOCH) * 86400 + hh * 3600LL + mm * 60LL;
    return 1;
}

/* The E part of a pathname ("1HOUR", "15MIN", "1MON"...): a step in seconds, or in months. */
static int interval(const char *path, long long *secs, int *months) {
    static const char *name[] = {"SEC", "MIN", "HOUR", "DAY", "WEEK", "MON", "YEAR"};
    static const long long size[] = {1, 60, 3600, 86400, 604800, 1, 12};
    const char *p = path;
    char e[64];
    int n, used = 0;
    for (int slash = 0; slash < 5; p++) { if (!*p) return 0; if (*p == '/') slash++; }
    const char *end = strchr(p, '/');
    if (!end || end - p >= (long)sizeof e) return 0;
    memcpy(e, p, end - p);
    e[end - p] = 0;
    if (sscanf(e, "%d%n", &n, &used) != 1 || n < 1) return 0;
    for (int i = 0; i < 7; i++)
        if (strcasecmp(e + used, name[i]) == 0) {
            *secs = i < 5 ? n * size[i] : 0;
            *months = i < 5 ? 0 : n * (int)size[i];
            return 1;
        }
    return 0;
}

/* The time of step i of a series starting at start. */
static long long step(long long start, long long secs, int months, int i) {
    if (!months) return start + secs * i;
    long long day = start / 86400, rest = start % 86400;
    int y, m, d, last;
    civil_from_days(day + EPOCH, &y, &m, &d);
    m += months * i;
    y += (m - 1) / 12;
    m = (m - 1) % 12 + 1;
    last = (int)(days_from_civil(m == 12 ? y + 1 : y, m % 12 + 1, 1) - days_from_civil(y, m, 1));
    if (d > last) d = last;
    return (days_from_civil(y, m, d) - EPOCH) * 86400 + rest;
}

static void freerecs(void) {
    for (int i = 0; i < nrecs; i++) { free(recs[i].t); free(recs[i].v); }
    free(recs);
    recs = NULL;
    nrecs = 0;
}

static Rec *find(const char *path) {
    for (int i = 0; i < nrecs; i++) if (strcmp(recs[i].path, path) == 0) return &recs[i];
    return NULL;
}

static Rec *add(const char *path) {
    recs = realloc(recs, (nrecs + 1) * sizeof(Rec));
    Rec *r = &recs[nrecs++];
    memset(r, 0, sizeof *r);
    snprintf(r->path, sizeof r->path, "%s", path);
    return r;
}

static int line(FILE *f, char *buf, int size) {
    if (!fgets(buf, size, f)) return 0;
    buf[strcspn(buf, "\r\n")] = 0;
    return 1;
}

static int load(FILE *f) {
    char buf[512], kind[512];
    if (!line(f, buf, sizeof buf) || strcmp(buf, HEADER) != 0) return 0;
    while (line(f, kind, sizeof kind)) {
        if (kind[0] == '#' || kind[0] == 0) continue;
        if (!line(f, buf, sizeof buf)) return 0;
        Rec *r = add(buf);
        r->pd = strcmp(kind, "PD") == 0;
        if (!line(f, r->u1, sizeof r->u1) || !line(f, r->t1, sizeof r->t1)) return 0;
        if (r->pd) {
            if (!line(f, r->u2, sizeof r->u2) || !line(f, r->t2, sizeof r->t2)) return 0;
            if (!line(f, buf, sizeof buf)) return 0;
            r->nord = atoi(buf);
            if (!line(f, buf, sizeof buf)) return 0;
            r->ncurve = atoi(buf);
            r->n = r->nord * (r->ncurve + 1);
        } else {
            if (!line(f, buf, sizeof buf)) return 0;
            r->n = atoi(buf);
            r->t = malloc((r->n + 1) * sizeof(long long));
        }
        r->v = malloc((r->n + 1) * sizeof(float));
        for (int i = 0; i < r->n; i++) {
            if (!line(f, buf, sizeof buf)) return 0;
            if (r->pd) r->v[i] = strtof(buf, NULL);
            else if (sscanf(buf, "%lld %f", &r->t[i], &r->v[i]) != 2) return 0;
        }
    }
    return 1;
}

static int save(void) {
    FILE *f = fopen(dssname, "w");
    if (!f) return 0;
    fprintf(f, "%s\n", HEADER);
    for (int i = 0; i < nrecs; i++) {
        Rec *r = &recs[i];
        if (r->pd) fprintf(f, "PD\n%s\n%s\n%s\n%s\n%s\n%d\n%d\n", r->path, r->u1, r->t1, r->u2, r->t2, r->nord, r->ncurve);
        else fprintf(f, "RTS\n%s\n%s\n%s\n%d\n", r->path, r->u1, r->t1, r->n);
        for (int j = 0; j < r->n; j++)
            if (r->pd) fprintf(f, "%.9g\n", r->v[j]);
            else fprintf(f, "%lld %.9g\n", r->t[j], r->v[j]);
    }
    return fclose(f) == 0;
}

int FORTRANOPEN_(const char *name, int len, int *unit) {
    char fn[1024];
    filename(fn, sizeof fn, name, len);
    if (*unit < 0 || *unit >= 100) return 1;
    if (units[*unit]) fclose(units[*unit]);
    units[*unit] = fopen(fn, "w");
    return units[*unit] ? 0 : 1;
}

int FORTRANCLOSE_(int *unit) {
    if (*unit < 0 || *unit >= 100 || !units[*unit]) return 1;
    fclose(units[*unit]);
    units[*unit] = NULL;
    return 0;
}

void ZSET_(const char *item, int litem, const char *cval, int lcval, int *ival) {
    char it[16];
    (void)cval; (void)lcval;
    cstr(it, sizeof it, item, litem);
    if (strcasecmp(it, "MUNIT") == 0) munit = *ival;
}

void ZOPEN_(int *ifltab, const char *name, int len, int *istat) {
    FILE *f;
    freerecs();
    ifltab[0] = 0;
    filename(dssname, sizeof dssname, name, len);
    if (!dssname[0]) { *istat = -10; return; }
    if ((f = fopen(dssname, "r")) != NULL) {
        int ok = load(f);
        fclose(f);
        if (!ok) { freerecs(); msg("ZOPEN: Not a DSS file:", dssname); *istat = -3; return; }
        msg("ZOPEN: Existing File Opened, File:", dssname);
    } else {
        if (!save()) { msg("ZOPEN: Unable to create file:", dssname); *istat = -1; return; }
        msg("ZOPEN: New File Opened, File:", dssname);
    }
    ifltab[0] = 1;
    *istat = 0;
}

void ZCLOSE_(int *ifltab) {
    if (ifltab[0]) msg("ZCLOSE: File Closed, File:", dssname);
    ifltab[0] = 0;
    freerecs();
}

void ZOPNCA_(const char *dss, int ldss, int *icunit, int *lgenca, int *lopnca, int *lcatlg,
             int *icdunt, int *lgencd, int *lopncd, int *lcatcd, int *nrec) {
    char fn[1024];
    size_t n;
    (void)lgenca; (void)icdunt; (void)lgencd;
    filename(fn, sizeof fn, dss, ldss);
    n = strlen(fn);
    *lopnca = *lcatlg = *lopncd = *lcatcd = 0;
    *nrec = nrecs;
    if (n < 3 || *icunit < 0 || *icunit >= 100) return;
    strcpy(fn + n - 3, "dsc");
    if (units[*icunit]) fclose(units[*icunit]);
    units[*icunit] = fopen(fn, "w");
    *lopnca = units[*icunit] != NULL;
}

void ZCAT_(int *ifltab, int *icunit, int *icdunt, int *inunit, const char *cinstr, int lcinstr,
           int *labrev, int *ldosrt, int *lcdcat, int *norecs) {
    FILE *f = *icunit >= 0 && *icunit < 100 ? units[*icunit] : NULL;
    (void)icdunt; (void)inunit; (void)cinstr; (void)lcinstr; (void)labrev; (void)ldosrt;
    *lcdcat = 0;
    *norecs = 0;
    if (!f || !ifltab[0]) return;
    /* Ten header lines, then one record a line with its pathname from column 19. */
    fprintf(f, " Catalog of Record Pathnames in File %s\n\n Number of Records: %d\n\n\n\n\n\n", dssname, nrecs);
    fprintf(f, "   Ref.  Data\n Number  Type     Record Pathname\n");
    for (int i = 0; i < nrecs; i++) fprintf(f, "%7d  %-7s  %s\n", i + 1, recs[i].pd ? "PD" : "RTS", recs[i].path);
    fflush(f);
    *norecs = nrecs;
    msg("ZCAT: Catalog written for", dssname);
}

/* The pathname (400 characters) and time window of a regular time series call: 0, or the status
 * code when the file is not open, no value is asked for, or the interval or start can't be read. */
static int rts_window(const int *ifltab, const char *cpath, int lpath, const char *cdate, int ldate,
                      const char *ctime, int ltime, int nvals, char *path, long long *start,
                      long long *secs, int *months) {
    char date[64], time[64];
    cstr(path, 400, cpath, lpath);
    cstr(date, sizeof date, cdate, ldate);
    cstr(time, sizeof time, ctime, ltime);
    if (!ifltab[0]) return 10;
    if (nvals < 1) return 11;
    if (!interval(path, secs, months)) return 12;
    if (!dss_time(date, time, start)) return 15;
    return 0;
}

void ZRRTS_(int *ifltab, const char *cpath, int lpath, const char *cdate, int ldate, const char *ctime,
            int ltime, int *nvals, float *values, char *cunits, int lunits, char *ctype, int ltype,
            int *iofset, int *istat) {
    char path[400];
    long long start, secs;
    int months, found = 0;
    *iofset = 0;
    if ((*istat = rts_window(ifltab, cpath, lpath, cdate, ldate, ctime, ltime, *nvals, path, &start, &secs, &months))) return;
    Rec *r = find(path);
    if (r && r->pd) { *istat = 20; return; }
    for (int i = 0; i < *nvals; i++) {
        long long t = step(start, secs, months, i);
        values[i] = r ? MISSING : NOREC;
        for (int j = 0; r && j < r->n; j++) if (r->t[j] == t) { values[i] = r->v[j]; found++; break; }
    }
    fstr(cunits, lunits, r ? r->u1 : "");
    fstr(ctype, ltype, r ? r->t1 : "");
    *istat = !r ? 5 : found == 0 ? 4 : found < *nvals ? 1 : 0;
    msg("ZRRTS: Read", path);
}

void ZSRTS_(int *ifltab, const char *cpath, int lpath, const char *cdate, int ldate, const char *ctime,
            int ltime, int *nvals, const float *values, const char *cunits, int lunits, const char *ctype,
            int ltype, int *iplan, int *istat) {
    char path[400];
    long long start, secs;
    int months, stored = 0;
    (void)iplan;
    if ((*istat = rts_window(ifltab, cpath, lpath, cdate, ldate, ctime, ltime, *nvals, path, &start, &secs, &months))) return;
    for (int i = 0; i < *nvals; i++) if (values[i] != MISSING) stored++;
    if (!stored) { *istat = 4; return; }
    Rec *r = find(path);
    if (r && r->pd) { free(r->v); r->v = NULL; r->n = 0; r->pd = 0; }
    if (!r) r = add(path);
    cstr(r->u1, sizeof r->u1, cunits, lunits);
    cstr(r->t1, sizeof r->t1, ctype, ltype);
    /* Values are merged into the record by time; a missing value (-901) is not stored. */
    r->t = realloc(r->t, (r->n + *nvals) * sizeof(long long));
    r->v = realloc(r->v, (r->n + *nvals) * sizeof(float));
    for (int i = 0; i < *nvals; i++) {
        long long t = step(start, secs, months, i);
        int j = 0;
        if (values[i] == MISSING) continue;
        while (j < r->n && r->t[j] != t) j++;
        if (j == r->n) r->t[r->n++] = t;
        r->v[j] = values[i];
    }
    *istat = save() ? 0 : 10;
    msg("ZSRTS: Stored", path);
}

void ZSPD_(int *ifltab, const char *cpath, int lpath, int *nord, int *ncurve, int *ihoriz,
           const char *c1unit, int l1unit, const char *c1type, int l1type, const char *c2unit, int l2unit,
           const char *c2type, int l2type, const float *values, const char *clabel, int llabel,
           int *label, int *headu, int *nheadu, int *iplan, int *istat) {
    char path[400];
    (void)ihoriz; (void)clabel; (void)llabel; (void)label; (void)headu; (void)nheadu; (void)iplan;
    cstr(path, sizeof path, cpath, lpath);
    if (!ifltab[0]) { *istat = 10; return; }
    if (*nord < 1 || *ncurve < 1) { *istat = 11; return; }
    Rec *r = find(path);
    if (!r) r = add(path);
    free(r->t);
    r->t = NULL;
    r->pd = 1;
    r->nord = *nord;
    r->ncurve = *ncurve;
    r->n = *nord * (*ncurve + 1);
    cstr(r->u1, sizeof r->u1, c1unit, l1unit);
    cstr(r->t1, sizeof r->t1, c1type, l1type);
    cstr(r->u2, sizeof r->u2, c2unit, l2unit);
    cstr(r->t2, sizeof r->t2, c2type, l2type);
    r->v = realloc(r->v, r->n * sizeof(float));
    memcpy(r->v, values, r->n * sizeof(float));
    *istat = save() ? 0 : 10;
    msg("ZSPD: Stored", path);
}
