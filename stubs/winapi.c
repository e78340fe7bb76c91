/*
 * Stand-in for the Windows API calls the programs make (not Windows itself):
 * kernel32 INI functions (GetPrivateProfileString / WritePrivateProfileString /
 * GetPrivateProfileInt) with the Windows semantics the callers rely on, user32's window calls
 * as no-ops that fail, and the setupapi / hid / kernel32 CreateFile calls of cPortHID, behind
 * which stand two plain fake ZALDEFEN boards (see the second half of this file).
 * Built by the build with cc into libwinapi.so and mapped with <dllmap> in each App.config.
 */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

#define LINE_MAX_LEN 4096

typedef struct { char **line; int count; } ini_t;

/* Windows paths: backslashes become slashes. */
static void ini_path(const char *file, char *out, size_t size)
{
    size_t i;
    snprintf(out, size, "%s", file ? file : "");
    for (i = 0; out[i]; i++) if (out[i] == '\\') out[i] = '/';
}

static char *trim(char *s)
{
    char *e;
    while (*s && isspace((unsigned char)*s)) s++;
    e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = 0;
    return s;
}

static void ini_load(const char *file, ini_t *ini)
{
    char path[LINE_MAX_LEN], buf[LINE_MAX_LEN];
    FILE *f;
    ini->line = NULL; ini->count = 0;
    ini_path(file, path, sizeof path);
    if (!(f = fopen(path, "r"))) return;
    while (fgets(buf, sizeof buf, f)) {
        buf[strcspn(buf, "\r\n")] = 0;
        ini->line = realloc(ini->line, sizeof(char *) * (ini->count + 1));
        ini->line[ini->count++] = strdup(buf);
    }
    fclose(f);
}

static int ini_save(const char *file, ini_t *ini)
{
    char path[LINE_MAX_LEN];
    FILE *f;
    int i;
    ini_path(file, path, sizeof path);
    if (!(f = fopen(path, "w"))) return 0;
    for (i = 0; i < ini->count; i++) fprintf(f, "%s\r\n", ini->line[i]);
    fclose(f);
    return 1;
}

static void ini_free(ini_t *ini)
{
    int i;
    for (i = 0; i < ini->count; i++) free(ini->line[i]);
    free(ini->line);
}

static int is_blank(const char *s)
{
    while (*s && isspace((unsigned char)*s)) s++;
    return *s == 0;
}

/* The section name of a "[name]" line, or NULL. */
static int is_section(const char *line, char *name, size_t size)
{
    char tmp[LINE_MAX_LEN], *s, *e;
    snprintf(tmp, sizeof tmp, "%s", line);
    s = trim(tmp);
    if (*s != '[' || !(e = strchr(s, ']'))) return 0;
    *e = 0;
    snprintf(name, size, "%s", trim(s + 1));
    return 1;
}

/* The key of a "key=value" line; value points into the line. */
static int is_key(const char *line, char *key, size_t size, const char **value)
{
    char tmp[LINE_MAX_LEN], *eq;
    const char *p = line;
    while (*p && isspace((unsigned char)*p)) p++;
    if (*p == ';' || *p == '[' || !(eq = strchr(p, '='))) return 0;
    snprintf(tmp, sizeof tmp, "%.*s", (int)(eq - p), p);
    snprintf(key, size, "%s", trim(tmp));
    *value = eq + 1;
    return 1;
}

/* Index of the section's header line, and its end (first line after it), -1 when absent. */
static int find_section(ini_t *ini, const char *section, int *end)
{
    char name[LINE_MAX_LEN];
    int i, start = -1;
    for (i = 0; i < ini->count; i++) {
        if (!is_section(ini->line[i], name, sizeof name)) continue;
        if (start >= 0) break;
        if (strcasecmp(name, section) == 0) start = i;
    }
    *end = i;
    return start;
}

