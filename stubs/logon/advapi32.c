/*
 * Stand-in for the Windows logon and LSA API (advapi32.dll, and CloseHandle of kernel32.dll) that the
 * installer calls through P/Invoke. Built as libadvapi32.so and libkernel32.so by stubs/start; Mono finds
 * them on LD_LIBRARY_PATH. Accounts come from the file named by LANRALOR_LOGON_ACCOUNTS, one
 * "DOMAIN\user password" a line ("*" as domain matches any), read at each call. Granted rights are
 * appended to $STUBS_RUN/lsa.log.
 */
#include <errno.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

#define ERROR_LOGON_FAILURE 1326
#define ERROR_NONE_MAPPED 1332

/* UTF-16 string from .NET (CharSet.Unicode) to ASCII; other characters become '?' */
static void narrow(const uint16_t *w, char *out, size_t size)
{
    size_t i = 0;
    for (; w && w[i] && i + 1 < size; i++)
        out[i] = w[i] < 128 ? (char)w[i] : '?';
    out[i] = 0;
}

/* 1 when domain\user (and the password, unless NULL) is in the accounts file */
static int find_account(const char *domain, const char *user, const char *password)
{
    const char *path = getenv("LANRALOR_LOGON_ACCOUNTS");
    FILE *f = path ? fopen(path, "r") : NULL;
    char line[512], *sep, *pw;
    int found = 0;
    if (!f)
        return 0;
    while (!found && fgets(line, sizeof line, f)) {
        line[strcspn(line, "\r\n")] = 0;
        if (!(sep = strchr(line, '\\')) || !(pw = strchr(sep, ' ')))
            continue;
        *sep++ = 0;
        *pw++ = 0;
        found = (strcmp(line, "*") == 0 || strcasecmp(line, domain) == 0) && strcasecmp(sep, user) == 0 &&
                (password == NULL || strcmp(pw, password) == 0);
    }
    fclose(f);
    return found;
}

int LogonUserW(const uint16_t *user, const uint16_t *domain, const uint16_t *password, int type, int provider,
               intptr_t *token)
{
    char u[256], d[256], p[256];
    narrow(user, u, sizeof u);
    narrow(domain, d, sizeof d);
    narrow(password, p, sizeof p);
    (void)type;
    (void)provider;
    if (!find_account(d, u, p)) {
        *token = 0;
        errno = ERROR_LOGON_FAILURE;
        return 0;
    }
    *token = 0x4C4C; /* a handle that CloseHandle accepts */
    return 1;
}

int LogonUser(const uint16_t *user, const uint16_t *domain, const uint16_t *password, int type, int provider,
              intptr_t *token)
{
    return LogonUserW(user, domain, password, type, provider, token);
}

int CloseHandle(intptr_t handle)
{
    return handle != 0;
}

/* LSA: the SID is the account name itself, kept as an ASCII string */
int LookupAccountNameW(const uint16_t *system, const uint16_t *account, void *sid, uint32_t *sidSize,
                       uint16_t *domain, uint32_t *domainSize, int *use)
{
    char a[256], d[256], *user;
    (void)system;
    narrow(account, a, sizeof a);
    strcpy(d, a);
    user = strchr(d, '\\');
    if (user)
        *user++ = 0;
    if (!find_account(user ? d : "*", user ? user : d, NULL)) {
        errno = ERROR_NONE_MAPPED;
        return 0;
    }
    if (!sid || *sidSize < strlen(a) + 1 || *domainSize < 1) {
        *sidSize = strlen(a) + 1;
        *domainSize = 1;
        errno = 122; /* ERROR_INSUFFICIENT_BUFFER */
        return 0;
    }
    strcpy((char *)sid, a);
    if (domain)
        domain[0] = 0;
    *domainSize = 0;
    *use = 1;
    return 1;
}

typedef struct { uint16_t length, maximumLength; uint16_t *buffer; } LSA_UNICODE_STRING;

uint32_t LsaOpenPolicy(void *system, void *attributes, uint32_t access, intptr_t *policy)
{
    (void)system;
    (void)attributes;
    (void)access;
    *policy = 0x5053;
    return 0;
}

uint32_t LsaAddAccountRights(intptr_t policy, const char *sid, LSA_UNICODE_STRING *rights, uint32_t count)
{
    const char *run = getenv("STUBS_RUN");
    char path[1024], right[256];
    FILE *f;
    uint32_t i;
    if (policy != 0x5053)
        return 0xC0000008; /* STATUS_INVALID_HANDLE */
    snprintf(path, sizeof path, "%s/lsa.log", run ? run : "/tmp");
    if (!(f = fopen(path, "a")))
        return 0xC0000022; /* STATUS_ACCESS_DENIED */
    for (i = 0; i < count; i++) {
        size_t n = rights[i].length / 2 < sizeof right - 1 ? rights[i].length / 2 : sizeof right - 1, j;
        for (j = 0; j < n; j++)
            right[j] = (char)rights[i].buffer[j];
        right[n] = 0;
        fprintf(f, "%s %s\n", sid, right);
    }
    fclose(f);
    return 0;
}

uint32_t LsaClose(intptr_t policy)
{
    (void)policy;
    return 0;
}

uint32_t LsaNtStatusToWinError(uint32_t status)
{
    return status == 0 ? 0 : 5;
}
