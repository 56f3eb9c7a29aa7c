/*
 * Stand-in for the Windows ODBC "Microsoft Text Driver (*.txt; *.csv)", as a unixODBC driver (ANSI entry points).
 * Serves the one statement KFilterRunner.ParseFile issues through System.Data.Odbc:
 *   Driver={...};Dbq=<folder>;...   then   select * from [<file name in that folder>]
 * The folder's Schema.ini may describe the file in a section named after it (ColNameHeader, Format
 * CSVDelimited / TabDelimited / Delimited(c), ColN=Name Type). Without one the first line names the columns
 * and each column's type is guessed from its values. Columns come back as VARCHAR, INTEGER, DOUBLE or
 * TYPE_TIMESTAMP; an empty field, or a value that does not fit its column's type, is NULL.
 */
#include <ctype.h>
#include <dirent.h>
#include <limits.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <unistd.h>
#include <sql.h>
#include <sqlext.h>
#include <sqlucode.h>

typedef struct { SQLSMALLINT type; char state[6]; char msg[512]; int has; } hdr_t;
typedef struct { hdr_t h; } env_t;
typedef struct { hdr_t h; char dir[PATH_MAX]; } dbc_t;
typedef struct { char *name; int type; } col_t;
typedef struct {
    hdr_t h; dbc_t *dbc; char table[256];
    int ncols, nrows, cur; col_t *cols; char ***rows;
    int gd_col; size_t gd_off;                  /* SQLGetData progress within one column */
} stmt_t;

static SQLRETURN diag(void *handle, const char *state, const char *fmt, const char *arg)
{
    hdr_t *h = handle;
    snprintf(h->state, sizeof h->state, "%s", state);
    snprintf(h->msg, sizeof h->msg, fmt, arg ? arg : "");
    h->has = 1;
    return SQL_ERROR;
}

static void clear_diag(void *handle) { if (handle) ((hdr_t *)handle)->has = 0; }

/* ---------- values ---------- */

static int parse_int(const char *s, long *out)
{
    char *end; long v;
    if (!*s || isspace((unsigned char)*s)) return 0;
    v = strtol(s, &end, 10);
    if (*end || v < INT_MIN || v > INT_MAX) return 0;
    *out = v;
    return 1;
}

static int parse_num(const char *s, double *out)
{
    const char *p; char *end; int digits = 0;
    for (p = s; *p; p++) {
        if (isdigit((unsigned char)*p)) digits++;
        else if (!strchr("+-.eE", *p)) return 0;
    }
    if (!digits) return 0;
    *out = strtod(s, &end);
    return *end == 0;
}

static int read_uint(const char **p, int maxdigits, int *out)
{
    int n = 0, v = 0;
    while (isdigit((unsigned char)**p) && n < maxdigits) { v = v * 10 + (**p - '0'); (*p)++; n++; }
    if (!n) return 0;
    *out = v;
    return n;
}

static int days_in_month(int y, int m)
{
    static const int d[] = { 31, 28, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31 };
    return m == 2 && ((y % 4 == 0 && y % 100 != 0) || y % 400 == 0) ? 29 : d[m - 1];
}

/* Dates as M/d/yyyy (or M-d-yyyy, two-digit years as 1930-2029) or yyyy-MM-dd (or yyyy/MM/dd), each with an
 * optional time; a time alone (H:mm[:ss[.fff]] [AM|PM]) falls on 12/30/1899. */
static int parse_datetime(const char *s, SQL_TIMESTAMP_STRUCT *ts)
{
    const char *p = s; int a, b, c, n;
    int y = 1899, mo = 12, d = 30, hh = 0, mi = 0, ss = 0; long frac = 0;
    while (*p == ' ') p++;
    n = read_uint(&p, 4, &a);
    if (!n) return 0;
    if (*p == '/' || *p == '-') {
        char sep = *p++; int nc;
        if (!read_uint(&p, 2, &b) || *p++ != sep || !(nc = read_uint(&p, n == 4 ? 2 : 4, &c))) return 0;
        if (n == 4) { y = a; mo = b; d = c; }
        else {
            if (n > 2 || nc == 3 || nc == 1) return 0;
            mo = a; d = b; y = nc == 2 ? c + (c < 30 ? 2000 : 1900) : c;
        }
        if (y < 1 || mo < 1 || mo > 12 || d < 1 || d > days_in_month(y, mo)) return 0;
        n = -1;
        if (*p == 'T' || *p == ' ') {
            while (*p == ' ' || *p == 'T') p++;
            if (*p && !(n = read_uint(&p, 2, &a))) return 0;
        }
    }
    if (n > 0) {                                                /* a time */
        if (n > 2 || *p != ':') return 0;
        hh = a; p++;
        if (read_uint(&p, 2, &mi) != 2) return 0;
        if (*p == ':') { p++; if (read_uint(&p, 2, &ss) != 2) return 0; }
        if (*p == '.') {
            int k = 0; p++;
            for (; isdigit((unsigned char)*p); p++, k++) if (k < 9) frac = frac * 10 + (*p - '0');
            for (; k < 9; k++) frac *= 10;
        }
        while (*p == ' ') p++;
        if (toupper((unsigned char)p[0]) == 'A' || toupper((unsigned char)p[0]) == 'P') {
            int pm = toupper((unsigned char)p[0]) == 'P';
            p++;
            if (toupper((unsigned char)*p) == 'M') p++;
            if (hh < 1 || hh > 12) return 0;
            hh = hh % 12 + (pm ? 12 : 0);
        }
        if (hh > 23 || mi > 59 || ss > 59) return 0;
    }
    while (*p == ' ') p++;
    if (*p) return 0;
    ts->year = y; ts->month = mo; ts->day = d; ts->hour = hh; ts->minute = mi; ts->second = ss; ts->fraction = frac;
    return 1;
}

