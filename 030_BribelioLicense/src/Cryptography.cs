using System;
using System.Linq;
using System.Text;
using System.Security.Cryptography;
using System.IO;
using System.Windows;
using System.ComponentModel;

namespace Bribelio.License
{
    public class Cryptography
    {

        private const string PASSPHRASE = "PASSPHRASE_PLACEHOLDER";
        private const string SALTVALUE = "SALT_PLACEHOLDER";
        private const int PASSWORDITERATIONS = 2;
        private const string INITVECTOR = "IV_PLACEHOLDER16";
        private const int KEYSIZE = 256;

        public static string Encrypt(string plainText)
        {
            byte[] initVectorBytes = Encoding.ASCII.GetBytes(INITVECTOR);

            byte[] saltValueBytes = Encoding.ASCII.GetBytes(SALTVALUE);

            byte[] plainTextBytes = Encoding.UTF8.GetBytes(plainText);

            // Setup the password.
            Rfc2898DeriveBytes password = new Rfc2898DeriveBytes(PASSPHRASE, saltValueBytes, PASSWORDITERATIONS);

            byte[] keyBytes = password.GetBytes(KEYSIZE / 8);

            // Setup the RijndaelManaged object that we will use to encrypt the string.
            RijndaelManaged symmetricKey = new RijndaelManaged();
            symmetricKey.Mode = CipherMode.CBC;

            // Create the encryptor.
            ICryptoTransform encryptor = symmetricKey.CreateEncryptor(keyBytes, initVectorBytes);

            // Create the memory stream that will hold the encrypted info.
            MemoryStream memStream = new MemoryStream();

            // Create the cryptographic stream to be used to perform the encryption.
            CryptoStream cryptoStream = new CryptoStream(memStream, encryptor, CryptoStreamMode.Write);

            // Write the plain text to the encrypted memory stream.
            cryptoStream.Write(plainTextBytes, 0, plainTextBytes.Length);
            // All of the data has been written so the contents of the stream must be flushed.
            cryptoStream.FlushFinalBlock();

            // Get the byte array from the stream.
            byte[] cipherTextBytes = memStream.ToArray();

            // Close both streams.
            memStream.Close();
            cryptoStream.Close();

            // Convert the cipher text to base 64 so it is returned as a string.
            string cipherTextb64 = System.Convert.ToBase64String(cipherTextBytes);

            return cipherTextb64;
        }

        public static string Decrypt(string cipherText)
        {
            byte[] initVectorBytes = Encoding.ASCII.GetBytes(INITVECTOR);

            byte[] saltValueBytes = Encoding.ASCII.GetBytes(SALTVALUE);

            // use a try catch in the case the cipher text is not valid
            try
            {
                byte[] cipherTextBytes = System.Convert.FromBase64String(cipherText);

                Rfc2898DeriveBytes password = new Rfc2898DeriveBytes(PASSPHRASE, saltValueBytes, PASSWORDITERATIONS);

                byte[] keyBytes = password.GetBytes(KEYSIZE / 8);

                RijndaelManaged symmetricKey = new RijndaelManaged();
                symmetricKey.Mode = CipherMode.CBC;

                ICryptoTransform decryptor = symmetricKey.CreateDecryptor(keyBytes, initVectorBytes);
                MemoryStream memStream = new MemoryStream(cipherTextBytes);

                CryptoStream cryptoStream = new CryptoStream(memStream, decryptor, CryptoStreamMode.Read);

                byte[] plainTextBytes = cipherTextBytes;
                int decryptedByteCount = cryptoStream.Read(plainTextBytes, 0, plainTextBytes.Length);
                memStream.Close();
                cryptoStream.Close();

                string plainText = Encoding.UTF8.GetString(plainTextBytes, 0, decryptedByteCount);
                return plainText;
            }
            catch
            {
                return "Not Valid";
            }
        }

        public static string GetChecksum(string input)
        {
            MD5 md5 = MD5.Create();
            byte[] hash = md5.ComputeHash(System.Text.Encoding.UTF8.GetBytes(input));

            StringBuilder sb = new StringBuilder();

            for (int i = 0; i < hash.Length; i++)
            {
                sb.Append(hash[i].ToString("x2"));
            }

            md5.Clear();

            return sb.ToString();
        }

        public static bool VerifyChecksum(string input, string hash)
        {
            string inputHash = GetChecksum(input);

            StringComparer comparer = StringComparer.OrdinalIgnoreCase;
            if (comparer.Compare(inputHash, hash) == 0)
            {
                return true;
            }
            else
            {
                return false;
            }
        }
    }
}
