/*
 * Stand-in for the MYOB ODBC driver, which cannot be had here (MYOB only runs on Windows).
 *
 * unixODBC loads this library as the driver. It exports only SQLExecDirect, SQLPrepare and
 * SQLError; the driver manager finds every other ODBC function in the SQLite3 ODBC driver this
 * library is linked against, so the company file is a SQLite database (the Database= key of the
 * connection string). SQLExecDirect and SQLPrepare rewrite the statements SQLite does not
 * understand and hand them on:
 *   INSERT ... VALUES ((a,b),(c,d))  MYOB's multi-row insert  ->  INSERT ... VALUES (a,b),(c,d)
 *   Call Name  /  { call Name }      a stored procedure       ->  SELECT * FROM Name
 *   END TRANSACTION                  ends a MYOB import batch  ->  a statement that does nothing
 * (SQLite would take END TRANSACTION as COMMIT, and the program's own Rollback would then fail.)
 * SQLError (which Mono reads errors with) reports MYOB's import errors, which company.sql's
 * triggers raise as RAISE(ABORT, '<number> <text> Transaction rollback'): native error <number>,
 * message without the number and without SQLite's " (<code>)" ending.
 */
#define _GNU_SOURCE
#include <ctype.h>
#include <dlfcn.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sql.h>

typedef SQLRETURN (*ExecDirectFn)(SQLHSTMT, SQLCHAR *, SQLINTEGER);

static int is_word_char(char c)
{
    return isalnum((unsigned char)c) || c == '_';
}

static const char *skip_space(const char *p)
{
    while (isspace((unsigned char)*p))
        p++;
    return p;
}

/* Case-insensitive: does p start with the word w (not followed by a word character)? */
static int starts_with_word(const char *p, const char *w)
{
    size_t n = strlen(w);
    return strncasecmp(p, w, n) == 0 && !is_word_char(p[n]);
}

/* p is on a quote character: returns the position just after the quoted text. */
static const char *skip_quoted(const char *p)
{
    char q = *p == '[' ? ']' : *p;
    for (p++; *p; p++) {
        if (*p == q) {
            if (q != ']' && p[1] == q) { /* doubled quote inside the text */
                p++;
                continue;
            }
            return p + 1;
        }
    }
    return p;
}

/* p is on '(': returns the position of the matching ')', or NULL. */
static const char *match_paren(const char *p)
{
    int depth = 0;
    while (*p) {
        if (*p == '\'' || *p == '"' || *p == '[') {
            p = skip_quoted(p);
            continue;
        }
        if (*p == '(')
            depth++;
        else if (*p == ')' && --depth == 0)
            return p;
        p++;
    }
    return NULL;
}

/* "VALUES ((..),(..))": drops the outer parentheses when they hold only parenthesised rows. */
static char *rewrite_values(const char *sql)
{
    const char *p = sql, *open, *close, *q;
    while (*p) {
        if (*p == '\'' || *p == '"' || *p == '[') {
            p = skip_quoted(p);
            continue;
        }
        if ((p == sql || !is_word_char(p[-1])) && starts_with_word(p, "VALUES"))
            break;
        p++;
    }
    if (!*p)
        return NULL;
    open = skip_space(p + 6);
    if (*open != '(')
        return NULL;
    q = open + 1;
    for (;;) {
        q = skip_space(q);
        if (*q != '(' || !(q = match_paren(q)))
            return NULL;
        q = skip_space(q + 1);
        if (*q == ',') {
            q++;
            continue;
        }
        if (*q != ')')
            return NULL;
        close = q;
        break;
    }
    char *out = malloc(strlen(sql) + 1);
    size_t a = open - sql, b = close - (open + 1);
    memcpy(out, sql, a);
    memcpy(out + a, open + 1, b);
    strcpy(out + a + b, close + 1);
    return out;
}

/* "Call Name", "{ call Name }" or "{ call Name() }": the rows of the table of that name. */
static char *rewrite_call(const char *sql)
{
    const char *p = skip_space(sql), *name, *end;
    int brace = *p == '{';
    if (brace)
        p = skip_space(p + 1);
    if (!starts_with_word(p, "call"))
        return NULL;
    name = skip_space(p + 4);
    for (end = name; is_word_char(*end); end++)
        ;
    if (end == name)
        return NULL;
    p = skip_space(end);
    if (*p == '(') {
        p = skip_space(p + 1);
        if (*p != ')')
            return NULL;
        p = skip_space(p + 1);
    }
    if (brace) {
        if (*p != '}')
            return NULL;
        p = skip_space(p + 1);
    }
    if (*p == ';')
        p = skip_space(p + 1);
    if (*p)
        return NULL;
    char *out = malloc(end - name + 32);
    sprintf(out, "SELECT * FROM %.*s", (int)(end - name), name);
    return out;
}