static int type_from_name(const char *t)
{
    static const struct { const char *name; int type; } map[] = {
        { "Integer", SQL_INTEGER }, { "Long", SQL_INTEGER }, { "Short", SQL_INTEGER }, { "Byte", SQL_INTEGER },
        { "Bit", SQL_INTEGER }, { "Double", SQL_DOUBLE }, { "Float", SQL_DOUBLE }, { "Single", SQL_DOUBLE },
        { "Currency", SQL_DOUBLE }, { "Decimal", SQL_DOUBLE }, { "Numeric", SQL_DOUBLE },
        { "DateTime", SQL_TYPE_TIMESTAMP }, { "Date", SQL_TYPE_TIMESTAMP }, { "Text", SQL_VARCHAR },
        { "Char", SQL_VARCHAR }, { "Memo", SQL_VARCHAR }, { "LongChar", SQL_VARCHAR } };
    size_t i;
    for (i = 0; i < sizeof map / sizeof map[0]; i++)
        if (!strcasecmp(t, map[i].name)) return map[i].type;
    return SQL_VARCHAR;
}

/* The type most of a column's values fit (numbers, then dates); text when text is as common. */
static int guess_type(stmt_t *st, int c)
{
    int r, nint = 0, nnum = 0, ndate = 0, ntext = 0;
    for (r = 0; r < st->nrows; r++) {
        const char *v = st->rows[r][c]; long l; double x; SQL_TIMESTAMP_STRUCT ts;
        if (!v) continue;
        if (parse_num(v, &x)) { nnum++; if (parse_int(v, &l)) nint++; }
        else if (parse_datetime(v, &ts)) ndate++;
        else ntext++;
    }
    if (ntext >= nnum && ntext >= ndate) return SQL_VARCHAR;
    if (nnum >= ndate) return nint == nnum ? SQL_INTEGER : SQL_DOUBLE;
    return SQL_TYPE_TIMESTAMP;
}

/* ---------- reading the file ---------- */

/* A file in dir whose name matches name regardless of case (Windows file names), into out. */
static int find_file(const char *dir, const char *name, char *out, size_t outlen)
{
    DIR *d; struct dirent *e; int found = 0;
    snprintf(out, outlen, "%s/%s", dir, name);
    if (!access(out, R_OK)) return 1;
    if (!(d = opendir(dir))) return 0;
    while (!found && (e = readdir(d)))
        if (!strcasecmp(e->d_name, name)) { snprintf(out, outlen, "%s/%s", dir, e->d_name); found = 1; }
    closedir(d);
    return found;
}

static char *read_all(const char *path)
{
    FILE *f = fopen(path, "rb"); long n; char *buf;
    if (!f) return NULL;
    fseek(f, 0, SEEK_END); n = ftell(f); fseek(f, 0, SEEK_SET);
    buf = malloc(n + 1);
    if (fread(buf, 1, n, f) != (size_t)n) n = 0;
    buf[n] = 0;
    fclose(f);
    if (!strncmp(buf, "\xEF\xBB\xBF", 3)) memmove(buf, buf + 3, n - 2);
    return buf;
}

static char *trim(char *s)
{
    char *e;
    while (*s == ' ' || *s == '\t') s++;
    for (e = s + strlen(s); e > s && (e[-1] == ' ' || e[-1] == '\t' || e[-1] == '\r'); e--) ;
    *e = 0;
    return s;
}

/* Splits one line into fields (NULL for an empty one). Quotes group a field, "" is a quote inside one; with a
 * space separator runs of spaces count once. */
