/* Stand-in for Windows' kernel32.dll: GetPrivateProfileString, which reads a value of an INI file
   ("[section]" lines, then "key=value" lines; names compared without case, blanks around them
   dropped). The value, or the default when the file, section or key is missing, is copied into the
   buffer (cut to size - 1 characters); the result is the number of characters copied. */
#include <stdio.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>

static char *trim(char *s)
{
    char *end;
    while (isspace((unsigned char)*s))
        s++;
    end = s + strlen(s);
    while (end > s && isspace((unsigned char)end[-1]))
        *--end = '\0';
    return s;
}

long GetPrivateProfileString(const char *section, const char *key, const char *def,
                             char *value, int size, const char *file)
{
    char line[1024];
    const char *found = def ? def : "";
    char copy[1024];
    int in_section = 0;
    FILE *f = fopen(file, "r");
    if (f)
    {
        while (fgets(line, sizeof line, f))
        {
            char *s = trim(line);
            if (*s == '[')
            {
                char *close = strchr(s, ']');
                if (close)
                    *close = '\0';
                in_section = strcasecmp(trim(s + 1), section) == 0;
            }
            else if (in_section && *s != ';')
            {
                char *equals = strchr(s, '=');
                if (equals)
                {
                    *equals = '\0';
                    if (strcasecmp(trim(s), key) == 0)
                    {
                        strncpy(copy, trim(equals + 1), sizeof copy - 1);
                        copy[sizeof copy - 1] = '\0';
                        found = copy;
                        break;
                    }
                }
            }
        }
        fclose(f);
    }
    if (size <= 0)
        return 0;
    strncpy(value, found, size - 1);
    value[size - 1] = '\0';
    return (long)strlen(value);
}
