/*
 * Stand-in for the Windows "Microsoft Excel Driver (*.xls, *.xlsx, *.xlsm, *.xlsb)" and
 * "Microsoft Access Driver (*.mdb, *.accdb)" ODBC drivers, which cannot be had here: see README.md.
 * Both names are registered with unixODBC for this library, which hands every call to the SQLite
 * ODBC driver; a workbook or database is then an SQLite file, one table per sheet.
 *
 * The SQLite driver takes its file as Database=, where the plug-in's connection strings say DBQ=.
 * This file's one function rewrites that key and calls the SQLite driver's own SQLDriverConnect.
 * The library is linked against the SQLite driver, so unixODBC finds every other function through
 * it. SQLITE_DRIVER, the SQLite driver's path, is given when it is built (setup.sh).
 */
#include <ctype.h>
#include <dlfcn.h>
#include <stdlib.h>
#include <string.h>
#include <sql.h>
#include <sqlext.h>

typedef SQLRETURN (SQL_API *driver_connect)(SQLHDBC, SQLHWND, SQLCHAR *, SQLSMALLINT, SQLCHAR *,
                                            SQLSMALLINT, SQLSMALLINT *, SQLUSMALLINT);

/* The offset of the key DBQ= (any case) at the start of an attribute, or -1. */
static long find_dbq(const char *text)
{
    for (const char *p = text; *p; p++) {
        if ((p == text || p[-1] == ';') && strncasecmp(p, "DBQ=", 4) == 0)
            return p - text;
    }
    return -1;
}

SQLRETURN SQL_API SQLDriverConnect(SQLHDBC dbc, SQLHWND window, SQLCHAR *in, SQLSMALLINT in_length,
                                   SQLCHAR *out, SQLSMALLINT out_max, SQLSMALLINT *out_length,
                                   SQLUSMALLINT completion)
{
    void *sqlite = dlopen(SQLITE_DRIVER, RTLD_NOW | RTLD_NOLOAD);
    driver_connect sqlite_connect = sqlite ? (driver_connect) dlsym(sqlite, "SQLDriverConnect") : NULL;
    size_t length = in_length == SQL_NTS ? strlen((const char *) in) : (size_t) in_length;
    char *text = malloc(length + sizeof "Database=");
    SQLRETURN result = SQL_ERROR;

    if (sqlite_connect && text) {
        memcpy(text, in, length);
        text[length] = '\0';
        long dbq = find_dbq(text);
        if (dbq >= 0) {
            memmove(text + dbq + 9, text + dbq + 4, length - dbq - 3);
            memcpy(text + dbq, "Database=", 9);
        }
        result = sqlite_connect(dbc, window, (SQLCHAR *) text, SQL_NTS, out, out_max, out_length,
                                completion);
    }
    free(text);
    if (sqlite)
        dlclose(sqlite);
    return result;
}
