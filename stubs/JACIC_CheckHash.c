/* Stand-in for Plugins\JACIC_CheckHash.dll (a Windows DLL that is not available here).
 * JACIC_CheckHashValue(path) checks a text file whose last line holds the SHA-256 digest
 * (64 hex digits) of every byte before that line:
 *   0 = the digest matches, 1 = it does not (the file was altered), -1 = the file cannot be read
 *   or has no digest line.  The digest comes from OpenSSL's libcrypto. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <ctype.h>
#include <openssl/sha.h>

int JACIC_CheckHashValue(const char *check_file)
{
    char path[4096];
    size_t n = strlen(check_file);
    if (n >= sizeof(path)) return -1;
    for (size_t i = 0; i <= n; i++) path[i] = check_file[i] == '\\' ? '/' : check_file[i];

    FILE *fp = fopen(path, "rb");
    if (!fp) return -1;
    fseek(fp, 0, SEEK_END);
    long size = ftell(fp);
    fseek(fp, 0, SEEK_SET);
    char *buf = malloc(size + 1);
    if (!buf || fread(buf, 1, size, fp) != (size_t)size) { fclose(fp); free(buf); return -1; }
    fclose(fp);

    long end = size;                               /* the last line, without its line end */
    while (end > 0 && (buf[end - 1] == '\n' || buf[end - 1] == '\r')) end--;
    long start = end;
    while (start > 0 && buf[start - 1] != '\n') start--;
    if (start == 0 || end - start != 64) { free(buf); return -1; }

    unsigned char digest[SHA256_DIGEST_LENGTH];
    SHA256((unsigned char *)buf, start, digest);
    int result = 0;
    for (int i = 0; i < SHA256_DIGEST_LENGTH; i++) {
        char hex[3];
        snprintf(hex, sizeof(hex), "%02x", digest[i]);
        if (!isxdigit((unsigned char)buf[start + 2 * i]) || !isxdigit((unsigned char)buf[start + 2 * i + 1])) { free(buf); return -1; }
        if (tolower((unsigned char)buf[start + 2 * i]) != hex[0] || tolower((unsigned char)buf[start + 2 * i + 1]) != hex[1]) result = 1;
    }
    free(buf);
    return result;
}
