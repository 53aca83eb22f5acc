/* Stand-in for Windows' netapi32.dll NetWkstaGetInfo/NetApiBufferFree and mpr.dll WNetAddConnection3/
 * WNetCancelConnection2, as 012 AuditingInfoBase.GetNetBiosName calls them, for Mono on Linux.
 * NetWkstaGetInfo(server, 100) asks that DC's directory over LDAP (libldap): the computer name is the first RDN of
 * the rootDSE's serverName, the NetBIOS domain name is the nETBIOSName of the crossRef of the default naming
 * context. Without credentials the directory refuses the second question and the call answers access denied (5),
 * as Windows does; WNetAddConnection3 to \\server\IPC$ checks the user and password, when given, with a bind to that
 * server: wrong ones answer the logon failure (1326) and are not kept, right ones are kept for that server until
 * WNetCancelConnection2, and NetWkstaGetInfo binds with them.
 * Strings: Mono hands VB Declare's ByVal String parameters over as UTF-8 (VBByRefStr), whatever the Declare's
 * charset, and NETRESOURCE's LPTStr fields too; WKSTA_INFO_100's LPWStr fields are read back as UTF-16.
 * Build: gcc -shared -fPIC -o libnetapi32.so netapi32.c -lldap; libmpr.so is a link to it (see build.sh). */
#define LDAP_DEPRECATED 0
#include <ldap.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

typedef struct { uint32_t platform_id; uint16_t *computername, *langroup; uint32_t ver_major, ver_minor; } WKSTA_INFO_100;
typedef struct { uint32_t scope, type, displaytype, usage; char *local, *remote, *comment, *provider; } NETRESOURCE;
#define MAXC 16
static struct { char *server, *user, *password; } conns[MAXC];
static void *bufs[MAXC];

static const char *host(const char *s) { while (*s == '\\') s++; return s; }
static int find(const char *server) {
    for (int i = 0; i < MAXC; i++) if (conns[i].server && !strcasecmp(conns[i].server, server)) return i;
    return -1;
}
static char *first(LDAP *ld, const char *base, int scope, const char *filter, const char *attr, int *rc) {
    char *attrs[] = { (char *)attr, NULL }, *v = NULL;
    LDAPMessage *res = NULL;
    *rc = ldap_search_ext_s(ld, base, scope, filter, attrs, 0, NULL, NULL, NULL, 0, &res);
    LDAPMessage *e = *rc == LDAP_SUCCESS ? ldap_first_entry(ld, res) : NULL;
    struct berval **vals = e ? ldap_get_values_len(ld, e, attr) : NULL;
    if (vals && vals[0]) v = strndup(vals[0]->bv_val, vals[0]->bv_len);
    else if (*rc == LDAP_SUCCESS) *rc = LDAP_NO_SUCH_OBJECT;
    ldap_value_free_len(vals); ldap_msgfree(res);
    return v;
}
static int logon(const char *server, const char *user, const char *password, LDAP **ld) { /* an LDAP result code */
    char uri[300];
    int version = 3;
    struct timeval tv = { 10, 0 };
    struct berval cred = { strlen(password), (char *)password };
    snprintf(uri, sizeof uri, "ldap://%s", server);
    if (ldap_initialize(ld, uri) != LDAP_SUCCESS) return LDAP_SERVER_DOWN;
    ldap_set_option(*ld, LDAP_OPT_PROTOCOL_VERSION, &version);
    ldap_set_option(*ld, LDAP_OPT_NETWORK_TIMEOUT, &tv);
    ldap_set_option(*ld, LDAP_OPT_REFERRALS, LDAP_OPT_OFF);
    return ldap_sasl_bind_s(*ld, user, LDAP_SASL_SIMPLE, &cred, NULL, NULL, NULL);
}
static uint16_t *put(uint16_t *p, const char *s) { while (*s) *p++ = (unsigned char)*s++; *p = 0; return p + 1; }

