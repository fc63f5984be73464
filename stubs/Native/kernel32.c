/* Stand-in for the Windows kernel32 function that the program declares and calls itself
 * ("Declare Function FormatMessage Lib "kernel32" Alias "FormatMessageA"" in 002's
 * DirectoryConstants), which Mono cannot find on Linux. Built as libkernel32.so next to the
 * program (Native.targets), where Mono looks for a library named "kernel32".
 * FormatMessageA with FORMAT_MESSAGE_FROM_SYSTEM gives the system's text for an error number:
 * a Win32 error code, or an HRESULT (those of FACILITY_WIN32 carry a Win32 code in their low word).
 * The table holds the common codes of file, account and directory work; for any other number it
 * fails with ERROR_MR_MID_NOT_FOUND, as Windows does for a number it has no text for. The last
 * error goes through errno, which Mono hands to Err.LastDllError. */
#include <errno.h>
#include <string.h>

#define FORMAT_MESSAGE_FROM_SYSTEM 0x00001000u
#define ERROR_INVALID_PARAMETER 87
#define ERROR_INSUFFICIENT_BUFFER 122
#define ERROR_MR_MID_NOT_FOUND 317

static const struct { unsigned int code; const char *text; } messages[] = {
    { 0, "The operation completed successfully." },
    { 1, "Incorrect function." },
    { 2, "The system cannot find the file specified." },
    { 3, "The system cannot find the path specified." },
    { 5, "Access is denied." },
    { 6, "The handle is invalid." },
    { 8, "Not enough memory resources are available to process this command." },
    { 32, "The process cannot access the file because it is being used by another process." },
    { 53, "The network path was not found." },
    { 87, "The parameter is incorrect." },
    { 122, "The data area passed to a system call is too small." },
    { 1317, "The specified account does not exist." },
    { 1326, "The user name or password is incorrect." },
    { 1332, "No mapping between account names and security IDs was done." },
    { 1355, "The specified domain either does not exist or could not be contacted." },
    { 1722, "The RPC server is unavailable." },
    { 8240, "There is no such object on the server." },
    { 8250, "The server is not operational." },
    { 0x80004001u, "Not implemented" },
    { 0x80004002u, "No such interface supported" },
    { 0x80004005u, "Unspecified error" },
    { 0x800401F3u, "Invalid class string" },
};

unsigned int FormatMessageA(unsigned int flags, const void *source, unsigned int id,
                            unsigned int language, char *buffer, unsigned int size, void *arguments)
{
    const char *text = NULL;
    unsigned int code = id, i;
    size_t length;
    (void)source; (void)language; (void)arguments;

    if (!(flags & FORMAT_MESSAGE_FROM_SYSTEM) || buffer == NULL) {
        errno = ERROR_INVALID_PARAMETER;
        return 0;
    }
    /* HRESULT_FROM_WIN32: severity 1, facility 7, the Win32 code in the low word. */
    if ((id & 0xFFFF0000u) == 0x80070000u)
        code = id & 0xFFFFu;
    for (i = 0; i < sizeof messages / sizeof messages[0]; i++)
        if (messages[i].code == code)
            text = messages[i].text;
    if (text == NULL) {
        errno = ERROR_MR_MID_NOT_FOUND;
        return 0;
    }
    /* System messages end in CR LF; the count returned leaves out the terminating null. */
    length = strlen(text) + 2;
    if (length + 1 > size) {
        errno = ERROR_INSUFFICIENT_BUFFER;
        return 0;
    }
    memcpy(buffer, text, length - 2);
    memcpy(buffer + length - 2, "\r\n", 3);
    errno = 0;
    return (unsigned int)length;
}
