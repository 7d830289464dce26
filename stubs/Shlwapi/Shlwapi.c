/* Stand-in for the Windows shell library Shlwapi.dll: AssocQueryString, the one call the console's
   help makes. It names the program that opens a file type: for web pages (.html, .htm) that is
   xdg-open, the desktop's opener, which hands the page to the associated browser. */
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
