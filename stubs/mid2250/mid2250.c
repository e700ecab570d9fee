/*
 * Stand-in for the Sensoray 2250 frame grabber's native driver (mid2250), which can't be had
 * here. It keeps the driver's open and stream states, and its board sees one picture: the
 * 720x480 24-bit BMP file that the environment variable MID2250_FRAME names. Without that file
 * there is no board, and SN_Open answers 0xE000. Only the calls that ZenleVio makes are here.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <stdint.h>

#define FRAME_WIDTH 720
#define FRAME_HEIGHT 480
#define FRAME_STRIDE (FRAME_WIDTH * 3)
#define FRAME_BYTES (FRAME_STRIDE * FRAME_HEIGHT)

#define MID2250_ERROR_INPUTSIZE 0x1000
#define MID2250_ERROR_DRIVERNOTOPEN 0x1002
#define MID2250_ERROR_STREAMRUNNING 0x1006
#define MID2250_ERROR_STREAMNOTRUNNING 0x1009
#define GENERIC_ERROR_HWERROR 0xE000

typedef struct {
    int32_t biSize, biWidth, biHeight;
    int16_t biPlanes, biBitCount;
    int32_t biCompression, biSizeImage, biXPelsPerMeter, biYPelsPerMeter, biClrUsed, biClrImportant;
} BITMAPINFOHEADER;

static int driverOpen = 0;
static int streamRunning = 0;

static int32_t readInt32(const unsigned char *p) { return (int32_t)(p[0] | p[1] << 8 | p[2] << 16 | (uint32_t)p[3] << 24); }

/* Reads the composite input's picture into frame as bottom-up rows; 0 when there is none. */
static int readFrame(unsigned char *frame)
{
    const char *path = getenv("MID2250_FRAME");
    unsigned char header[54];
    int ok = 0;
    FILE *file;
    if (path == NULL || (file = fopen(path, "rb")) == NULL)
        return 0;
    if (fread(header, 1, sizeof header, file) == sizeof header && header[0] == 'B' && header[1] == 'M'
        && readInt32(header + 18) == FRAME_WIDTH && abs(readInt32(header + 22)) == FRAME_HEIGHT
        && header[28] == 24 && readInt32(header + 30) == 0 && fseek(file, readInt32(header + 10), SEEK_SET) == 0) {
        int topDown = readInt32(header + 22) < 0;
        ok = 1;
        for (int row = 0; row < FRAME_HEIGHT && ok; row++) {
            unsigned char *target = frame + (size_t)(topDown ? FRAME_HEIGHT - 1 - row : row) * FRAME_STRIDE;
            ok = fread(target, 1, FRAME_STRIDE, file) == FRAME_STRIDE;
        }
    }
    fclose(file);
    return ok;
}

int SN_Open(void)
{
    static unsigned char probe[FRAME_BYTES];
    if (!readFrame(probe))
        return GENERIC_ERROR_HWERROR;
    driverOpen = 1;
    return 0;
}

int SN_Close(void)
{
    driverOpen = 0;
    streamRunning = 0;
    return 0;
}

int SN_SetOpMode(int mode, int boardnum) { return 0; }
int SN_SetSource(int input, int boardnum) { return 0; }
int SN_SetVidSys(int vidsys, int boardnum) { return 0; }
int SN_SetEncodeType(int encodeType, int boardnum) { return 0; }
int SN_SetBitrate(int bitrate, int boardnum) { return 0; }
int SN_SetRenderVideo(int bDisplayVideo, int boardnum) { return 0; }
int SN_SetFrameFilter(int filter, int board) { return 0; }

int SN_StartStream(int boardnum)
{
    if (!driverOpen)
        return MID2250_ERROR_DRIVERNOTOPEN;
    if (streamRunning)
        return MID2250_ERROR_STREAMRUNNING;
    streamRunning = 1;
    return 0;
}

int SN_StopStream(int boardnum)
{
    streamRunning = 0;
    return 0;
}

int SN_GetFrame(int inSize, unsigned char *pFrame, BITMAPINFOHEADER *pBMI, int type, int board)
{
    if (!streamRunning)
        return MID2250_ERROR_STREAMNOTRUNNING;
    if (inSize < FRAME_BYTES)
        return MID2250_ERROR_INPUTSIZE;
    if (!readFrame(pFrame))
        return GENERIC_ERROR_HWERROR;
    memset(pBMI, 0, sizeof *pBMI);
    pBMI->biSize = sizeof *pBMI;
    pBMI->biWidth = FRAME_WIDTH;
    pBMI->biHeight = FRAME_HEIGHT;
    pBMI->biPlanes = 1;
    pBMI->biBitCount = 24;
    pBMI->biSizeImage = FRAME_BYTES;
    return 0;
}
