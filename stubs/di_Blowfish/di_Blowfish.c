/* Stand-in for di_Blowfish.dll, a Windows DLL that cannot be had here: the two calls the suite
 * declares (bf_StringEnc, bf_StringDec). Real Blowfish in ECB mode over whole 8-byte blocks,
 * handed on to OpenSSL's libcrypto. Built by di_Blowfish.targets with the machine's gcc as
 * libdi_Blowfish.so, which Mono loads for "di_Blowfish.dll". Returns 0, or -1 when the length
 * is not a multiple of 8. */
#define OPENSSL_SUPPRESS_DEPRECATED
#include <openssl/blowfish.h>

static int bf_run(unsigned char *result, const unsigned char *data, int len,
                  const unsigned char *key, int keylen, int mode)
{
    BF_KEY bfkey;
    int i;
    if (len < 0 || len % 8 != 0 || keylen <= 0)
        return -1;
    BF_set_key(&bfkey, keylen, key);
    for (i = 0; i < len; i += 8)
        BF_ecb_encrypt(data + i, result + i, &bfkey, mode);
    return 0;
}

int bf_StringEnc(unsigned char *aResult, const unsigned char *aData, int lngDataLen,
                 const unsigned char *aKey, int lngKeyLen)
{
    return bf_run(aResult, aData, lngDataLen, aKey, lngKeyLen, BF_ENCRYPT);
}

int bf_StringDec(unsigned char *aResult, const unsigned char *aData, int lngDataLen,
                 const unsigned char *aKey, int lngKeyLen)
{
    return bf_run(aResult, aData, lngDataLen, aKey, lngKeyLen, BF_DECRYPT);
}
