// Stand-in for CAPICOM's EncryptedData (a Windows COM library that cannot be had here): only the
// members that the suite calls. It encrypts for real with RC2 under a key made from the password;
// like CAPICOM, the message it writes records its algorithm and key length, so Decrypt reads them
// from the message and not from the Algorithm settings.
using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace CAPICOM
{
    public enum CAPICOM_ENCRYPTION_ALGORITHM
    {
        CAPICOM_ENCRYPTION_ALGORITHM_RC2 = 0
    }

    public enum CAPICOM_ENCRYPTION_KEY_LENGTH
    {
        CAPICOM_ENCRYPTION_KEY_LENGTH_40_BITS = 1,
        CAPICOM_ENCRYPTION_KEY_LENGTH_56_BITS = 2
    }

    public enum CAPICOM_SECRET_TYPE
    {
        CAPICOM_SECRET_PASSWORD = 0
    }

    public enum CAPICOM_ENCODING_TYPE
    {
        CAPICOM_ENCODE_BASE64 = 0
    }

    public class Algorithm
    {
        public CAPICOM_ENCRYPTION_ALGORITHM Name;
        public CAPICOM_ENCRYPTION_KEY_LENGTH KeyLength;
    }

    public class EncryptedData
    {
        private readonly Algorithm _algorithm = new Algorithm();
        private string _secret = string.Empty;

        public Algorithm Algorithm
        {
            get { return _algorithm; }
        }

        public string Content { get; set; }

        public void SetSecret(string secret, CAPICOM_SECRET_TYPE type = CAPICOM_SECRET_TYPE.CAPICOM_SECRET_PASSWORD)
        {
            _secret = secret;
        }

        public string Encrypt(CAPICOM_ENCODING_TYPE encoding = CAPICOM_ENCODING_TYPE.CAPICOM_ENCODE_BASE64)
        {
            // The encoding argument is ignored and the result is always Base64, whereas CAPICOM
            // can also return binary output.
            using (RC2 rc2 = CreateRC2(_algorithm.KeyLength))
            using (MemoryStream message = new MemoryStream())
            {
                rc2.GenerateIV();
                message.WriteByte((byte)_algorithm.Name);
                message.WriteByte((byte)_algorithm.KeyLength);
                message.Write(rc2.IV, 0, rc2.IV.Length);
                byte[] plain = Encoding.Unicode.GetBytes(Content ?? string.Empty);
                using (CryptoStream crypto = new CryptoStream(message, rc2.CreateEncryptor(), CryptoStreamMode.Write))
                {
                    crypto.Write(plain, 0, plain.Length);
                    crypto.FlushFinalBlock();
                    return Convert.ToBase64String(message.ToArray());
                }
            }
        }

        public void Decrypt(string encryptedMessage)
        {
            byte[] message = Convert.FromBase64String(encryptedMessage);
            if (message.Length < 18 || message[0] != (byte)CAPICOM_ENCRYPTION_ALGORITHM.CAPICOM_ENCRYPTION_ALGORITHM_RC2)
                throw new CryptographicException("The message is not an encrypted message.");
            using (RC2 rc2 = CreateRC2((CAPICOM_ENCRYPTION_KEY_LENGTH)message[1]))
            {
                byte[] iv = new byte[8];
                Array.Copy(message, 2, iv, 0, 8);
                rc2.IV = iv;
                byte[] plain = rc2.CreateDecryptor().TransformFinalBlock(message, 10, message.Length - 10);
                Content = Encoding.Unicode.GetString(plain);
            }
        }

        private RC2 CreateRC2(CAPICOM_ENCRYPTION_KEY_LENGTH keyLength)
        {
            // A KeyLength left at 0 gets a 56-bit key here, like every value other than 40 bits.
            // CAPICOM defines 0 as the maximum key length its provider supports.
            int keyBytes = keyLength == CAPICOM_ENCRYPTION_KEY_LENGTH.CAPICOM_ENCRYPTION_KEY_LENGTH_40_BITS ? 5 : 7;
            byte[] key = new byte[keyBytes];
            using (SHA1 sha = SHA1.Create())
            {
                Array.Copy(sha.ComputeHash(Encoding.Unicode.GetBytes(_secret)), key, keyBytes);
            }
            RC2 rc2 = RC2.Create();
            rc2.KeySize = keyBytes * 8;
            rc2.EffectiveKeySize = keyBytes * 8;
            rc2.Key = key;
            return rc2;
        }
    }

    public class EncryptedDataClass : EncryptedData
    {
    }
}