static char **split_line(char *line, char sep, int *nf)
{
    int cap = 8, n = 0; char **f = malloc(cap * sizeof *f); char *p = line;
    if (sep == ' ') while (*p == ' ') p++;
    for (;;) {
        char *out = p, *start = p; int quoted = 0;
        if (sep != ' ') while (*p == ' ' || (*p == '\t' && sep != '\t')) p++;
        if (*p == '"') {
            quoted = 1; p++; out = start = p;
            while (*p) {
                if (*p == '"') { if (p[1] == '"') { *out++ = '"'; p += 2; continue; } p++; break; }
                *out++ = *p++;
            }
            while (*p && *p != sep) p++;
        } else {
            while (*p && *p != sep) p++;
            out = p;
        }
        {
            char end = *p; char *v;
            *out = 0;
            v = quoted ? start : trim(start);
            if (n == cap) f = realloc(f, (cap *= 2) * sizeof *f);
            f[n++] = *v ? strdup(v) : NULL;
            if (!end) break;
            p++;
            if (sep == ' ') { while (*p == ' ') p++; if (!*p) break; }
        }
    }
    *nf = n;
    return f;
}

typedef struct { int header; char sep; int ncols; col_t *cols; } schema_t;

/* The Schema.ini section named after table, if any; otherwise the defaults (header line, comma-separated). */
static void read_schema(const char *dir, const char *table, schema_t *sc)
{
    char path[PATH_MAX], *buf, *line, *save = NULL; int in = 0;
    sc->header = 1; sc->sep = ','; sc->ncols = 0; sc->cols = NULL;
    if (!find_file(dir, "Schema.ini", path, sizeof path) || !(buf = read_all(path))) return;
    for (line = strtok_r(buf, "\n", &save); line; line = strtok_r(NULL, "\n", &save)) {
        char *l = trim(line), *eq, *key, *val;
        if (*l == '[') {
            char *e = strrchr(l, ']');
            if (e) *e = 0;
            in = !strcasecmp(l + 1, table);
            continue;
        }
        if (!in || !(eq = strchr(l, '='))) continue;
        *eq = 0; key = trim(l); val = eq + 1;                       /* val keeps a space separator */
        if (!strcasecmp(key, "ColNameHeader")) sc->header = !strncasecmp(trim(val), "True", 4);
        else if (!strcasecmp(key, "Format")) {
            char *v = val; while (*v == ' ') v++;
            if (!strncasecmp(v, "TabDelimited", 12)) sc->sep = '\t';
            else if (!strncasecmp(v, "CSVDelimited", 12)) sc->sep = ',';
            else if (!strncasecmp(v, "Delimited(", 10) && v[10] && v[11] == ')') sc->sep = v[10];
        } else if (!strncasecmp(key, "Col", 3) && isdigit((unsigned char)key[3])) {
            int i = atoi(key + 3); char *v = trim(val), *name = v, *type = "Text";
            if (i < 1 || i > 1000) continue;
            if (*v == '"') { name = ++v; v = strchr(v, '"'); if (!v) continue; *v++ = 0; }
            else { while (*v && *v != ' ') v++; if (*v) *v++ = 0; }
            while (*v == ' ') v++;
            if (*v) { type = v; while (*v && *v != ' ') v++; *v = 0; }
            if (i > sc->ncols) {
                sc->cols = realloc(sc->cols, i * sizeof *sc->cols);
                memset(sc->cols + sc->ncols, 0, (i - sc->ncols) * sizeof *sc->cols);
                sc->ncols = i;
            }
            free(sc->cols[i - 1].name);
            sc->cols[i - 1].name = strdup(name);
            sc->cols[i - 1].type = type_from_name(type);
        }
    }
    free(buf);
}

static void free_result(stmt_t *st)
{
    int r, c;
    for (r = 0; r < st->nrows; r++) {
        for (c = 0; c < st->ncols; c++) free(st->rows[r][c]);
        free(st->rows[r]);
    }
    for (c = 0; c < st->ncols; c++) free(st->cols[c].name);
    free(st->rows); free(st->cols);
    st->rows = NULL; st->cols = NULL; st->nrows = st->ncols = 0; st->cur = -1;
}

