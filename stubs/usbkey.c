/*
 * Stand-in for the USB key that SoftKey.cs drives: one blank key (VID 0x3689, PID 0x8762, a
 * 256-byte feature report) that answers each command the way SoftKey reads the reply. Its state
 * lives in the process: 512 bytes of memory (0..495 data, 496..503 the read password, 504..511
 * the write password, blank FF), a 16-byte TEA key, an SM2 key pair, a PIN and two flags.
 * The SM2 commands are a stand-in as well, not SM2: the "cipher" is TEA run as a keystream under
 * the stored public key, laid out in SM2's sizes (inlen + 97 bytes).
 */
#include <stdint.h>
#include <string.h>
#include <sys/random.h>

enum {
    GETVERSION = 0x01, GETID = 0x02, GETVEREX = 0x05, CAL_TEA = 0x08, SET_TEAKEY = 0x09,
    READBYTE = 16, WRITEBYTE = 17, YTREADBUF = 18, YTWRITEBUF = 19, MYRESET = 32,
    SET_ECC_KEY = 50, GET_ECC_KEY = 51, MYENC = 52, MYDEC = 53, SET_PIN = 54, GEN_KEYPAIR = 55,
    SET_HID_ONLY = 0x55, SET_U_READ_ONLY = 0x56, GET_CHIPID = 83
};

#define DATA_END 496
#define READ_PASSWORD 496
#define WRITE_PASSWORD 504
#define MEMORY_SIZE 512
#define SM2_ADDBYTE 97
#define MAX_ENCLEN 128
#define OK_SM2 0x20

static unsigned char memory[MEMORY_SIZE] = { [READ_PASSWORD ... MEMORY_SIZE - 1] = 0xFF };
static unsigned char tea_key[16];
static const unsigned char version = 0x22, version_ex = 0x0A;
static const unsigned char id[8] = { 0x1A, 0x2B, 0x3C, 0x4D, 0x5E, 0x6F, 0x70, 0x81 };
static const unsigned char chip_id[16] = { 0x53, 0x4B, 0x30, 0x31, 0x00, 0x17, 0x42, 0x9C,
                                           0xE1, 0x07, 0x3D, 0x28, 0x66, 0xA0, 0x5F, 0x14 };
static unsigned char private_key[32], public_x[32], public_y[32], user_name[80];
static char pin[17] = "123456";
static int hid_only, u_read_only;
static unsigned char reply[256];

static uint32_t little_endian(const unsigned char *p)
{
    return p[0] | p[1] << 8 | p[2] << 16 | (uint32_t)p[3] << 24;
}

/* TEA, 32 rounds, with the key and block layout of SoftKey.EnCode. */
static void tea(const unsigned char *key, const unsigned char *in, unsigned char *out)
{
    uint32_t a = little_endian(key), b = little_endian(key + 4), c = little_endian(key + 8), d = little_endian(key + 12);
    uint32_t m = little_endian(in), n = little_endian(in + 4), sum = 0;
    for (int round = 0; round < 32; round++) {
        sum += 0x9E3779B9;
        m += ((n << 4) + a) ^ (n + sum) ^ ((n >> 5) + b);
        n += ((m << 4) + c) ^ (m + sum) ^ ((m >> 5) + d);
    }
    for (int i = 0; i < 4; i++) {
        out[i] = (unsigned char)(m >> (i * 8));
        out[i + 4] = (unsigned char)(n >> (i * 8));
    }
}

/* Keystream for the SM2 stand-in: TEA under the public key over the nonce plus the block number. */
static void keystream(const unsigned char *nonce, unsigned char *out, int length)
{
    unsigned char block[8], encrypted[8];
    for (int i = 0; i < length; i += 8) {
        memcpy(block, nonce, 8);
        block[7] ^= (unsigned char)(i / 8);
        tea(public_x, block, encrypted);
        memcpy(out + i, encrypted, length - i < 8 ? (size_t)(length - i) : 8);
    }
}

/* Cipher layout: 04, a 64-byte nonce, a 32-byte check, then the data XOR the keystream. */
static void encrypt(const unsigned char *plain, int length, unsigned char *cipher)
{
    unsigned char stream[MAX_ENCLEN + 32];
    cipher[0] = 0x04;
    getrandom(cipher + 1, 64, 0);
    keystream(cipher + 1, stream, length + 32);
    memcpy(cipher + 65, stream + length, 32);
    for (int i = 0; i < length; i++)
        cipher[SM2_ADDBYTE + i] = plain[i] ^ stream[i];
}

