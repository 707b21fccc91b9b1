/* Stand-in for the Windows DLLs kernel32 (INI files) and wininet (connectivity check), for Mono on
   Linux: App.config maps kernel32 and wininet to libwin32stub.so with dllmap.
   Mono 6.8 passes a Declare's ByVal String as VBByRefStr: a UTF-8 char* whatever the charset (so
   the "W" function gets UTF-8 too). INI files are UTF-8 on disk; paths may use backslashes. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ifaddrs.h>
#include <net/if.h>
#include <sys/socket.h>

static char *fixpath(const char *p) {
    char *s = strdup(p), *c;
    for (c = s; *c; c++) if (*c == '\\') *c = '/';
    return s;
}

/* Whole file, NUL-terminated; an empty buffer when the file is missing. */
static char *slurp(const char *path, long *len) {
    FILE *f = fopen(path, "rb");
    char *b;
    *len = 0;
    if (f) { fseek(f, 0, SEEK_END); *len = ftell(f); rewind(f); }
    b = malloc(*len + 1);
    if (f) { *len = fread(b, 1, *len, f); fclose(f); }
    b[*len] = 0;
    return b;
}

static int blank(char c) { return c == ' ' || c == '\t' || c == '\r'; }

/* Same name, ignoring case and surrounding blanks. */
static int same(const char *a, const char *e, const char *name) {
    size_t n;
    while (a < e && blank(*a)) a++;
    while (e > a && blank(e[-1])) e--;
    n = e - a;
    return strlen(name) == n && strncasecmp(a, name, n) == 0;
}

/* Looks for key in section. Returns 1 when found: line..lend is its line without the line end,
   val..vend its trimmed value. secend is just past the section's last non-blank line, or NULL
   when the section is missing. */
typedef struct { char *secend, *line, *lend, *val, *vend; } hit;
static int find(char *b, const char *sec, const char *key, hit *h) {
    char *p = b, *s, *e, *eq;
    int in = 0;
    h->secend = NULL;
    while (*p) {
        s = p;
        e = strchr(p, '\n');
        p = e ? e + 1 : s + strlen(s);
        e = e ? e : p;
        while (s < e && blank(*s)) s++;
        if (s == e) continue;
        if (*s == '[') {
            char *c = memchr(s, ']', e - s);
            in = c && same(s + 1, c, sec);
            if (in) h->secend = p;
            continue;
        }
        if (!in) continue;
        h->secend = p;
        eq = memchr(s, '=', e - s);
        if (eq && same(s, eq, key)) {
            h->line = s; h->lend = e > s && e[-1] == '\r' ? e - 1 : e;
            for (h->val = eq + 1; h->val < h->lend && blank(*h->val); h->val++) ;
            for (h->vend = h->lend; h->vend > h->val && blank(h->vend[-1]); h->vend--) ;
            return 1;
        }
    }
    return 0;
}

/* After the call Mono reads each string back as its first Length (UTF-16 units) bytes of UTF-8,
   which breaks on a cut character: cut it at a whole character and pad with NULs instead. */
static void giveback(char *s) {
    size_t n = 0, k, i;
    if (!s) return;
    for (i = 0; s[i]; i++) n += ((s[i] & 0xC0) != 0x80) + ((unsigned char)s[i] >= 0xF0);
    for (k = n; k && (s[k] & 0xC0) == 0x80; k--) ;
    memset(s + k, 0, n - k);
}

int GetPrivateProfileString(char *sec, char *key, char *def, char *out, int size, char *file) {
    long len;
    char *path, *b;
    const char *v;
    size_t n;
    hit h;
    if (!out || size <= 0) return 0;
    path = fixpath(file);
    b = slurp(path, &len);
    if (sec && key && find(b, sec, key, &h)) { v = h.val; n = h.vend - h.val; }
    else { v = def ? def : ""; n = strlen(v); while (n && blank(v[n - 1])) n--; }
    if (n > (size_t)size - 1) {   /* cut to the buffer, not inside a UTF-8 character */
        n = size - 1;
        while (n && (v[n] & 0xC0) == 0x80) n--;
    }
    memcpy(out, v, n);
    out[n] = 0;
    giveback(sec); giveback(key); giveback(def); giveback(file);
    free(b); free(path);
    return (int)n;
}

/* Sets key=value in place, or adds the key at the end of its section, or adds both at the end. */
int WritePrivateProfileStringW(char *sec, char *key, char *val, char *file) {
    char *path, *b, *a, *z;
    const char *nl;
    long len;
    int ok = 0;
    hit h;
    FILE *o;
    if (!sec || !key || !file) return 0;
    if (!val) val = "";
    path = fixpath(file);
    b = slurp(path, &len);
    nl = len && b[len - 1] != '\n' ? "\n" : "";
    if (find(b, sec, key, &h)) { a = h.line; z = h.lend; nl = ""; }
    else if (h.secend) { a = z = h.secend; if (a < b + len) nl = ""; }
    else a = z = b + len;
    if ((o = fopen(path, "wb"))) {
        fwrite(b, 1, a - b, o);
        if (a == z && !h.secend) fprintf(o, "%s[%s]\n%s=%s\n", nl, sec, key, val);
        else fprintf(o, a == z ? "%s%s=%s\n" : "%s%s=%s", nl, key, val);
        fwrite(z, 1, b + len - z, o);
        ok = fclose(o) == 0;
    }
    giveback(sec); giveback(key); giveback(val); giveback(file);
    free(b); free(path);
    return ok;
}

/* Connected when an interface other than loopback is up and has an IP address. */
int InternetGetConnectedState(int *flags, int reserved) {
    struct ifaddrs *l, *i;
    int up = 0;
    (void)reserved;
    if (getifaddrs(&l) == 0) {
        for (i = l; i; i = i->ifa_next)
            if (i->ifa_addr && (i->ifa_flags & IFF_UP) && !(i->ifa_flags & IFF_LOOPBACK) &&
                (i->ifa_addr->sa_family == AF_INET || i->ifa_addr->sa_family == AF_INET6)) up = 1;
        freeifaddrs(l);
    }
    if (flags) *flags = up ? 0x02 : 0x20;   /* INTERNET_CONNECTION_LAN / _OFFLINE */
    return up;
}