static SQLRETURN load_table(stmt_t *st)
{
    char path[PATH_MAX], *buf, *line, *next, **hdr = NULL; int nhdr = 0, cap = 0, *widths = NULL, c, r;
    schema_t sc;
    if (!find_file(st->dbc->dir, st->table, path, sizeof path) || !(buf = read_all(path)))
        return diag(st, "42S02", "The text driver could not find the file '%s'.", st->table);
    read_schema(st->dbc->dir, st->table, &sc);
    for (line = buf; line; line = next) {
        char **f; int nf;
        next = strchr(line, '\n');
        if (next) *next++ = 0;
        if (*line && line[strlen(line) - 1] == '\r') line[strlen(line) - 1] = 0;
        if (!line[strspn(line, " \t")]) continue;
        f = split_line(line, sc.sep, &nf);
        if (sc.header && !hdr) { hdr = f; nhdr = nf; continue; }
        if (st->nrows == cap) {
            cap = cap ? cap * 2 : 64;
            st->rows = realloc(st->rows, cap * sizeof *st->rows);
            widths = realloc(widths, cap * sizeof *widths);
        }
        widths[st->nrows] = nf;
        st->rows[st->nrows++] = f;
        if (nf > st->ncols) st->ncols = nf;
    }
    free(buf);
    if (nhdr > st->ncols) st->ncols = nhdr;
    if (sc.ncols > st->ncols) st->ncols = sc.ncols;
    for (r = 0; r < st->nrows; r++) {                           /* short rows: missing fields are NULL */
        st->rows[r] = realloc(st->rows[r], (st->ncols ? st->ncols : 1) * sizeof **st->rows);
        for (c = widths[r]; c < st->ncols; c++) st->rows[r][c] = NULL;
    }
    free(widths);
    /* Names: ColN of the section, else the header line, else F<n>; types: ColN's, else guessed. */
    st->cols = calloc(st->ncols ? st->ncols : 1, sizeof *st->cols);
    for (c = 0; c < st->ncols; c++) {
        char fname[16];
        snprintf(fname, sizeof fname, "F%d", c + 1);
        if (c < sc.ncols && sc.cols[c].name) { st->cols[c] = sc.cols[c]; sc.cols[c].name = NULL; continue; }
        st->cols[c].name = strdup(c < nhdr && hdr[c] ? hdr[c] : fname);
        st->cols[c].type = guess_type(st, c);
    }
    for (c = 0; c < sc.ncols; c++) free(sc.cols[c].name);
    free(sc.cols);
    for (c = 0; c < nhdr; c++) free(hdr[c]);
    free(hdr);
    st->cur = -1;
    return SQL_SUCCESS;
}

/* select * from [name] (]] inside brackets is ]), or a bare or double-quoted name. */
static SQLRETURN exec_sql(stmt_t *st, const char *sql)
{
    const char *p = sql; size_t n = 0;
    free_result(st);
    while (isspace((unsigned char)*p)) p++;
    if (strncasecmp(p, "select", 6) || !isspace((unsigned char)p[6])) goto syntax;
    for (p += 6; isspace((unsigned char)*p); p++) ;
    if (*p++ != '*') goto syntax;
    while (isspace((unsigned char)*p)) p++;
    if (strncasecmp(p, "from", 4) || !isspace((unsigned char)p[4])) goto syntax;
    for (p += 4; isspace((unsigned char)*p); p++) ;
    if (*p == '[' || *p == '"' || *p == '`') {
        char close = *p == '[' ? ']' : *p;
        for (p++; *p && n < sizeof st->table - 1; p++) {
            if (*p == close) { if (p[1] != close) break; p++; }
            st->table[n++] = *p;
        }
        if (*p++ != close) goto syntax;
    } else
        while (*p && !isspace((unsigned char)*p) && *p != ';' && n < sizeof st->table - 1) st->table[n++] = *p++;
    st->table[n] = 0;
    while (isspace((unsigned char)*p) || *p == ';') p++;
    if (!n || *p) goto syntax;
    return load_table(st);
syntax:
    return diag(st, "42000", "Syntax error in query: only select * from [file] is served: %s", sql);
}

/* ---------- handles ---------- */

SQLRETURN SQL_API SQLAllocHandle(SQLSMALLINT type, SQLHANDLE in, SQLHANDLE *out)
{
    hdr_t *h;
    switch (type) {
    case SQL_HANDLE_ENV: h = calloc(1, sizeof(env_t)); break;
    case SQL_HANDLE_DBC: h = calloc(1, sizeof(dbc_t)); break;
    case SQL_HANDLE_STMT:
        h = calloc(1, sizeof(stmt_t));
        ((stmt_t *)h)->dbc = in; ((stmt_t *)h)->cur = -1; ((stmt_t *)h)->gd_col = -1;
        break;
    default: return in ? diag(in, "HY092", "Unsupported handle type%s", NULL) : SQL_ERROR;
    }
    h->type = type;
    *out = h;
    return SQL_SUCCESS;
}

SQLRETURN SQL_API SQLFreeHandle(SQLSMALLINT type, SQLHANDLE h)
{
    if (type == SQL_HANDLE_STMT) free_result(h);
    free(h);
    return SQL_SUCCESS;
}

SQLRETURN SQL_API SQLFreeStmt(SQLHSTMT h, SQLUSMALLINT option)
{
    if (option == SQL_DROP) return SQLFreeHandle(SQL_HANDLE_STMT, h);
    if (option == SQL_CLOSE) free_result(h);
    return SQL_SUCCESS;
}

SQLRETURN SQL_API SQLCloseCursor(SQLHSTMT h) { free_result(h); return SQL_SUCCESS; }