static int find_key(ini_t *ini, int start, int end, const char *key, const char **value)
{
    char name[LINE_MAX_LEN];
    int i;
    for (i = start + 1; i < end; i++)
        if (is_key(ini->line[i], name, sizeof name, value) && strcasecmp(name, key) == 0) return i;
    return -1;
}

/* Copies s into buf as Windows does: truncated to size-1, returns the characters copied. */
static int copy_out(char *buf, int size, const char *s)
{
    int n = (int)strlen(s);
    if (size <= 0 || !buf) return 0;
    if (n > size - 1) n = size - 1;
    memcpy(buf, s, n);
    buf[n] = 0;
    return n;
}

/* A list of names, each ended by a null, the list by a second null. */
static int list_out(char *buf, int size, char **names, int count)
{
    int i, n = 0, len;
    if (size < 2 || !buf) return 0;
    for (i = 0; i < count; i++) {
        len = (int)strlen(names[i]);
        if (n + len + 1 > size - 1) break;
        memcpy(buf + n, names[i], len + 1);
        n += len + 1;
    }
    buf[n] = 0;
    if (n == 0) buf[1] = 0;
    return n;
}

int GetPrivateProfileString(const char *section, const char *key, const char *def,
                            char *buf, int size, const char *file)
{
    ini_t ini;
    char name[LINE_MAX_LEN], value[LINE_MAX_LEN], *v, *names[1024];
    const char *raw;
    int start, end, i, n = 0, result;
    size_t len;

    ini_load(file, &ini);
    if (!section) {
        for (i = 0; i < ini.count && n < 1024; i++)
            if (is_section(ini.line[i], name, sizeof name)) names[n++] = strdup(name);
        result = list_out(buf, size, names, n);
    } else if ((start = find_section(&ini, section, &end)) >= 0 && !key) {
        for (i = start + 1; i < end && n < 1024; i++)
            if (is_key(ini.line[i], name, sizeof name, &raw)) names[n++] = strdup(name);
        result = list_out(buf, size, names, n);
    } else if (start >= 0 && find_key(&ini, start, end, key, &raw) >= 0) {
        snprintf(value, sizeof value, "%s", raw);
        v = trim(value);
        len = strlen(v);
        if (len >= 2 && (v[0] == '"' || v[0] == '\'') && v[len - 1] == v[0]) {
            v[len - 1] = 0;
            v++;
        }
        result = copy_out(buf, size, v);
    } else if (!key) {
        result = list_out(buf, size, names, 0);
    } else {
        snprintf(value, sizeof value, "%s", def ? def : "");
        len = strlen(value);
        while (len > 0 && value[len - 1] == ' ') value[--len] = 0;
        result = copy_out(buf, size, value);
    }
    for (i = 0; i < n; i++) free(names[i]);
    ini_free(&ini);
    return result;
}

int WritePrivateProfileString(const char *section, const char *key, const char *str,
                              const char *file)
{
    ini_t ini;
    char line[LINE_MAX_LEN];
    const char *raw;
    int start, end, at, i, result;

    if (!section) return 0;
    ini_load(file, &ini);
    start = find_section(&ini, section, &end);
    if (!key) {                                  /* delete the section */
        if (start >= 0) {
            for (i = start; i < end; i++) free(ini.line[i]);
            memmove(ini.line + start, ini.line + end, sizeof(char *) * (ini.count - end));
            ini.count -= end - start;
        }
    } else {
        if (start < 0) {                         /* new section at the end */
            snprintf(line, sizeof line, "[%s]", section);
            ini.line = realloc(ini.line, sizeof(char *) * (ini.count + 1));
            ini.line[ini.count++] = strdup(line);
            start = ini.count - 1;
            end = ini.count;
        }
        at = find_key(&ini, start, end, key, &raw);
        if (!str) {                              /* delete the key */
            if (at >= 0) {
                free(ini.line[at]);
                memmove(ini.line + at, ini.line + at + 1, sizeof(char *) * (ini.count - at - 1));
                ini.count--;
            }
        } else {
            snprintf(line, sizeof line, "%s=%s", key, str);
            if (at >= 0) {
                free(ini.line[at]);
                ini.line[at] = strdup(line);
            } else {                             /* after the section's last non-blank line */
                at = end;
                while (at - 1 > start && is_blank(ini.line[at - 1])) at--;
                ini.line = realloc(ini.line, sizeof(char *) * (ini.count + 1));
                memmove(ini.line + at + 1, ini.line + at, sizeof(char *) * (ini.count - at));
                ini.line[at] = strdup(line);
                ini.count++;
            }
        }
    }
    result = ini_save(file, &ini);
    ini_free(&ini);
    return result;
}

