/* STAND-IN for the "Microsoft Visual FoxPro Driver" (ODBC, Windows only), registered in unixODBC
 * under that name by stubs/install.sh. It is linked (-Wl,--no-as-needed) to Debian's SQLite ODBC
 * driver, which does all the work: every ODBC call that this file does not define resolves there.
 * This file only
 *  - SQLDriverConnect: maps SourceDB=<folder> (separators \ or /) to the SQLite file <folder>/vfp.db;
 *    a missing folder fails to open, as the real driver fails on it;
 *  - SQLExecDirect / SQLPrepare: turns the FoxPro dialect the programs use into SQLite:
 *    "..." -> '...', {MM/dd/yyyy[ HH:mm[:ss][ AM|PM]]} -> 'yyyy-MM-dd HH:mm:ss', .t./.f. -> 1/0,
 *    + beside a string literal -> ||. */
#define _GNU_SOURCE
#include <ctype.h>
#include <dlfcn.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sql.h>
#include <sqlext.h>

typedef SQLRETURN (*driverconnect_fn)(SQLHDBC, SQLHWND, SQLCHAR *, SQLSMALLINT, SQLCHAR *, SQLSMALLINT,
                                      SQLSMALLINT *, SQLUSMALLINT);
typedef SQLRETURN (*text_fn)(SQLHSTMT, SQLCHAR *, SQLINTEGER);

static void *sqlite_driver(const char *name)
{
    static void *handle;
    if (!handle)
        handle = dlopen(SQLITE_ODBC, RTLD_NOW);
    return handle ? dlsym(handle, name) : NULL;
}

static size_t text_length(const SQLCHAR *text, SQLINTEGER len)
{
    return (len == SQL_NTS || len < 0) ? strlen((const char *)text) : (size_t)len;
}

SQLRETURN SQL_API SQLDriverConnect(SQLHDBC hdbc, SQLHWND hwnd, SQLCHAR *in, SQLSMALLINT inlen, SQLCHAR *out,
                                   SQLSMALLINT outmax, SQLSMALLINT *outlen, SQLUSMALLINT completion)
{
    driverconnect_fn real = (driverconnect_fn)sqlite_driver("SQLDriverConnect");
    size_t n = text_length(in, inlen);
    char *conn = strndup((const char *)in, n), *folder = "", *p;
    char *mapped;
    SQLRETURN rc;

    if (!real)
        return SQL_ERROR;
    /* the value of SourceDB, up to the next ';' */
    for (p = conn; *p; p++)
        if (strncasecmp(p, "SourceDB=", 9) == 0 && (p == conn || p[-1] == ';' || p[-1] == ' ')) {
            folder = p + 9;
            folder[strcspn(folder, ";")] = '\0';
            break;
        }
    for (p = folder; *p; p++)
        if (*p == '\\')
            *p = '/';
    for (p = folder + strlen(folder); p > folder && p[-1] == '/';)
        *--p = '\0';
    mapped = malloc(strlen(folder) + 32);
    sprintf(mapped, "Database=%s/vfp.db;", folder);
    rc = real(hdbc, hwnd, (SQLCHAR *)mapped, SQL_NTS, out, outmax, outlen, completion);
    free(mapped);
    free(conn);
    return rc;
}

/* {MM/dd/yyyy HH:mm:ss} as 'yyyy-MM-dd HH:mm:ss'; an empty date is NULL */
static void date_literal(const char *body, size_t n, char *out)
{
    char buf[64] = "";
    int mm = 0, dd = 0, yy = 0, h = 0, mi = 0, s = 0;
    memcpy(buf, body, n < sizeof buf - 1 ? n : sizeof buf - 1);
    if (sscanf(buf, " %d/%d/%d %d:%d:%d", &mm, &dd, &yy, &h, &mi, &s) < 3) {
        strcpy(out, "NULL");
        return;
    }
    if (strcasestr(buf, "PM") && h < 12)
        h += 12;
    if (strcasestr(buf, "AM") && h == 12)
        h = 0;
    sprintf(out, "'%04d-%02d-%02d %02d:%02d:%02d'", yy, mm, dd, h, mi, s);
}

static char *foxpro_to_sqlite(const char *in, size_t n)
{
    char *out = malloc(2 * n + 64 * (n / 4 + 1)), *o = out;
    size_t i = 0, j;
    int last_string = 0; /* the last token was a string literal */

    while (i < n) {
        char c = in[i];
        if (c == '\'') { /* 'literal' with '' inside, copied as it is */
            *o++ = in[i++];
            while (i < n) {
                if (in[i] == '\'' && !(i + 1 < n && in[i + 1] == '\'')) break;
                if (in[i] == '\'') *o++ = in[i++];
                *o++ = in[i++];
            }
            if (i < n) *o++ = in[i++];
            last_string = 1;
        } else if (c == '"') { /* "literal" -> 'literal' */
            *o++ = '\'';
            for (i++; i < n && in[i] != '"'; i++) {
                if (in[i] == '\'') *o++ = '\'';
                *o++ = in[i];
            }
            i++;
            *o++ = '\'';
            last_string = 1;
        } else if (c == '{') {
            for (j = i + 1; j < n && in[j] != '}'; j++)
                ;
            date_literal(in + i + 1, j - i - 1, o);
            o += strlen(o);
            i = j + 1;
            last_string = 0;
        } else if (c == '.' && i + 2 < n && in[i + 2] == '.' && strchr("tTfF", in[i + 1])) {
            *o++ = (in[i + 1] == 't' || in[i + 1] == 'T') ? '1' : '0';
            i += 3;
            last_string = 0;
        } else if (c == '+') {
            for (j = i + 1; j < n && isspace((unsigned char)in[j]); j++)
                ;
            if (last_string || (j < n && (in[j] == '\'' || in[j] == '"'))) {
                *o++ = '|';
                *o++ = '|';
            } else
                *o++ = c;
            i++;
            last_string = 0;
        } else {
            if (!isspace((unsigned char)c)) last_string = 0;
            *o++ = in[i++];
        }
    }
    *o = '\0';
    return out;
}

static SQLRETURN pass_text(const char *name, SQLHSTMT stmt, SQLCHAR *text, SQLINTEGER len)
{
    text_fn real = (text_fn)sqlite_driver(name);
    char *sql;
    SQLRETURN rc;
    if (!real)
        return SQL_ERROR;
    sql = foxpro_to_sqlite((const char *)text, text_length(text, len));
    rc = real(stmt, (SQLCHAR *)sql, SQL_NTS);
    free(sql);
    return rc;
}

SQLRETURN SQL_API SQLExecDirect(SQLHSTMT stmt, SQLCHAR *text, SQLINTEGER len)
{
    return pass_text("SQLExecDirect", stmt, text, len);
}

SQLRETURN SQL_API SQLPrepare(SQLHSTMT stmt, SQLCHAR *text, SQLINTEGER len)
{
    return pass_text("SQLPrepare", stmt, text, len);
}
