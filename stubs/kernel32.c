/* Stand-in for the Windows DLL kernel32 on Linux: the two INI calls that tenSettings declares. */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

static char *load(const char *file, long *len)
{
	FILE *f = fopen(file, "rb");
	char *text;

	*len = 0;
	if (!f)
		return calloc(1, 1);
	fseek(f, 0, SEEK_END);
	*len = ftell(f);
	text = malloc(*len + 1);
	rewind(f);
	*len = fread(text, 1, *len, f);
	text[*len] = 0;
	fclose(f);
	return text;
}

static void trim(const char **s, const char **e)
{
	while (*s < *e && isspace((unsigned char)**s))
		(*s)++;
	while (*e > *s && isspace((unsigned char)(*e)[-1]))
		(*e)--;
}

static int same(const char *s, const char *e, const char *name)
{
	return strlen(name) == (size_t)(e - s) && strncasecmp(s, name, e - s) == 0;
}

/* Finds key under [section]: its line [*line, *next) and value [*val, *vend); else *line is NULL and
   *at is where the key goes, after the section's last key, or NULL when the section is missing. */
static void find(const char *text, const char *section, const char *key, const char **line,
		 const char **next, const char **val, const char **vend, const char **at)
{
	const char *p, *s, *e, *eq;
	int in = 0;

	*line = *at = NULL;
	for (p = text; *p; p = *next) {
		e = strchr(p, '\n');
		if (!e)
			e = p + strlen(p);
		*next = *e ? e + 1 : e;
		s = p;
		trim(&s, &e);
		if (*s == '[' && (eq = memchr(s, ']', e - s))) {
			if ((in = same(s + 1, eq, section)))
				*at = *next;
		} else if (in && (eq = memchr(s, '=', e - s))) {
			*val = eq + 1;
			*vend = e;
			trim(&s, &eq);
			if (same(s, eq, key)) {
				*line = p;
				trim(val, vend);
				return;
			}
			*at = *next;
		}
	}
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *def, char *buf, int size,
			     const char *file)
{
	long len;
	char *text = load(file, &len);
	const char *line, *next, *val, *vend, *at;
	int n;

	find(text, section, key, &line, &next, &val, &vend, &at);
	if (!line) {
		val = def;
		vend = def + strlen(def);
	}
	n = vend - val < size - 1 ? vend - val : size - 1;
	memcpy(buf, val, n);
	buf[n] = 0;
	free(text);
	return n;
}

int WritePrivateProfileStringA(const char *section, const char *key, const char *value, const char *file)
{
	long len;
	char *text = load(file, &len);
	const char *line, *next, *val, *vend, *at;
	FILE *f;
	int ok = 0;

	find(text, section, key, &line, &next, &val, &vend, &at);
	if (!line)
		line = next = at ? at : text + len;
	if ((f = fopen(file, "wb"))) {
		fwrite(text, 1, line - text, f);
		if (line > text && line[-1] != '\n')
			fputc('\n', f);
		if (!at)
			fprintf(f, "[%s]\n", section);
		fprintf(f, "%s=%s\n", key, value);
		fwrite(next, 1, text + len - next, f);
		ok = fclose(f) == 0;
	}
	free(text);
	return ok;
}