SQLRETURN SQL_API SQLSetEnvAttr(SQLHENV h, SQLINTEGER a, SQLPOINTER v, SQLINTEGER l) { return SQL_SUCCESS; }
SQLRETURN SQL_API SQLSetConnectAttr(SQLHDBC h, SQLINTEGER a, SQLPOINTER v, SQLINTEGER l) { return SQL_SUCCESS; }

SQLRETURN SQL_API SQLSetStmtAttr(SQLHSTMT h, SQLINTEGER a, SQLPOINTER v, SQLINTEGER l)
{
    clear_diag(h);
    return diag(h, "HYC00", "Statement attribute not supported by the text driver%s", NULL);
}

/* Dbq (or DefaultDir) names the folder; \ counts as / as in the paths the code builds. */
SQLRETURN SQL_API SQLDriverConnect(SQLHDBC h, SQLHWND wnd, SQLCHAR *in, SQLSMALLINT inlen, SQLCHAR *out,
                                   SQLSMALLINT outmax, SQLSMALLINT *outlen, SQLUSMALLINT completion)
{
    dbc_t *dbc = h; char *cs, *p, *save = NULL;
    size_t n = inlen == SQL_NTS ? strlen((char *)in) : (size_t)inlen;
    clear_diag(dbc);
    cs = strndup((char *)in, n);
    strcpy(dbc->dir, ".");
    for (p = strtok_r(cs, ";", &save); p; p = strtok_r(NULL, ";", &save)) {
        char *eq = strchr(p, '='), *key, *val, *s;
        if (!eq) continue;
        *eq = 0; key = trim(p); val = trim(eq + 1);
        if (*val == '{' && val[strlen(val) - 1] == '}') { val[strlen(val) - 1] = 0; val++; }
        if (strcasecmp(key, "Dbq") && strcasecmp(key, "DefaultDir")) continue;
        for (s = val; *s; s++) if (*s == '\\') *s = '/';
        snprintf(dbc->dir, sizeof dbc->dir, "%s", *val ? val : ".");
    }
    free(cs);
    if (out && outmax > 0) snprintf((char *)out, outmax, "%.*s", (int)n, (char *)in);
    if (outlen) *outlen = (SQLSMALLINT)n;
    return SQL_SUCCESS;
}

SQLRETURN SQL_API SQLDisconnect(SQLHDBC h) { return SQL_SUCCESS; }

static SQLRETURN put_str(const char *s, SQLPOINTER buf, SQLLEN buflen, void *lenp, int lensize, void *h)
{
    size_t n = strlen(s);
    if (lenp) { if (lensize == 2) *(SQLSMALLINT *)lenp = (SQLSMALLINT)n; else *(SQLINTEGER *)lenp = (SQLINTEGER)n; }
    if (buf && buflen > 0) snprintf(buf, buflen, "%s", s);
    if (buf && (SQLLEN)n >= buflen) { diag(h, "01004", "String data, right truncated%s", NULL); return SQL_SUCCESS_WITH_INFO; }
    return SQL_SUCCESS;
}

SQLRETURN SQL_API SQLGetInfo(SQLHDBC h, SQLUSMALLINT type, SQLPOINTER v, SQLSMALLINT buflen, SQLSMALLINT *len)
{
    clear_diag(h);
    switch (type) {
    case SQL_DRIVER_ODBC_VER: return put_str("03.00", v, buflen, len, 2, h);
    case SQL_DRIVER_NAME: return put_str("libodbctext.so", v, buflen, len, 2, h);
    case SQL_DRIVER_VER: return put_str("01.00.0000", v, buflen, len, 2, h);
    case SQL_DBMS_NAME: return put_str("TEXT", v, buflen, len, 2, h);
    case SQL_DBMS_VER: return put_str("01.00.0000", v, buflen, len, 2, h);
    case SQL_IDENTIFIER_QUOTE_CHAR: return put_str("`", v, buflen, len, 2, h);
    case SQL_GETDATA_EXTENSIONS:
        *(SQLUINTEGER *)v = SQL_GD_ANY_COLUMN | SQL_GD_ANY_ORDER;
        if (len) *len = sizeof(SQLUINTEGER);
        return SQL_SUCCESS;
    }
    return diag(h, "HY096", "Information type not served by the text driver%s", NULL);
}

SQLRETURN SQL_API SQLGetDiagRec(SQLSMALLINT type, SQLHANDLE handle, SQLSMALLINT rec, SQLCHAR *state,
                                SQLINTEGER *native, SQLCHAR *msg, SQLSMALLINT buflen, SQLSMALLINT *len)
{
    hdr_t *h = handle;
    if (!h || rec != 1 || !h->has) return SQL_NO_DATA;
    if (state) memcpy(state, h->state, 6);
    if (native) *native = 0;
    return put_str(h->msg, msg, buflen, len, 2, h) == SQL_SUCCESS ? SQL_SUCCESS : SQL_SUCCESS_WITH_INFO;
}

