/* Stand-in for kernel32's GetPrivateProfileString, loaded by Mono as libkernel32.so from the
 * program's folder. Reads the INI file as Windows does: the path as the program built it
 * (backslashes), section and key without regard to case, blanks around names and values dropped,
 * one pair of surrounding quotes removed, the default when the file, section or key is absent. */
#include <ctype.h>
#include <stdio.h>
#include <string.h>
#include <strings.h>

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

static int copy_out(const char *value, char *buffer, int size)
{
    int length = (int)strlen(value);
    if (size <= 0)
        return 0;
    if (length > size - 1)
        length = size - 1;
    memcpy(buffer, value, length);
    buffer[length] = '\0';
    return length;
}

int GetPrivateProfileString(const char *section, const char *key, const char *def,
                            char *buffer, int size, const char *file_name)
{
    char path[4096], line[4096];
    int in_section = 0, i;
    FILE *file;

    for (i = 0; file_name[i] && i < (int)sizeof path - 1; i++)
        path[i] = file_name[i] == '\\' ? '/' : file_name[i];
    path[i] = '\0';

    file = fopen(path, "r");
    if (file != NULL) {
        while (fgets(line, sizeof line, file) != NULL) {
            char *text = trim(line), *equals;
            if (*text == '[') {
                char *close = strchr(text, ']');
                if (close != NULL)
                    *close = '\0';
                in_section = strcasecmp(trim(text + 1), section) == 0;
            } else if (in_section && *text != ';' && (equals = strchr(text, '=')) != NULL) {
                char *value;
                size_t length;
                *equals = '\0';
                if (strcasecmp(trim(text), key) != 0)
                    continue;
                value = trim(equals + 1);
                length = strlen(value);
                if (length >= 2 && (value[0] == '"' || value[0] == '\'') && value[length - 1] == value[0]) {
                    value[length - 1] = '\0';
                    value++;
                }
                fclose(file);
                return copy_out(value, buffer, size);
            }
        }
        fclose(file);
    }
    return copy_out(def != NULL ? def : "", buffer, size);
}
