/* Stand-in for the Windows shell library Shlwapi.dll: AssocQueryString, the one call the console's
   help makes. It names the program that opens a file type: for web pages (.html, .htm) that is
   xdg-open, the desktop's opener, which hands the page to the associated browser. Also the path
   helpers that part 021 calls: PathGetCharType (what a character may be in a path) and
   PathIsRelative (for a path of this system: not starting with /). */
#include <string.h>
#include <strings.h>

#define S_OK 0u
#define S_FALSE 1u
#define E_POINTER 0x80004003u
#define HRESULT_NO_ASSOCIATION 0x80070483u
#define ASSOCSTR_EXECUTABLE 2

unsigned int AssocQueryString(unsigned int flags, int str, const char *pszAssoc, const char *pszExtra,
                              char *pszOut, unsigned int *pcchOut)
{
    const char *program = "xdg-open";
    unsigned int needed = (unsigned int)strlen(program) + 1;

    if (str != ASSOCSTR_EXECUTABLE || pszAssoc == NULL
        || (strcasecmp(pszAssoc, ".html") != 0 && strcasecmp(pszAssoc, ".htm") != 0))
    {
        return HRESULT_NO_ASSOCIATION;
    }
    if (pszOut == NULL)
    {
        *pcchOut = needed;
        return S_FALSE;
    }
    if (*pcchOut < needed)
    {
        *pcchOut = needed;
        return E_POINTER;
    }
    memcpy(pszOut, program, needed);
    *pcchOut = needed;
    return S_OK;
}

#define GCT_INVALID 0u
#define GCT_LFNCHAR 1u
#define GCT_SHORTCHAR 2u
#define GCT_WILD 4u
#define GCT_SEPARATOR 8u

unsigned int PathGetCharType(unsigned char ch)
{
    if (ch == '*' || ch == '?')
        return GCT_WILD;
    if (ch == '\\' || ch == '/' || ch == ':')
        return GCT_SEPARATOR;
    if (ch < 32 || ch == '"' || ch == '<' || ch == '>' || ch == '|')
        return GCT_INVALID;
    if (ch == ' ' || ch == '+' || ch == ',' || ch == ';' || ch == '=' || ch == '[' || ch == ']')
        return GCT_LFNCHAR;
    return GCT_LFNCHAR | GCT_SHORTCHAR;
}

int PathIsRelative(const char *path)
{
    return path == NULL || path[0] != '/';
}