SQLRETURN SQL_API SQLGetDiagField(SQLSMALLINT type, SQLHANDLE handle, SQLSMALLINT rec, SQLSMALLINT id,
                                  SQLPOINTER info, SQLSMALLINT buflen, SQLSMALLINT *len)
{
    hdr_t *h = handle;
    if (!h) return SQL_INVALID_HANDLE;
    if (rec == 0) {
        if (id == SQL_DIAG_NUMBER) { *(SQLINTEGER *)info = h->has; return SQL_SUCCESS; }
        if (id == SQL_DIAG_ROW_COUNT || id == SQL_DIAG_CURSOR_ROW_COUNT) { *(SQLLEN *)info = -1; return SQL_SUCCESS; }
        return SQL_ERROR;
    }
    if (rec != 1 || !h->has) return SQL_NO_DATA;
    switch (id) {
    case SQL_DIAG_SQLSTATE: return put_str(h->state, info, buflen, len, 2, NULL);
    case SQL_DIAG_MESSAGE_TEXT: return put_str(h->msg, info, buflen, len, 2, NULL);
    case SQL_DIAG_NATIVE: *(SQLINTEGER *)info = 0; return SQL_SUCCESS;
    case SQL_DIAG_CLASS_ORIGIN: case SQL_DIAG_SUBCLASS_ORIGIN:
        return put_str(h->state[0] == 'I' && h->state[1] == 'M' ? "ODBC 3.0" : "ISO 9075", info, buflen, len, 2, NULL);
    case SQL_DIAG_CONNECTION_NAME: case SQL_DIAG_SERVER_NAME: return put_str("", info, buflen, len, 2, NULL);
    }
    return SQL_ERROR;
}

/* ---------- statements ---------- */

SQLRETURN SQL_API SQLExecDirect(SQLHSTMT h, SQLCHAR *sql, SQLINTEGER len)
{
    char *s = strndup((char *)sql, len == SQL_NTS ? strlen((char *)sql) : (size_t)len);
    SQLRETURN rc;
    clear_diag(h);
    rc = exec_sql(h, s);
    free(s);
    return rc;
}

SQLRETURN SQL_API SQLRowCount(SQLHSTMT h, SQLLEN *n) { *n = -1; return SQL_SUCCESS; }
SQLRETURN SQL_API SQLMoreResults(SQLHSTMT h) { return SQL_NO_DATA; }
SQLRETURN SQL_API SQLNumResultCols(SQLHSTMT h, SQLSMALLINT *n) { *n = ((stmt_t *)h)->ncols; return SQL_SUCCESS; }

static void type_info(int type, SQLLEN *size, SQLLEN *octets, SQLLEN *display, const char **name)
{
    switch (type) {
    case SQL_INTEGER: *size = 10; *octets = 4; *display = 11; *name = "INTEGER"; break;
    case SQL_DOUBLE: *size = 15; *octets = 8; *display = 24; *name = "DOUBLE"; break;
    case SQL_TYPE_TIMESTAMP: *size = 19; *octets = 16; *display = 19; *name = "DATETIME"; break;
    default: *size = 255; *octets = 255; *display = 255; *name = "VARCHAR"; break;
    }
}

SQLRETURN SQL_API SQLColAttribute(SQLHSTMT h, SQLUSMALLINT col, SQLUSMALLINT field, SQLPOINTER str,
                                  SQLSMALLINT buflen, SQLSMALLINT *len, SQLLEN *num)
{
    stmt_t *st = h; col_t *c; SQLLEN size, octets, display, v; const char *tname;
    clear_diag(st);
    if (field == SQL_DESC_COUNT) { *num = st->ncols; return SQL_SUCCESS; }
    if (col < 1 || col > st->ncols) return diag(st, "07009", "Invalid descriptor index%s", NULL);
    c = &st->cols[col - 1];
    type_info(c->type, &size, &octets, &display, &tname);
    switch (field) {
    case SQL_DESC_NAME: case SQL_COLUMN_NAME: case SQL_DESC_LABEL: case SQL_DESC_BASE_COLUMN_NAME:
        return put_str(c->name, str, buflen, len, 2, st);
    case SQL_DESC_TYPE_NAME: return put_str(tname, str, buflen, len, 2, st);
    case SQL_DESC_TABLE_NAME: case SQL_DESC_BASE_TABLE_NAME: return put_str(st->table, str, buflen, len, 2, st);
    case SQL_DESC_SCHEMA_NAME: case SQL_DESC_CATALOG_NAME: return put_str("", str, buflen, len, 2, st);
    case SQL_DESC_CONCISE_TYPE: v = c->type; break;
    case SQL_DESC_TYPE: v = c->type == SQL_TYPE_TIMESTAMP ? SQL_DATETIME : c->type; break;
    case SQL_DESC_DATETIME_INTERVAL_CODE: v = c->type == SQL_TYPE_TIMESTAMP ? SQL_CODE_TIMESTAMP : 0; break;
    case SQL_COLUMN_LENGTH: case SQL_DESC_LENGTH: v = size; break;
    case SQL_DESC_OCTET_LENGTH: v = octets; break;
    case SQL_COLUMN_PRECISION: v = size; break;
    case SQL_DESC_PRECISION: v = c->type == SQL_TYPE_TIMESTAMP ? 0 : size; break;
    case SQL_COLUMN_SCALE: case SQL_DESC_SCALE: v = 0; break;
    case SQL_DESC_DISPLAY_SIZE: v = display; break;
    case SQL_DESC_NULLABLE: case SQL_COLUMN_NULLABLE: v = SQL_NULLABLE; break;
    case SQL_DESC_UNSIGNED: v = c->type == SQL_INTEGER || c->type == SQL_DOUBLE ? SQL_FALSE : SQL_TRUE; break;
    case SQL_DESC_FIXED_PREC_SCALE: case SQL_DESC_AUTO_UNIQUE_VALUE: case SQL_DESC_CASE_SENSITIVE:
    case SQL_DESC_UNNAMED: v = 0; break;
    case SQL_DESC_UPDATABLE: v = SQL_ATTR_READONLY; break;
    default: return diag(st, "HY091", "Invalid descriptor field identifier%s", NULL);
    }
    if (num) *num = v;
    return SQL_SUCCESS;
}