unsigned int GetPrivateProfileInt(const char *section, const char *key, int def, const char *file)
{
    char buf[LINE_MAX_LEN];
    if (GetPrivateProfileString(section, key, "", buf, sizeof buf, file) == 0 || !key) return def;
    return (unsigned int)strtol(buf, NULL, 10);
}

int GetPrivateProfileStringA(const char *s, const char *k, const char *d, char *b, int n, const char *f)
{ return GetPrivateProfileString(s, k, d, b, n, f); }
int WritePrivateProfileStringA(const char *s, const char *k, const char *v, const char *f)
{ return WritePrivateProfileString(s, k, v, f); }
unsigned int GetPrivateProfileIntA(const char *s, const char *k, int d, const char *f)
{ return GetPrivateProfileInt(s, k, d, f); }

/* user32: there are no other windows to bring forward here. */
int SetForegroundWindow(void *hwnd) { (void)hwnd; return 0; }
int ShowWindowAsync(void *hwnd, int cmd) { (void)hwnd; (void)cmd; return 0; }
int IsIconic(void *hwnd) { (void)hwnd; return 0; }
/* mono's Bitmap.GetHicon gives no user32 icon handle, so there is nothing to free. */
int DestroyIcon(void *icon) { (void)icon; return 1; }

/*
 * ---- USB HID: two plain fake ZALDEFEN boards (not the devices) ----
 * Vendor 0x271B, product 0xD002 (I/O and motors) and 0xD001 (PHA counter). cPortHID sends
 * 9-byte reports: [1] code, [2] sum of [3..8], [3..8] data. Code 0xFF starts a command, 0x80+n
 * carries six bytes of its text (ended by CR), 0x90+n reads six bytes of the reply (ended by CR).
 * The boards keep ports, fixed inputs, motors that move at their set speed up to their limit
 * switches, a counter that counts a steady COUNT_RATE per second for the time asked, and the
 * SC start line from the I/O board to the counter board.
 */
#include <time.h>

#define VENDOR_ID 0x271B
#define PORTS 1024
#define MODULES 32
#define COUNT_RATE 100.0          /* counts per second the fake counter sees */
#define TRAVEL 100000              /* pulses from 0 to a motor's limit switch either way */
#define DEFAULT_US_PER_PULSE 20    /* a motor's speed until IPM sets one */
#define SCAN_TIME_PORT 81          /* the PHA board's scan ports (cPortPHA) */
#define SCAN_INDEX_PORT 82
#define SCAN_VALUE_PORT 83
#define SCAN_SYNC_PORT 80           /* the PHA board's scan start input, wired to the I/O board's */
#define SC_START_REG 0xFFFF5D      /* SC start output (Out5 bit 0x80), as its INI names it */

typedef struct {
    int bound, port;               /* INM: the module's first port (pulse / counter) */
    double us_per_pulse, from, to, t0;
    int counting;
    double count_ms, c0;
    long count_limit;
    double counted_ms;
} module_t;

typedef struct {
    char zero[256];                /* the handle points here: mono reads it as a closed handle */
    unsigned short product;
    int value[PORTS], fixed[PORTS], is_fixed[PORTS];
    module_t module[MODULES];
    int status;
    double scan_t0, scan_us;
    char in[1024];
    int in_len;
    char out[4096];
    int out_pos;
    unsigned char report[9];
    int sc_start_port;             /* I/O board: the port set up as the SC start output */
} board_t;

