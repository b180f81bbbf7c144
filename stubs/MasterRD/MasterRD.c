/* Stand-in for MasterRD.dll, the RFID reader's own Windows library: only the functions that
   ReaderToCloud calls, with mo_declare's signatures. The card lying on the reader is the hex UID
   written in the file that the environment variable MASTERRD_CARD names; with the file missing
   or empty there is no card. rf_light and rf_beep say on standard error what they were asked. */
#include <stdio.h>
#include <stdlib.h>

int rf_init_com(int port, int baud) { return 0; }

static int read_card(unsigned char *uid, unsigned char *length)
{
    const char *path = getenv("MASTERRD_CARD");
    FILE *file = path ? fopen(path, "r") : NULL;
    unsigned int byte;
    *length = 0;
    if (!file) return 1;
    while (*length < 10 && fscanf(file, " %2x", &byte) == 1) uid[(*length)++] = byte;
    fclose(file);
    return *length == 0;
}

int rf_request(short icdev, unsigned char model, short *tag_type)
{
    unsigned char uid[10], length;
    *tag_type = 4;
    return read_card(uid, &length);
}

int rf_anticoll(short icdev, unsigned char bcnt, unsigned char *ppsnr, unsigned char *length)
{
    return read_card(ppsnr, length);
}

int rf_light(short icdev, int color)
{
    fprintf(stderr, "MasterRD: light %d\n", color);
    return 0;
}

int rf_beep(short icdev, int time)
{
    fprintf(stderr, "MasterRD: beep %d\n", time);
    return 0;
}