SQLRETURN SQL_API SQLDescribeCol(SQLHSTMT h, SQLUSMALLINT col, SQLCHAR *name, SQLSMALLINT buflen, SQLSMALLINT *len,
                                 SQLSMALLINT *type, SQLULEN *size, SQLSMALLINT *digits, SQLSMALLINT *nullable)
{
    stmt_t *st = h; SQLLEN sz, oct, disp; const char *tname;
    clear_diag(st);
    if (col < 1 || col > st->ncols) return diag(st, "07009", "Invalid descriptor index%s", NULL);
    type_info(st->cols[col - 1].type, &sz, &oct, &disp, &tname);
    if (type) *type = st->cols[col - 1].type;
    if (size) *size = sz;
    if (digits) *digits = 0;
    if (nullable) *nullable = SQL_NULLABLE;
    return put_str(st->cols[col - 1].name, name, buflen, len, 2, st);
}

SQLRETURN SQL_API SQLFetch(SQLHSTMT h)
{
    stmt_t *st = h;
    clear_diag(st);
    st->gd_col = -1;
    if (st->cur + 1 >= st->nrows) { st->cur = st->nrows; return SQL_NO_DATA; }
    st->cur++;
    return SQL_SUCCESS;
}

/* Characters (UTF-8, a byte that is not valid UTF-8 read as Latin-1) as UTF-16; returns the count. */
static size_t to_ucs2(const char *s, unsigned short *out)
{
    const unsigned char *p = (const unsigned char *)s; size_t n = 0;
    while (*p) {
        unsigned cp = *p; int k = cp >= 0xF0 && cp <= 0xF4 ? 3 : cp >= 0xE0 && cp <= 0xEF ? 2 : cp >= 0xC2 && cp <= 0xDF;
        int i;
        for (i = 1; i <= k && (p[i] & 0xC0) == 0x80; i++) ;
        if (k && i > k) {
            cp &= 0x3F >> k;
            for (i = 1; i <= k; i++) cp = (cp << 6) | (p[i] & 0x3F);
            p += k + 1;
        } else p++;
        if (cp > 0xFFFF) { out[n++] = (unsigned short)(0xD7C0 + (cp >> 10)); cp = 0xDC00 | (cp & 0x3FF); }
        out[n++] = (unsigned short)cp;
    }
    return n;
}

/* A character value, handed out in pieces across calls when the buffer is short (01004 until the last). */
static SQLRETURN get_chars(stmt_t *st, const char *s, int wide, SQLPOINTER buf, SQLLEN buflen, SQLLEN *ind)
{
    size_t unit = wide ? 2 : 1, total, left, fit; unsigned short *w = NULL; const char *bytes = s;
    if (wide) { w = malloc((strlen(s) + 1) * 2); total = to_ucs2(s, w) * 2; bytes = (const char *)w; }
    else total = strlen(s);
    if (st->gd_off > 0 && st->gd_off >= total) { free(w); return SQL_NO_DATA; }
    left = total - st->gd_off;
    fit = buflen >= (SQLLEN)unit ? ((size_t)buflen / unit - 1) * unit : 0;
    if (fit > left) fit = left;
    if (buf && buflen >= (SQLLEN)unit) { memcpy(buf, bytes + st->gd_off, fit); memset((char *)buf + fit, 0, unit); }
    if (ind) *ind = left;
    st->gd_off += fit;
    if (!total) st->gd_off = 1;
    free(w);
    if (fit < left) { diag(st, "01004", "String data, right truncated%s", NULL); return SQL_SUCCESS_WITH_INFO; }
    return SQL_SUCCESS;
}