static char *rewrite_end_transaction(const char *sql)
{
    const char *p = skip_space(sql);
    if (!starts_with_word(p, "END"))
        return NULL;
    p = skip_space(p + 3);
    if (!starts_with_word(p, "TRANSACTION"))
        return NULL;
    p = skip_space(p + 11);
    if (*p == ';')
        p = skip_space(p + 1);
    return *p ? NULL : strdup("SELECT 0 WHERE 0");
}

/* The statement as SQLite takes it (a new string), or NULL to pass the text on unchanged. */
static char *rewrite(const char *sql)
{
    char *out = rewrite_end_transaction(sql);
    if (!out)
        out = rewrite_call(sql);
    if (!out)
        out = rewrite_values(sql);
    return out;
}

/* Calls the SQLite driver's function of the same name with the rewritten statement. */
static SQLRETURN pass_on(ExecDirectFn *fn, const char *name, SQLHSTMT stmt, SQLCHAR *text,
                         SQLINTEGER length)
{
    if (!*fn)
        *fn = (ExecDirectFn)dlsym(RTLD_NEXT, name);
    if (!text)
        return (*fn)(stmt, text, length);
    char *sql = strndup((char *)text, length == SQL_NTS ? strlen((char *)text) : (size_t)length);
    char *out = rewrite(sql);
    SQLRETURN rc = (*fn)(stmt, (SQLCHAR *)(out ? out : sql), SQL_NTS);
    free(out);
    free(sql);
    return rc;
}

SQLRETURN SQL_API SQLExecDirect(SQLHSTMT stmt, SQLCHAR *text, SQLINTEGER length)
{
    static ExecDirectFn sqlite_exec_direct;
    return pass_on(&sqlite_exec_direct, "SQLExecDirect", stmt, text, length);
}

/* Not used by the program (Mono executes directly); isql prepares. */
SQLRETURN SQL_API SQLPrepare(SQLHSTMT stmt, SQLCHAR *text, SQLINTEGER length)
{
    static ExecDirectFn sqlite_prepare;
    return pass_on(&sqlite_prepare, "SQLPrepare", stmt, text, length);
}

/* "[SQLite]10001 Text. Transaction rollback (19)" -> "[SQLite]Text. Transaction rollback", native 10001 */
static void rewrite_error(SQLCHAR *text, SQLINTEGER *native, SQLSMALLINT *length)
{
    static const char tail[] = "Transaction rollback";
    char *m, *p, *end;
    long number;
    if (!text)
        return;
    m = strchr((char *)text, ']');
    m = m ? m + 1 : (char *)text;
    number = strtol(m, &p, 10);
    end = strrchr(p, '(');
    if (p == m || *p != ' ' || !end || end - p < (long)sizeof tail || end[-1] != ' ' ||
        strncmp(end - sizeof tail, tail, sizeof tail - 1) != 0)
        return;
    end--;
    memmove(m, p + 1, end - (p + 1));
    m[end - (p + 1)] = 0;
    if (native)
        *native = (SQLINTEGER)number;
    if (length)
        *length = (SQLSMALLINT)strlen((char *)text);
}

typedef SQLRETURN (*ErrorFn)(SQLHENV, SQLHDBC, SQLHSTMT, SQLCHAR *, SQLINTEGER *, SQLCHAR *,
                             SQLSMALLINT, SQLSMALLINT *);

SQLRETURN SQL_API SQLError(SQLHENV env, SQLHDBC dbc, SQLHSTMT stmt, SQLCHAR *state,
                           SQLINTEGER *native, SQLCHAR *text, SQLSMALLINT size,
                           SQLSMALLINT *length)
{
    static ErrorFn sqlite_error;
    if (!sqlite_error)
        sqlite_error = (ErrorFn)dlsym(RTLD_NEXT, "SQLError");
    SQLRETURN rc = sqlite_error(env, dbc, stmt, state, native, text, size, length);
    if (SQL_SUCCEEDED(rc))
        rewrite_error(text, native, length);
    return rc;
}