/* A board starts unconfigured: STS -1 until the program has sent its port settings (INI). */
static board_t boards[2] = { { .product = 0xD002, .status = -1, .sc_start_port = -1 }, { .product = 0xD001, .status = -1, .sc_start_port = -1 } };

static double now_ms(void)
{
    struct timespec t;
    clock_gettime(CLOCK_MONOTONIC, &t);
    return t.tv_sec * 1000.0 + t.tv_nsec / 1e6;
}

static module_t *module_of_port(board_t *b, int port)
{
    int m;
    for (m = 0; m < MODULES; m++)
        if (b->module[m].bound && b->module[m].port == port) return &b->module[m];
    return NULL;
}

static double motor_position(module_t *m)
{
    double done = (now_ms() - m->t0) * 1000.0 / (m->us_per_pulse > 0 ? m->us_per_pulse : DEFAULT_US_PER_PULSE);
    double span = m->to - m->from;
    if (done >= (span < 0 ? -span : span)) return m->to;
    return m->from + (span < 0 ? -done : done);
}

static void motor_move(module_t *m, double target)
{
    if (target > TRAVEL) target = TRAVEL;     /* a motor stops at its limit switch */
    if (target < -TRAVEL) target = -TRAVEL;
    m->from = motor_position(m);
    m->to = target;
    m->t0 = now_ms();
}

static double counter_ms(module_t *m)
{
    double ms;
    if (!m->counting) return m->counted_ms;
    ms = now_ms() - m->c0;
    if (ms >= m->count_ms) ms = m->count_ms;
    if (m->count_limit > 0 && ms * COUNT_RATE / 1000.0 >= m->count_limit) ms = m->count_limit * 1000.0 / COUNT_RATE;
    return ms;
}

static int get_port(board_t *b, int p)
{
    module_t *m;
    if (p < 0 || p >= PORTS) return 0;
    if (b->is_fixed[p]) return b->fixed[p];
    if ((m = module_of_port(b, p)) && !m->counting && m->count_ms == 0) return (int)motor_position(m);
    if ((m = module_of_port(b, p - 1)) && m->count_ms > 0) return (int)(counter_ms(m) * COUNT_RATE / 1000.0);
    if ((m = module_of_port(b, p - 2)) && m->count_ms > 0) return (int)counter_ms(m);
    if (b->product == 0xD001 && p == SCAN_VALUE_PORT) {
        if (b->scan_us <= 0 || (now_ms() - b->scan_t0) * 1000.0 < (b->value[SCAN_INDEX_PORT] + 1) * b->scan_us) return -1;
        return (int)(COUNT_RATE * b->scan_us / 1e6 + 0.5);
    }
    return b->value[p];
}

