/* Stand-in for accore.dll, the host's core library: the three entry points the library calls.
   acedGetEnv / acedSetEnv keep variables in memory (names compared without regard to ASCII case);
   a name never set is read from the process environment. acedPostCommand appends each command, as a
   UTF-8 line, to the file named by the variable ACCORE_POSTCOMMAND_LOG (set with acedSetEnv or in the
   process environment); without that variable the command goes nowhere. Strings are UTF-16 in
   2-byte units. The decorated names of acedPostCommand are given to the built library by elfnames.c. */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

typedef uint16_t unit;

/* The smallest buffer a caller hands acedGetEnv holds 255 units and the terminator. */
#define VALUE_UNITS 255

struct variable {
    unit *name;
    unit *value;
    struct variable *next;
};

static struct variable *variables;

static size_t length16(const unit *text) {
    size_t n = 0;
    while (text[n]) n++;
    return n;
}

static unit *copy16(const unit *text) {
    size_t size = (length16(text) + 1) * sizeof(unit);
    unit *copy = malloc(size);
    memcpy(copy, text, size);
    return copy;
}

static unit fold(unit c) { return c >= 'a' && c <= 'z' ? c - 'a' + 'A' : c; }

static struct variable *find(const unit *name) {
    struct variable *v;
    for (v = variables; v; v = v->next) {
        size_t i = 0;
        while (v->name[i] && fold(v->name[i]) == fold(name[i])) i++;
        if (!v->name[i] && !name[i]) return v;
    }
    return NULL;
}

/* UTF-16 (basic plane) to a new UTF-8 string. */
static char *to_utf8(const unit *text) {
    char *out = malloc(length16(text) * 3 + 1), *p = out;
    for (; *text; text++) {
        unit c = *text;
        if (c < 0x80) *p++ = (char)c;
        else if (c < 0x800) { *p++ = (char)(0xC0 | c >> 6); *p++ = (char)(0x80 | (c & 0x3F)); }
        else { *p++ = (char)(0xE0 | c >> 12); *p++ = (char)(0x80 | (c >> 6 & 0x3F)); *p++ = (char)(0x80 | (c & 0x3F)); }
    }
    *p = 0;
    return out;
}

/* UTF-8 (up to three bytes a character) into at most VALUE_UNITS units and a terminator. */
static void from_utf8(const char *text, unit *buffer) {
    const unsigned char *s = (const unsigned char *)text;
    size_t n = 0;
    while (*s && n < VALUE_UNITS) {
        if (*s < 0x80) buffer[n++] = *s++;
        else if ((*s & 0xE0) == 0xC0 && s[1]) { buffer[n++] = (unit)((*s & 0x1F) << 6 | (s[1] & 0x3F)); s += 2; }
        else if ((*s & 0xF0) == 0xE0 && s[1] && s[2]) { buffer[n++] = (unit)((*s & 0x0F) << 12 | (s[1] & 0x3F) << 6 | (s[2] & 0x3F)); s += 3; }
        else s++;
    }
    buffer[n] = 0;
}

/* The value as a new UTF-8 string, or NULL when the name is neither set nor in the environment. */
static char *lookup_utf8(const char *name8) {
    unit name[VALUE_UNITS + 1];
    struct variable *v;
    const char *env;
    from_utf8(name8, name);
    v = find(name);
    if (v) return to_utf8(v->value);
    env = getenv(name8);
    return env ? strdup(env) : NULL;
}

/* Writes the value into buffer (cut at VALUE_UNITS units); 0 when found, -1 (empty buffer) when not. */
int acedGetEnv(const unit *name, unit *buffer) {
    struct variable *v = find(name);
    char *name8, *value8;
    if (v) {
        size_t n = length16(v->value);
        if (n > VALUE_UNITS) n = VALUE_UNITS;
        memcpy(buffer, v->value, n * sizeof(unit));
        buffer[n] = 0;
        return 0;
    }
    name8 = to_utf8(name);
    value8 = getenv(name8);
    free(name8);
    if (!value8) {
        buffer[0] = 0;
        return -1;
    }
    from_utf8(value8, buffer);
    return 0;
}

int acedSetEnv(const unit *name, const unit *value) {
    struct variable *v = find(name);
    if (!v) {
        v = calloc(1, sizeof *v);
        v->name = copy16(name);
        v->next = variables;
        variables = v;
    } else {
        free(v->value);
    }
    v->value = copy16(value);
    return 0;
}

/* Returns 1 (true): the command is posted. */
static int post_command(const unit *command) {
    char *path = lookup_utf8("ACCORE_POSTCOMMAND_LOG");
    if (path && *path) {
        FILE *log = fopen(path, "a");
        if (log) {
            char *line = to_utf8(command);
            fprintf(log, "%s\n", line);
            free(line);
            fclose(log);
        }
    }
    free(path);
    return 1;
}

/* Exported as "?acedPostCommand@@YAHPEB_W@Z" (64-bit) and "?acedPostCommand@@YAHPB_W@Z" (32-bit). */
int _acedPostCommand__YAHPEB_W_Z(const unit *command) { return post_command(command); }
int _acedPostCommand__YAHPB_W_Z(const unit *command) { return post_command(command); }
