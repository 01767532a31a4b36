/* Stand-in for RFID.dll, the handheld's RFID reader driver, built as libRFID.so (Mono finds it for
 * DllImport "RFID.dll"). It exports the functions that 008_RFIDNet's public classes import, with their
 * signatures, over one simulated HF tag held in memory: its UID (E007000012345678, or the environment
 * variable RFID_TAG_UID), 64 blocks of 4 bytes written and read as 8 hex digits, and the reader's
 * version. The tag answers once the reader is open, powered and its antenna on. Plain strings are
 * UTF-8, the buffers RFIDNet marshals as LPWStr are UTF-16. Transparent commands (SendCommand,
 * SendTransferCommand, SendCommandGetData) are looped back: the reader answers what it was sent. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <stdint.h>

#define NBLOCKS 64
enum { RFID_LF, RFID_HF, RFID_NOTHING };

static int opened, powered, antenna = 1, multiTag, continuous, tagType = 6;
static unsigned char blocks[NBLOCKS][4];
static char pending[512];
static const char *tagNames[] = { "ISO 14443 Type A", "ISO 14443 Type B", "I-CODE UID", "I-CODE EPC",
                                  "I-CODE", "SR176", "All tags", "ISO 15693" };

static int field(void) { return opened && powered && antenna; }

static const char *uid(void)
{
    const char *u = getenv("RFID_TAG_UID");
    return u && *u ? u : "E007000012345678";
}

static void wput(uint16_t *out, const char *s)
{
    while (*s) *out++ = (unsigned char)*s++;
    *out = 0;
}

/* Block number given as a hex string; -1 when it is not one of the tag's blocks. */
static int blockNo(const char *s)
{
    char *end;
    long n = strtol(s ? s : "", &end, 16);
    return (s && *s && *end == 0 && n >= 0 && n < NBLOCKS) ? (int)n : -1;
}

/* Writes count blocks from hex (8 digits a block); nothing is written when hex does not fit. */
static int putBlocks(int first, int count, const char *hex)
{
    unsigned char buf[NBLOCKS * 4];
    unsigned int v;
    if (!field() || first < 0 || count < 1 || first + count > NBLOCKS || !hex || strlen(hex) != (size_t)count * 8
        || strspn(hex, "0123456789abcdefABCDEF") != strlen(hex))
        return 0;
    for (int i = 0; i < count * 4; i++) {
        sscanf(hex + 2 * i, "%2x", &v);
        buf[i] = (unsigned char)v;
    }
    memcpy(blocks[first], buf, (size_t)count * 4);
    return 1;
}

static int getBlocks(int first, int count, char *out)
{
    *out = 0;
    if (!field() || first < 0 || count < 1 || first + count > NBLOCKS)
        return 0;
    for (int i = 0; i < count * 4; i++)
        sprintf(out + 2 * i, "%02X", blocks[first][i]);
    return 1;
}

int RFID_Open(void) { opened = powered = 1; return RFID_HF; }
int RFID_GetType(void) { return opened ? RFID_HF : RFID_NOTHING; }
int RFID_Close(void) { opened = powered = continuous = 0; return 1; }
int RFID_PowerSupply(int on) { if (!opened) return 0; powered = on != 0; return 1; }
void RFID_SetAntenna(int on) { antenna = on != 0; }

int RFID_SelectTag(char *serial)
{
    *serial = 0;
    if (!field()) return 0;
    strcpy(serial, uid());
    return 1;
}

int RFID_HighSelectTag(char *serial) { return RFID_SelectTag(serial); }
int RFID_LoginTag(const char *login) { (void)login; return field(); }

int RFID_ReadBlock(const char *block, char *out) { return getBlocks(blockNo(block), 1, out); }

int RFID_WriteBlock(const char *block, const char *data, char *out)
{
    int n = blockNo(block);
    *out = 0;
    return putBlocks(n, 1, data) && getBlocks(n, 1, out);
}

void RFID_ReadMultiBlock(const char *start, const char *num, uint16_t *out)
{
    char buf[NBLOCKS * 8 + 1];
    getBlocks(blockNo(start), (int)strtol(num, NULL, 16), buf);
    wput(out, buf);
}

void RFID_WriteMultiBlock(const char *start, const char *num, const char *data, uint16_t *out)
{
    char buf[NBLOCKS * 8 + 1] = "";
    int n = blockNo(start), count = (int)strtol(num, NULL, 16);
    if (putBlocks(n, count, data)) getBlocks(n, count, buf);
    wput(out, buf);
}

int RFID_SetTagType(int type)
{
    if (type < 0 || type > 7) return 0;
    tagType = type;
    return 1;
}

int RFID_GetTagType(void) { return tagType; }
void RFID_GetTagTypeToString(char *out) { strcpy(out, tagNames[tagType]); }

int RFID_GetVersion(char *fw, char *readerDll, char *rfidDll)
{
    strcpy(fw, "SIM 1.0");
    strcpy(readerDll, "stand-in 1.0");
    strcpy(rfidDll, "stand-in 1.0");
    return opened;
}

int RFID_EnableMultiTag(int on) { multiTag = on != 0; return opened; }

/* Reads every tag in the field (there is one); its UID waits for RFID_GetData. */
void RFID_SendReadMultiTag(void) { if (field()) snprintf(pending, sizeof pending, "%s", uid()); }

int RFID_SendContinuousRead(int start)
{
    if (start && !field()) return 0;
    continuous = start != 0;
    return 1;
}

/* The waiting answer, or in continuous read the tag seen at each call. */
int RFID_GetData(uint16_t *out)
{
    *out = 0;
    if (*pending) {
        wput(out, pending);
        *pending = 0;
        return 1;
    }
    if (continuous && field()) {
        wput(out, uid());
        return 1;
    }
    return 0;
}

void RFID_SendTransferCommand(const char *data) { if (opened && powered) snprintf(pending, sizeof pending, "%s", data); }
void RFID_SendCommand(const char *cmd, const char *data) { if (opened && powered) snprintf(pending, sizeof pending, "%s%s", cmd, data); }

void RFID_SendCommandGetData(const char *cmd, const char *in, uint16_t *out)
{
    RFID_SendCommand(cmd, in);
    RFID_GetData(out);
}

/* A reader answer is good when it holds something; it is handed on as it is. */
int RFID_CheckResult(const char *in, char *out)
{
    strcpy(out, in ? in : "");
    return *out != 0;
}

int RFID_SoundPlay(int sound)
{
    if (sound < 0 || sound > 5) return 0;
    fprintf(stderr, "RFID: sound %d\n", sound);
    return 1;
}

/* TI Tag-it calls, on the same tag. */
int RFID_TagItInventory(char *uidOut) { return RFID_SelectTag(uidOut); }

int RFID_TagItReadBlock(int n, char *out)
{
    return getBlocks(n, 1, out);
}

int RFID_TagItWriteBlock(int n, const char *data, char *out)
{
    *out = 0;
    return putBlocks(n, 1, data) && getBlocks(n, 1, out);
}