/* One command of the board's text protocol; the reply goes to out. */
static void board_command(board_t *b, char *cmd, char *out, size_t size)
{
    char name[16] = "";
    double a[16] = {0};
    int n = 0, i;
    char *args = strchr(cmd, ' '), *tok;
    module_t *m = NULL;

    snprintf(name, sizeof name, "%.*s", (int)(args ? args - cmd : (long)strlen(cmd)), cmd);
    for (tok = args ? strtok(args + 1, ",") : NULL; tok && n < 16; tok = strtok(NULL, ","))
        a[n++] = strtod(tok, NULL);
    if (n > 0 && a[0] >= 0 && a[0] < MODULES) m = &b->module[(int)a[0]];
    i = n > 0 && a[0] >= 0 && a[0] < PORTS ? (int)a[0] : 0;

    snprintf(out, size, "OK");
    if (!strcasecmp(name, "SIM")) return;
    if (!strcasecmp(name, "STS")) {
        if (n > 0) b->status = (int)a[0]; else snprintf(out, size, "%d", b->status);
    } else if (!strcasecmp(name, "GET")) {
        snprintf(out, size, "%d", get_port(b, i));
    } else if (!strcasecmp(name, "SET") && n > 1) {
        if ((m = module_of_port(b, i)) && m->count_ms == 0) m->from = m->to = a[1];
        b->value[i] = (int)a[1];
        if (b->product == 0xD002 && b->sc_start_port == i) boards[1].value[SCAN_SYNC_PORT] = a[1] != 0;
        if (b->product == 0xD001 && i == SCAN_TIME_PORT) { b->scan_t0 = now_ms(); b->scan_us = a[1]; }
    } else if (!strcasecmp(name, "INI") && n > 1) {
        b->value[i] = (int)a[1];
        if (n > 4 && a[3] == SC_START_REG && a[4] == 0x80) b->sc_start_port = i;
    } else if (!strcasecmp(name, "FIX") && n > 0) {
        b->is_fixed[i] = n > 1;
        b->fixed[i] = (int)a[1];
    } else if (!m) {
        return;
    } else if (!strcasecmp(name, "INM") && n > 1) {
        m->bound = 1;
        m->port = (int)a[1];
    } else if (!strcasecmp(name, "IPM") && n > 1 && a[1] > 0) {
        motor_move(m, m->to);      /* the move so far keeps its old speed */
        m->us_per_pulse = a[1];
    } else if (!strcasecmp(name, "APM") && n > 1) {
        motor_move(m, (int)a[1]);
    } else if (!strcasecmp(name, "RPM") && n > 1) {
        motor_move(m, (int)(motor_position(m) + a[1]));
    } else if (!strcasecmp(name, "OPM")) {
        motor_move(m, 0);
    } else if (!strcasecmp(name, "EPM") && n > 2) {
        motor_move(m, (int)a[2]);
    } else if (!strcasecmp(name, "CTM") && n > 1) {
        m->counting = 1;
        m->count_ms = a[1];
        m->count_limit = n > 2 ? (long)a[2] : 0;
        m->c0 = now_ms();
    } else if (!strcasecmp(name, "STP")) {
        if (m->counting) { m->counted_ms = counter_ms(m); m->counting = 0; }
        else motor_move(m, (int)motor_position(m));
    } else if (!strcasecmp(name, "BSY")) {
        if (m->counting) snprintf(out, size, "%d", counter_ms(m) < m->count_ms && !(m->count_limit > 0 && counter_ms(m) * COUNT_RATE / 1000.0 >= m->count_limit));
        else snprintf(out, size, "%d", motor_position(m) != m->to);
    }
}

/* A ';'-joined batch is answered field by field. */
static void board_run(board_t *b)
{
    char line[1024], reply[128], *save = NULL, *one;
    b->out[0] = 0;
    snprintf(line, sizeof line, "%s", b->in);
    for (one = strtok_r(line, ";", &save); one; one = strtok_r(NULL, ";", &save)) {
        board_command(b, trim(one), reply, sizeof reply);
        if (b->out[0]) strncat(b->out, ";", sizeof b->out - strlen(b->out) - 1);
        strncat(b->out, reply, sizeof b->out - strlen(b->out) - 1);
    }
    strncat(b->out, "\r", sizeof b->out - strlen(b->out) - 1);
    b->out_pos = 0;
}

static board_t *board_of(void *handle)
{
    int i;
    for (i = 0; i < 2; i++) if (handle == (void *)&boards[i]) return &boards[i];
    return NULL;
}

typedef struct { unsigned int data1; unsigned short data2, data3; unsigned char data4[8]; } guid_t;
typedef struct { int cbSize; guid_t guid; int flags; int reserved; } interface_data_t;
typedef struct { int size; unsigned short vendor, product, version; } attributes_t;

void HidD_GetHidGuid(guid_t *guid) { memset(guid, 0, sizeof *guid); guid->data1 = 0x4D1E55B2; }
void *SetupDiGetClassDevs(guid_t *guid, const char *e, int hwnd, int flags)
{ (void)guid; (void)e; (void)hwnd; (void)flags; return (void *)boards; }
int SetupDiDestroyDeviceInfoList(void *set) { (void)set; return 1; }

