/*
 * Encrypts strings to Base64 ciphertext and decrypts them back using Rijndael in CBC mode. The key
 * is derived by Rfc2898DeriveBytes from the fixed passphrase, salt and iteration count below, and
 * the IV is fixed too. Both methods derive the key and IV the same way, so a string only
 * round-trips while all five constants stay unchanged. Decrypt reports any failure with a message
 * box and a fixed result string instead of throwing.
 */
using System;
using System.Text;
using System.Security.Cryptography;
using System.IO;

namespace DortaTra.Database.Licensing
{
    public class Cryptography
    {
        public static string Encrypt(string plainText)
        {
            byte[] initVectorBytes = null;
            initVectorBytes = System.Text.Encoding.ASCII.GetBytes(INITVECTOR);
            byte[] saltValueBytes = null;
            saltValueBytes = System.Text.Encoding.ASCII.GetBytes(SALTVALUE);
            byte[] plainTextBytes = null;
            plainTextBytes = System.Text.Encoding.UTF8.GetBytes(plainText);
            Rfc2898DeriveBytes password = new Rfc2898DeriveBytes(PASSPHRASE, saltValueBytes, PASSWORDITERATIONS);
            byte[] keyBytes = null;
            // KEYSIZE is in bits, so 256 / 8 asks the derivation for a 32-byte Rijndael key.
            keyBytes = password.GetBytes(Convert.ToInt32(KEYSIZE / 8));
            RijndaelManaged symmetricKey = new RijndaelManaged();
            symmetricKey.Mode = CipherMode.CBC;
            ICryptoTransform encryptor = null;
            // The IV is the ASCII bytes of INITVECTOR. CreateEncryptor throws unless their count
            // equals the block size in bytes, which is 16 for the default 128-bit block.
            encryptor = symmetricKey.CreateEncryptor(keyBytes, initVectorBytes);
            MemoryStream memoryStream = null;
            memoryStream = new MemoryStream();
            CryptoStream cryptoStream = new CryptoStream(memoryStream, encryptor, CryptoStreamMode.Write);
            cryptoStream.Write(plainTextBytes, 0, plainTextBytes.Length);
            // FlushFinalBlock writes the last, padded block; reading the stream before it would
            // lose the final block of ciphertext. With default PKCS7 padding a 5-byte input
            // becomes 16 bytes, which is 24 Base64 characters.
            cryptoStream.FlushFinalBlock();
            byte[] cipherTextBytes = null;
            cipherTextBytes = memoryStream.ToArray();
            memoryStream.Close();
            cryptoStream.Close();
            return Convert.ToBase64String(cipherTextBytes);
        }

        public static string Decrypt(string cipherText)
        {
            string s_sDecryptedString = string.Empty;

            byte[] initVectorBytes = System.Text.Encoding.ASCII.GetBytes(INITVECTOR);
            byte[] saltValueBytes = System.Text.Encoding.ASCII.GetBytes(SALTVALUE);
            byte[] cipherTextBytes;
            byte[] keyBytes;
            ICryptoTransform decryptor;
            MemoryStream memoryStream;
            byte[] plainTextBytes;
            int decryptedByteCount = 0;

            try
            {
                cipherTextBytes = System.Convert.FromBase64String(cipherText);

                Rfc2898DeriveBytes key = new Rfc2898DeriveBytes(PASSPHRASE, saltValueBytes, PASSWORDITERATIONS);
                keyBytes = key.GetBytes(Convert.ToInt32(KEYSIZE / 8));

                RijndaelManaged decryptionAlgorithm = new RijndaelManaged();
                decryptionAlgorithm.Mode = CipherMode.CBC;

                decryptor = decryptionAlgorithm.CreateDecryptor(keyBytes, initVectorBytes);
                memoryStream = new MemoryStream(cipherTextBytes);
                CryptoStream cryptoStream = new CryptoStream(memoryStream, decryptor, CryptoStreamMode.Read);

                // Padding makes the ciphertext longer than the plaintext, so a buffer one byte
                // larger than the ciphertext holds the result. decryptedByteCount then trims it to
                // the bytes actually produced.
                plainTextBytes = new byte[cipherTextBytes.Length + 1];
                decryptedByteCount = cryptoStream.Read(plainTextBytes, 0, plainTextBytes.Length);

                memoryStream.Close();
                cryptoStream.Close();
                s_sDecryptedString = System.Text.Encoding.UTF8.GetString(plainTextBytes, 0, decryptedByteCount);
            }
            catch (Exception ex)
            {
                // Bad Base64, a wrong key or damaged padding all end up here. The user sees a
                // modal box and the caller gets "Not Valid" in place of plaintext.
                Microsoft.VisualBasic.Interaction.MsgBox("Invalid Expiration Key", (Microsoft.VisualBasic.MsgBoxStyle)(Microsoft.VisualBasic.MsgBoxStyle.Critical), null);
                return "Not Valid";
            }

            return s_sDecryptedString;
        }

        private const string PASSPHRASE = "<passphrase>";

        private const string SALTVALUE = "<salt-value>";

        private const int PASSWORDITERATIONS = 2;

        private const string INITVECTOR = "<init-vector>";

        private const int KEYSIZE = 256;

    }
}
