/* Stand-in for GetText.dll, the Windows library that reads the text and the accessibility (MSAA)
   information of the screen element at a point. There is no such screen here: the elements are
   read, on every call, from the text file that GETTEXT_SCREEN names (README.md describes it).
   Built as libGetText.dll.so, the name under which Mono finds Lib "GetText.dll". */
#define _GNU_SOURCE
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

enum { LEFT, TOP, RIGHT, BOTTOM, TYPE, ROLE, STATE, CHILDREN, ID, NAME, VALUE, DESCRIPTION,
       DEFAULTACTION, TEXT, FULLTEXT, STATUSTEXT, FIELDS };

typedef struct { int pxLeft, pxTop, pxRight, pxBottom; } ACC_RECT;

/* The English texts of the MSAA roles &H1 to &H3F. */
static const char *const roles[] = {
    "title bar", "menu bar", "scroll bar", "grip", "sound", "cursor", "caret", "alert", "window",
    "client", "popup menu", "menu item", "tool tip", "application", "document", "pane", "chart",
    "dialog", "border", "grouping", "separator", "tool bar", "status bar", "table",
    "column header", "row header", "column", "row", "cell", "link", "help balloon", "character",
    "list", "list item", "outline", "outline item", "page tab", "property page", "indicator",
    "graphic", "text", "editable text", "push button", "check box", "radio button", "combo box",
    "drop down", "progress bar", "dial", "hot key field", "slider", "spin box", "diagram",
    "animation", "equation", "drop down button", "menu button", "grid drop down button",
    "white space", "page tab list", "clock", "split button", "IP address"
};

static int number(const char *s) { return (int)strtol(s, NULL, 0); }

/* Finds the last line of the screen whose rectangle holds (x, y) and splits it into f.
   Returns that line for the caller to free, or NULL where no element lies. */
static char *element_at(int x, int y, char *f[FIELDS])
{
    const char *path = getenv("GETTEXT_SCREEN");
    FILE *file = path ? fopen(path, "r") : NULL;
    char *line = NULL, *found = NULL;
    size_t size = 0;

    if (!file)
        return NULL;
    while (getline(&line, &size, file) != -1) {
        char *g[FIELDS], *p = line;
        int n;

        if (line[0] == '#')
            continue;
        line[strcspn(line, "\r\n")] = '\0';
        for (n = 0; n < FIELDS; n++) {
            g[n] = p;
            p += strcspn(p, "\t");
            if (*p)
                *p++ = '\0';
        }
        if (number(g[LEFT]) <= x && x < number(g[RIGHT]) &&
            number(g[TOP]) <= y && y < number(g[BOTTOM])) {
            free(found);
            found = line;
            memcpy(f, g, sizeof g);
            line = NULL;
            size = 0;
        }
    }
    free(line);
    fclose(file);
    return found;
}

/* Copies at most nMaxCount - 1 bytes of s and a NUL; returns the bytes copied. */
static int copy(const char *s, char *lpString, int nMaxCount)
{
    int n = (int)strlen(s);

    if (nMaxCount <= 0)
        return 0;
    if (n > nMaxCount - 1)
        n = nMaxCount - 1;
    memcpy(lpString, s, n);
    lpString[n] = '\0';
    return n;
}

static int copy_field(int x, int y, int field, char *lpString, int nMaxCount)
{
    char *f[FIELDS];
    char *line = element_at(x, y, f);
    int n = copy(line && field >= 0 ? f[field] : "", lpString, nMaxCount);

    free(line);
    return n;
}

static int number_field(int x, int y, int field)
{
    char *f[FIELDS];
    char *line = element_at(x, y, f);
    int n = line && field >= 0 ? number(f[field]) : 0;

    free(line);
    return n;
}

int GetText(int x, int y, char *lpString, int nMaxCount)
{
    return copy_field(x, y, TEXT, lpString, nMaxCount);
}

int GetFullText(int x, int y, char *lpString, int nMaxCount)
{
    return copy_field(x, y, FULLTEXT, lpString, nMaxCount);
}

int GetStatusText(int x, int y, char *lpString, int nMaxCount)
{
    return copy_field(x, y, STATUSTEXT, lpString, nMaxCount);
}

/* item: GS_ACC_INFO_NAME (1), _VALUE (2), _DESCRIPTION (3), _DEFAULTACTION (4). */
int GetAccInfo(int x, int y, char *lpString, int nMaxCount, int item)
{
    return copy_field(x, y, item >= 1 && item <= 4 ? NAME + item - 1 : -1, lpString, nMaxCount);
}

/* item: GS_ACC_NUM_ROLE (1), _STATE (2), _CHILDCOUNT (3), _ID (5); _LOCATION (4) gives 0. */
int GetAccNum(int x, int y, int item)
{
    static const int fields[] = { -1, ROLE, STATE, CHILDREN, -1, ID };

    return number_field(x, y, item >= 1 && item <= 5 ? fields[item] : -1);
}

int GetAccLocation(int x, int y, ACC_RECT *lpRec)
{
    char *f[FIELDS];
    char *line = element_at(x, y, f);
    int found = line != NULL;

    lpRec->pxLeft = line ? number(f[LEFT]) : 0;
    lpRec->pxTop = line ? number(f[TOP]) : 0;
    lpRec->pxRight = line ? number(f[RIGHT]) : 0;
    lpRec->pxBottom = line ? number(f[BOTTOM]) : 0;
    free(line);
    return found;
}

int GetAccRoleText(int Role, char *lpString, int nMaxCount)
{
    int known = Role >= 1 && Role <= (int)(sizeof roles / sizeof roles[0]);

    return copy(known ? roles[Role - 1] : "unknown object", lpString, nMaxCount);
}

int GetObjType(int x, int y)
{
    return number_field(x, y, TYPE);
}

/* Licence registration: the stand-in refuses every key. */
int RegistKey(const char *LicenseKey)
{
    (void)LicenseKey;
    return 0;
}