static int decrypt(const unsigned char *cipher, int cipher_length, unsigned char *plain)
{
    unsigned char stream[MAX_ENCLEN + 32];
    int length = cipher_length - SM2_ADDBYTE;
    if (length < 0 || length > MAX_ENCLEN || cipher[0] != 0x04) return 0;
    keystream(cipher + 1, stream, length + 32);
    if (memcmp(cipher + 65, stream + length, 32) != 0) return 0;
    for (int i = 0; i < length; i++)
        plain[i] = cipher[SM2_ADDBYTE + i] ^ stream[i];
    return 1;
}

/* The PIN is a 16-byte field: a shorter PIN is padded with zeros, and all 16 bytes count. */
static int pin_matches(const unsigned char *given)
{
    return memcmp(given, pin, 16) == 0;
}

static int password_matches(const unsigned char *given, int password_address)
{
    return memcmp(given, memory + password_address, 8) == 0;
}

/* report[0] is the report ID, report[1] the command; the answer waits for usbkey_get_feature. */
int usbkey_set_feature(const unsigned char *report, int length)
{
    const unsigned char *r = report + 1;
    int address, count, i;
    static const unsigned char zero_key[16];
    memset(reply, 0, sizeof reply);

    switch (r[0]) {
    case GETVERSION: reply[0] = version; break;
    case GETVEREX: reply[0] = version_ex; break;
    case GETID: memcpy(reply, id, 8); break;
    case CAL_TEA:
        tea(tea_key, r + 1, reply);
        reply[8] = 0x55;
        break;
    case SET_TEAKEY:
        memcpy(tea_key + (r[1] ? 0 : 8), r + 2, 8);
        break;
    case READBYTE:
        address = (r[1] == 0x80 ? 0 : r[1] == 0xA0 ? 256 : MEMORY_SIZE) + r[2];
        if (address < DATA_END && password_matches(r + 4, READ_PASSWORD)) {
            reply[0] = 0x53;
            reply[1] = memory[address];
        }
        break;
    case WRITEBYTE:
        address = (r[1] == 0x40 ? 0 : r[1] == 0x60 ? 256 : MEMORY_SIZE) + r[2];
        if (address < MEMORY_SIZE && password_matches(r + 4, WRITE_PASSWORD)) {
            memory[address] = r[3];
            reply[1] = 0x01;
        }
        break;
    case YTREADBUF:
        address = r[1] / 2 * 256 + r[2];
        count = r[3];
        if (address + count <= DATA_END && password_matches(r + 4, READ_PASSWORD))
            memcpy(reply + 1, memory + address, (size_t)count);
        else
            reply[0] = 0xFF;
        break;
    case YTWRITEBUF:
        address = r[1] / 2 * 256 + r[2];
        count = r[3];
        if (address + count <= MEMORY_SIZE && 12 + count <= length && password_matches(r + 4, WRITE_PASSWORD))
            memcpy(memory + address, r + 12, (size_t)count);
        else
            reply[0] = 0xFF;
        break;
    case MYRESET: break;
    case SET_HID_ONLY: hid_only = r[1] == 0x00; break;
    case SET_U_READ_ONLY: u_read_only = 1; break;
    case GEN_KEYPAIR:
        reply[0] = OK_SM2;
        getrandom(reply + 1, 32, 0);
        reply[33] = 0x04;
        for (i = 0; i < 32; i += 8) {
            tea(zero_key, reply + 1 + i, reply + 34 + i);
            tea(zero_key, reply + 34 + i, reply + 66 + i);
        }
        break;
    case SET_ECC_KEY:
        memcpy(private_key, r + 1, 32);
        memcpy(public_x, r + 33, 32);
        memcpy(public_y, r + 65, 32);
        memcpy(user_name, r + 97, 80);
        reply[0] = OK_SM2;
        break;
    case GET_ECC_KEY:
        reply[0] = OK_SM2;
        memcpy(reply + 1, public_x, 32);
        memcpy(reply + 33, public_y, 32);
        memcpy(reply + 65, user_name, 80);
        break;
    case MYENC:
        reply[0] = OK_SM2;
        if (r[1] > 0 && r[1] <= MAX_ENCLEN) {
            reply[1] = 1;
            encrypt(r + 2, r[1], reply + 2);
        }
        break;
    case MYDEC:
        reply[0] = OK_SM2;
        if (pin_matches(r + 1)) {
            reply[2] = OK_SM2;
            reply[1] = (unsigned char)decrypt(r + 18, r[17], reply + 3);
        }
        break;
    case SET_PIN:
        reply[0] = OK_SM2;
        if (pin_matches(r + 1)) {
            memcpy(pin, r + 17, 16);
            reply[1] = OK_SM2;
        }
        break;
    case GET_CHIPID:
        reply[0] = OK_SM2;
        memcpy(reply + 1, chip_id, 16);
        break;
    default: reply[0] = 0xFF; break;
    }
    return 1;
}

void usbkey_get_feature(unsigned char *report, int length)
{
    memcpy(report, reply, (size_t)length);
}
