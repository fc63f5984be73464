/* Stand-in for the Windows advapi32 function that the program declares and calls itself
 * ("Declare Function LookupAccountSid Lib "advapi32.dll" Alias "LookupAccountSidA"" in 002's
 * DirectoryConstants), which Mono cannot find on Linux. Built as libadvapi32.so next to the
 * program (Native.targets), where Mono looks for a library named "advapi32.dll".
 * The collectors call it for the SIDs of foreign security principals. Windows answers the
 * well-known SIDs (Everyone, NT AUTHORITY\..., BUILTIN\...) on any machine without asking a
 * directory, and so does this table. Any other SID belongs to a domain whose controller this
 * library cannot reach, so it answers ERROR_NONE_MAPPED, as Windows does for a SID that no
 * domain it can reach knows. The last error goes through errno, which Mono hands to
 * Err.LastDllError. */
#include <errno.h>
#include <stdio.h>
#include <string.h>

#define ERROR_INSUFFICIENT_BUFFER 122
#define ERROR_NONE_MAPPED 1332
#define ERROR_INVALID_SID 1337

/* SID_NAME_USE */
#define SidTypeAlias 4
#define SidTypeWellKnownGroup 5

static const struct { const char *sid, *domain, *name; int use; } wellknown[] = {
    { "S-1-0-0", "", "NULL SID", SidTypeWellKnownGroup },
    { "S-1-1-0", "", "Everyone", SidTypeWellKnownGroup },
    { "S-1-2-0", "", "LOCAL", SidTypeWellKnownGroup },
    { "S-1-3-0", "", "CREATOR OWNER", SidTypeWellKnownGroup },
    { "S-1-3-1", "", "CREATOR GROUP", SidTypeWellKnownGroup },
    { "S-1-5-1", "NT AUTHORITY", "DIALUP", SidTypeWellKnownGroup },
    { "S-1-5-2", "NT AUTHORITY", "NETWORK", SidTypeWellKnownGroup },
    { "S-1-5-3", "NT AUTHORITY", "BATCH", SidTypeWellKnownGroup },
    { "S-1-5-4", "NT AUTHORITY", "INTERACTIVE", SidTypeWellKnownGroup },
    { "S-1-5-6", "NT AUTHORITY", "SERVICE", SidTypeWellKnownGroup },
    { "S-1-5-7", "NT AUTHORITY", "ANONYMOUS LOGON", SidTypeWellKnownGroup },
    { "S-1-5-9", "NT AUTHORITY", "ENTERPRISE DOMAIN CONTROLLERS", SidTypeWellKnownGroup },
    { "S-1-5-10", "NT AUTHORITY", "SELF", SidTypeWellKnownGroup },
    { "S-1-5-11", "NT AUTHORITY", "Authenticated Users", SidTypeWellKnownGroup },
    { "S-1-5-13", "NT AUTHORITY", "TERMINAL SERVER USER", SidTypeWellKnownGroup },
    { "S-1-5-14", "NT AUTHORITY", "REMOTE INTERACTIVE LOGON", SidTypeWellKnownGroup },
    { "S-1-5-15", "NT AUTHORITY", "This Organization", SidTypeWellKnownGroup },
    { "S-1-5-18", "NT AUTHORITY", "SYSTEM", SidTypeWellKnownGroup },
    { "S-1-5-19", "NT AUTHORITY", "LOCAL SERVICE", SidTypeWellKnownGroup },
    { "S-1-5-20", "NT AUTHORITY", "NETWORK SERVICE", SidTypeWellKnownGroup },
    { "S-1-5-32-544", "BUILTIN", "Administrators", SidTypeAlias },
    { "S-1-5-32-545", "BUILTIN", "Users", SidTypeAlias },
    { "S-1-5-32-546", "BUILTIN", "Guests", SidTypeAlias },
    { "S-1-5-32-548", "BUILTIN", "Account Operators", SidTypeAlias },
    { "S-1-5-32-549", "BUILTIN", "Server Operators", SidTypeAlias },
    { "S-1-5-32-550", "BUILTIN", "Print Operators", SidTypeAlias },
    { "S-1-5-32-551", "BUILTIN", "Backup Operators", SidTypeAlias },
    { "S-1-5-32-552", "BUILTIN", "Replicator", SidTypeAlias },
    { "S-1-5-32-554", "BUILTIN", "Pre-Windows 2000 Compatible Access", SidTypeAlias },
    { "S-1-5-32-555", "BUILTIN", "Remote Desktop Users", SidTypeAlias },
};

/* The text form of a binary SID: revision, count of sub-authorities, a 48-bit big-endian
 * identifier authority, then the little-endian 32-bit sub-authorities. */
static int sid_text(const unsigned char *sid, char *text, size_t size)
{
    unsigned long long authority = 0;
    size_t used;
    int i, count;

    if (sid == NULL || sid[0] != 1 || sid[1] > 15)
        return 0;
    count = sid[1];
    for (i = 2; i < 8; i++)
        authority = (authority << 8) | sid[i];
    used = (size_t)snprintf(text, size, "S-1-%llu", authority);
    for (i = 0; i < count && used < size; i++) {
        const unsigned char *p = sid + 8 + 4 * i;
        unsigned long sub = p[0] | (p[1] << 8) | (p[2] << 16) | ((unsigned long)p[3] << 24);
        used += (size_t)snprintf(text + used, size - used, "-%lu", sub);
    }
    return used < size;
}

int LookupAccountSidA(const char *system_name, const unsigned char *sid, char *name,
                      int *cch_name, char *domain, int *cch_domain, int *use)
{
    char text[200];
    size_t i;
    (void)system_name;

    if (!sid_text(sid, text, sizeof text)) {
        errno = ERROR_INVALID_SID;
        return 0;
    }
    for (i = 0; i < sizeof wellknown / sizeof wellknown[0]; i++) {
        int name_length = (int)strlen(wellknown[i].name);
        int domain_length = (int)strlen(wellknown[i].domain);
        if (strcmp(wellknown[i].sid, text) != 0)
            continue;
        /* Too small a buffer: both counts come back with the sizes needed, null included. */
        if (name == NULL || domain == NULL || *cch_name <= name_length || *cch_domain <= domain_length) {
            *cch_name = name_length + 1;
            *cch_domain = domain_length + 1;
            errno = ERROR_INSUFFICIENT_BUFFER;
            return 0;
        }
        memcpy(name, wellknown[i].name, (size_t)name_length + 1);
        memcpy(domain, wellknown[i].domain, (size_t)domain_length + 1);
        *cch_name = name_length;
        *cch_domain = domain_length;
        *use = wellknown[i].use;
        errno = 0;
        return 1;
    }
    errno = ERROR_NONE_MAPPED;
    return 0;
}
