/* Stand-in for the device's SMS radio (sms.dll): nothing is sent. Each message becomes one line,
   number TAB text (line breaks written as \n), in the device's outbox: the file named by the
   setting DEVICE_OUTBOX, else outbox.txt in the current folder. Built as libsms.so. */
#include <stdio.h>
#include <stdlib.h>

static int next_id = 1;

int SmsOpen(const void *protocol, int modes, void **handle, void **event)
{
    *handle = (void *)1;
    *event = NULL;
    return 0;
}

int SmsClose(void *handle)
{
    return 0;
}

/* Writes UTF-16 text (the device's, no surrogates) as UTF-8; count < 0 stops at the terminating zero. */
static void put_utf16(FILE *f, const unsigned char *s, int count)
{
    int i;
    for (i = 0; count < 0 || i < count; i++) {
        unsigned c = s[2 * i] | s[2 * i + 1] << 8;
        if (c == 0 && count < 0) break;
        if (c == '\r') continue;
        if (c == '\n') fputs("\\n", f);
        else if (c < 0x80) fputc(c, f);
        else if (c < 0x800) fprintf(f, "%c%c", 0xC0 | c >> 6, 0x80 | (c & 0x3F));
        else fprintf(f, "%c%c%c", 0xE0 | c >> 12, 0x80 | (c >> 6 & 0x3F), 0x80 | (c & 0x3F));
    }
}

/* The number is the address block's UTF-16 text at offset 4, the message its UTF-16 data. */
int SmsSendMessage(void *handle, const unsigned char *smsc, const unsigned char *dest,
                   const void *validity, const unsigned char *data, int size,
                   const void *provider, int provider_size, int encoding, int options, int *id)
{
    const char *path = getenv("DEVICE_OUTBOX");
    FILE *f = fopen(path && *path ? path : "outbox.txt", "a");
    if (!f) return 0x80004005;
    put_utf16(f, dest + 4, -1);
    fputc('\t', f);
    put_utf16(f, data, size / 2);
    fputc('\n', f);
    fclose(f);
    *id = next_id++;
    return 0;
}