SQLRETURN SQL_API SQLGetData(SQLHSTMT h, SQLUSMALLINT col, SQLSMALLINT ctype, SQLPOINTER buf, SQLLEN buflen,
                             SQLLEN *ind)
{
    stmt_t *st = h; const char *v; int type; long l = 0; double x = 0; SQL_TIMESTAMP_STRUCT ts;
    int isnum, isdate; char text[64];
    clear_diag(st);
    if (st->cur < 0 || st->cur >= st->nrows) return diag(st, "24000", "Invalid cursor state%s", NULL);
    if (col < 1 || col > st->ncols) return diag(st, "07009", "Invalid descriptor index%s", NULL);
    if (st->gd_col != col) { st->gd_col = col; st->gd_off = 0; }
    v = st->rows[st->cur][col - 1];
    type = st->cols[col - 1].type;
    /* A value that does not fit its column's type is NULL. */
    isnum = v && parse_num(v, &x);
    isdate = v && !isnum && parse_datetime(v, &ts);
    if (type == SQL_INTEGER && isnum && !parse_int(v, &l)) isnum = 0;
    if (!v || (type == SQL_INTEGER || type == SQL_DOUBLE ? !isnum : type == SQL_TYPE_TIMESTAMP && !isdate)) {
        if (st->gd_off) return SQL_NO_DATA;
        if (!ind) return diag(st, "22002", "Indicator variable required but not supplied%s", NULL);
        *ind = SQL_NULL_DATA;
        st->gd_off = 1;
        return SQL_SUCCESS;
    }
    if (ctype == SQL_C_DEFAULT)
        ctype = type == SQL_INTEGER ? SQL_C_SLONG : type == SQL_DOUBLE ? SQL_C_DOUBLE
              : type == SQL_TYPE_TIMESTAMP ? SQL_C_TYPE_TIMESTAMP : SQL_C_CHAR;
    if (ctype == SQL_C_CHAR || ctype == SQL_C_WCHAR) {
        if (type == SQL_TYPE_TIMESTAMP) {
            snprintf(text, sizeof text, "%04d-%02d-%02d %02d:%02d:%02d", ts.year, ts.month, ts.day, ts.hour,
                     ts.minute, ts.second);
            v = text;
        }
        return get_chars(st, v, ctype == SQL_C_WCHAR, buf, buflen, ind);
    }
    if (type == SQL_TYPE_TIMESTAMP || (type == SQL_VARCHAR && !isnum)) {
        if (type == SQL_VARCHAR && !isdate) return diag(st, "22018", "Invalid character value for cast: %s", v);
        switch (ctype) {
        case SQL_C_TYPE_TIMESTAMP: case SQL_C_TIMESTAMP:
            *(SQL_TIMESTAMP_STRUCT *)buf = ts; if (ind) *ind = sizeof ts; return SQL_SUCCESS;
        case SQL_C_TYPE_DATE: case SQL_C_DATE: {
            SQL_DATE_STRUCT d = { ts.year, ts.month, ts.day };
            *(SQL_DATE_STRUCT *)buf = d; if (ind) *ind = sizeof d; return SQL_SUCCESS; }
        case SQL_C_TYPE_TIME: case SQL_C_TIME: {
            SQL_TIME_STRUCT t = { ts.hour, ts.minute, ts.second };
            *(SQL_TIME_STRUCT *)buf = t; if (ind) *ind = sizeof t; return SQL_SUCCESS; }
        }
        return diag(st, "07006", "Restricted data type attribute violation%s", NULL);
    }
    switch (ctype) {                                            /* numbers */
    case SQL_C_LONG: case SQL_C_SLONG: case SQL_C_ULONG:
        *(SQLINTEGER *)buf = (SQLINTEGER)x; if (ind) *ind = sizeof(SQLINTEGER); return SQL_SUCCESS;
    case SQL_C_SHORT: case SQL_C_SSHORT: case SQL_C_USHORT:
        *(SQLSMALLINT *)buf = (SQLSMALLINT)x; if (ind) *ind = sizeof(SQLSMALLINT); return SQL_SUCCESS;
    case SQL_C_SBIGINT: case SQL_C_UBIGINT:
        *(SQLBIGINT *)buf = (SQLBIGINT)x; if (ind) *ind = sizeof(SQLBIGINT); return SQL_SUCCESS;
    case SQL_C_DOUBLE: *(SQLDOUBLE *)buf = x; if (ind) *ind = sizeof(SQLDOUBLE); return SQL_SUCCESS;
    case SQL_C_FLOAT: *(SQLREAL *)buf = (SQLREAL)x; if (ind) *ind = sizeof(SQLREAL); return SQL_SUCCESS;
    }
    return diag(st, "07006", "Restricted data type attribute violation%s", NULL);
}