uint32_t NetWkstaGetInfo(const char *servername, uint32_t level, uint8_t **bufptr) {
    if (level != 100) return 124; /* ERROR_INVALID_LEVEL */
    const char *server = host(servername ? servername : "localhost");
    int i = find(server), rc;
    uint32_t status = 53; /* ERROR_BAD_NETPATH */
    char *dn = NULL, *cfg = NULL, *srv = NULL, *dom = NULL, filter[600];
    LDAP *ld = NULL;
    rc = logon(server, i >= 0 ? conns[i].user : "", i >= 0 ? conns[i].password : "", &ld);
    if (!ld) return status;
    if (rc == LDAP_INVALID_CREDENTIALS) status = 1326; /* ERROR_LOGON_FAILURE */
    if (rc != LDAP_SUCCESS) goto out;
    dn = first(ld, "", LDAP_SCOPE_BASE, "(objectClass=*)", "defaultNamingContext", &rc);
    cfg = first(ld, "", LDAP_SCOPE_BASE, "(objectClass=*)", "configurationNamingContext", &rc);
    srv = first(ld, "", LDAP_SCOPE_BASE, "(objectClass=*)", "serverName", &rc);
    if (!dn || !cfg || !srv) goto out;
    snprintf(filter, sizeof filter, "(&(objectClass=crossRef)(nCName=%s))", dn);
    dom = first(ld, cfg, LDAP_SCOPE_SUBTREE, filter, "nETBIOSName", &rc);
    if (!dom) { status = rc == LDAP_NO_SUCH_OBJECT ? 1355 /* ERROR_NO_SUCH_DOMAIN */ : 5 /* ERROR_ACCESS_DENIED */; goto out; }
    char *name = strchr(srv, '=') + 1, *end = strchr(name, ',');
    if (end) *end = 0;
    WKSTA_INFO_100 *w = calloc(1, sizeof *w + 2 * (strlen(name) + strlen(dom) + 2));
    w->platform_id = 500; /* PLATFORM_ID_NT */
    w->computername = (uint16_t *)(w + 1);
    w->langroup = put(w->computername, name);
    put(w->langroup, dom);
    for (i = 0; i < MAXC && bufs[i]; i++);
    if (i < MAXC) bufs[i] = w;
    *bufptr = (uint8_t *)w; status = 0;
out:
    free(dn); free(cfg); free(srv); free(dom);
    ldap_unbind_ext_s(ld, NULL, NULL);
    return status;
}

uint32_t NetApiBufferFree(void *buffer) { /* frees only what NetWkstaGetInfo handed out */
    for (int i = 0; i < MAXC; i++) if (buffer && bufs[i] == buffer) { free(buffer); bufs[i] = NULL; return 0; }
    return 87; /* ERROR_INVALID_PARAMETER */
}

static char *sharehost(const char *remote) { /* \\server\IPC$ -> server */
    const char *h = host(remote), *e = strchr(h, '\\');
    return e ? strndup(h, e - h) : strdup(h);
}

uint32_t WNetCancelConnection2(const char *name, uint32_t flags, int force) {
    char *server = sharehost(name);
    int i = find(server);
    if (i >= 0) { free(conns[i].server); free(conns[i].user); free(conns[i].password); conns[i].server = NULL; }
    free(server);
    return 0;
}

uint32_t WNetAddConnection3(void *hwnd, NETRESOURCE *res, const char *password, const char *username, uint32_t flags) {
    WNetCancelConnection2(res->remote, 0, 0);
    char *server = sharehost(res->remote);
    if ((username && *username) || (password && *password)) {
        LDAP *ld = NULL;
        int rc = logon(server, username ? username : "", password ? password : "", &ld);
        if (ld) ldap_unbind_ext_s(ld, NULL, NULL);
        if (rc != LDAP_SUCCESS) { free(server); return rc == LDAP_INVALID_CREDENTIALS ? 1326 /* ERROR_LOGON_FAILURE */ : 53; }
    }
    for (int i = 0; i < MAXC; i++) if (!conns[i].server) {
        conns[i].server = server; server = NULL;
        conns[i].user = strdup(username ? username : "");
        conns[i].password = strdup(password ? password : "");
        break;
    }
    free(server);
    return 0;
}
