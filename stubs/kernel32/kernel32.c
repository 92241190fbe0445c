/* Stand-in (stubs/) for kernel32.dll's GetShortPathName, which DBF.vb imports: Mono maps
   "kernel32.dll" to this library through the dllmap in the program's config (non-Windows builds).
   Like Windows it reads backslashes as separators, finds the file whatever the case of its name,
   writes the file's path into the buffer and leaves the buffer empty for a missing file. */
#include <dirent.h>
#include <stdio.h>
#include <string.h>
#include <strings.h>

int GetShortPathName(const char *longPath, char *shortPath, int cchBuffer)
{
    char path[4096], found[4096] = "";
    char *slash, *name;
    const char *dir;
    DIR *d;
    struct dirent *e;

    if (cchBuffer > 0)
        shortPath[0] = '\0';
    snprintf(path, sizeof path, "%s", longPath);
    for (char *c = path; *c; c++)
        if (*c == '\\')
            *c = '/';
    slash = strrchr(path, '/');
    if (slash) {
        *slash = '\0';
        dir = slash == path ? "/" : path;
        name = slash + 1;
    } else {
        dir = ".";
        name = path;
    }
    d = opendir(dir);
    if (!d)
        return 0;
    while ((e = readdir(d)) != NULL)
        if (strcasecmp(e->d_name, name) == 0) {
            snprintf(found, sizeof found, "%s/%s", slash ? dir : ".", e->d_name);
            break;
        }
    closedir(d);
    if (found[0] == '\0')
        return 0;
    if ((int)strlen(found) >= cchBuffer)
        return (int)strlen(found) + 1;
    strcpy(shortPath, found);
    return (int)strlen(found);
}