int SetupDiEnumDeviceInterfaces(void *set, int info, guid_t *guid, int index, interface_data_t *data)
{
    (void)set; (void)info;
    if (index < 0 || index > 1) return 0;
    data->guid = *guid;
    data->reserved = index;
    return 1;
}

int SetupDiGetDeviceInterfaceDetail(void *set, interface_data_t *data, unsigned char *detail,
                                    int size, int *required, void *info)
{
    char path[64];
    int len, width, i;
    (void)set; (void)info;
    snprintf(path, sizeof path, "\\\\?\\hid#vid_%04x&pid_%04x#%d", VENDOR_ID, boards[data->reserved].product, data->reserved);
    len = (int)strlen(path) + 1;
    if (required) *required = 4 + len * 2;
    if (!detail || size < 4 + len * 2) return 0;
    width = *(int *)detail - 4 == 2 ? 2 : 1;   /* cbSize = 4 + the caller's character size */
    for (i = 0; i < len; i++) {
        if (width == 2) { detail[4 + i * 2] = path[i]; detail[5 + i * 2] = 0; }
        else detail[4 + i] = path[i];
    }
    return 1;
}

void *CreateFile(const char *path, unsigned int access, int share, void *security, int create, int flags, void *temp)
{
    int i;
    char want[32];
    (void)access; (void)share; (void)security; (void)create; (void)flags; (void)temp;
    for (i = 0; path && i < 2; i++) {
        snprintf(want, sizeof want, "pid_%04x", boards[i].product);
        if (strstr(path, want)) return &boards[i];
    }
    return (void *)(long)-1;
}
void *CreateFileA(const char *p, unsigned int a, int s, void *sec, int c, int f, void *t)
{ return CreateFile(p, a, s, sec, c, f, t); }

int HidD_GetAttributes(void *handle, attributes_t *attr)
{
    board_t *b = board_of(handle);
    if (!b) return 0;
    attr->vendor = VENDOR_ID;
    attr->product = b->product;
    attr->version = 1;
    return 1;
}

int HidD_GetPreparsedData(void *handle, void **data) { *data = handle; return board_of(handle) != NULL; }
int HidD_FreePreparsedData(void *data) { (void)data; return 1; }
short HidP_GetCaps(void *data, short *caps)
{
    (void)data;
    caps[2] = caps[3] = caps[4] = 9;   /* input, output and feature report lengths */
    return 0;
}
int HidD_SetFeature(void *handle, unsigned char *buf, int n) { (void)buf; (void)n; return board_of(handle) != NULL; }
int HidD_GetFeature(void *handle, unsigned char *buf, int n) { (void)buf; (void)n; return board_of(handle) != NULL; }

int HidD_SetOutputReport(void *handle, unsigned char *buf, int n)
{
    board_t *b = board_of(handle);
    int i, sum = 0;
    unsigned char code;
    if (!b || n < 9) return 0;
    code = buf[1];
    memset(b->report, 0, sizeof b->report);
    if (code == 0xFF) {
        b->in_len = 0;
    } else if ((code & 0xF0) == 0x80) {
        for (i = 3; i < 9 && b->in_len >= 0; i++) {
            if (buf[i] == '\r') { b->in[b->in_len] = 0; b->in_len = -1; board_run(b); break; }
            if (b->in_len < (int)sizeof b->in - 1) b->in[b->in_len++] = (char)buf[i];
        }
    } else if ((code & 0xF0) == 0x90) {
        for (i = 3; i < 9 && b->out[b->out_pos]; i++) b->report[i] = (unsigned char)b->out[b->out_pos++];
    }
    for (i = 3; i < 9; i++) sum += b->report[i];
    b->report[1] = code;
    b->report[2] = (unsigned char)sum;
    return 1;
}

int HidD_GetInputReport(void *handle, unsigned char *buf, int n)
{
    board_t *b = board_of(handle);
    if (!b || n < 9) return 0;
    memcpy(buf, b->report, 9);
    return 1;
}
