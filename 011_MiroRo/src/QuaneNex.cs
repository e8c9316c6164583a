/*
 * Encrypts and decrypts strings with Rijndael, using the MD5 hash of a passphrase as the key. The
 * encrypted form is Base64 text made of a random IV followed by the ciphertext. Decryption splits
 * off that IV and decrypts the rest. Any exception in either direction is caught and turned into
 * an empty string. The overloads without a key use CRYPTO.
 */
using System;
using System.Text;
using System.Data;

using System.Security.Cryptography;
using System.IO;

namespace MiroRo
{
    public class QuaneNex
    {
		/// <summary>
		/// Default passphrase for the one-argument overloads; changing it leaves strings made with
		/// the old value undecryptable by them.
		/// </summary>
		public const String CRYPTO = "<CRYPTO_PASSPHRASE>";

        public QuaneNex()
        {
        }
        #region Ver- und Entschüsseln
        public static String Verschluesselung(String strPasswort, String strkey)
        {
            try
            {
                RijndaelManaged rijndaelManaged = new RijndaelManaged();
                MD5CryptoServiceProvider hashProvider = new MD5CryptoServiceProvider();
                // MD5 always yields 16 bytes, so the key is 128 bits however long strkey is.
                Byte[] bytKey = hashProvider.ComputeHash(System.Text.Encoding.UTF8.GetBytes(strkey));
                hashProvider.Clear();
                rijndaelManaged.Key = bytKey;
                // A new random IV per call makes repeated encryptions of the same text differ; it
                // is stored unencrypted ahead of the ciphertext so decryption can recover it.
                rijndaelManaged.GenerateIV();
                // Inizialisation Vektor schreiben
                Byte[] bytIV = rijndaelManaged.IV;
                MemoryStream msEncryptedData = new MemoryStream();
                msEncryptedData.Write(bytIV, 0, bytIV.Length);
                //CryptoStream erzeugen
                CryptoStream csEncryptedData = new CryptoStream(msEncryptedData, rijndaelManaged.CreateEncryptor(), CryptoStreamMode.Write);
                Byte[] bytPassword = System.Text.Encoding.UTF8.GetBytes(strPasswort);
                csEncryptedData.Write(bytPassword, 0, bytPassword.Length);
                // Pads and writes the last block; it must run before ToArray or the output would
                // lack that block.
                csEncryptedData.FlushFinalBlock();
                // Example: 5 bytes of UTF-8 pad to one 16-byte block, so 16 IV bytes plus 16 give
                // 32 bytes, or 44 Base64 characters.
                String strEncrypted = System.Convert.ToBase64String(msEncryptedData.ToArray());
                csEncryptedData.Close();
                rijndaelManaged.Clear();
                return strEncrypted;
            }
            catch
            {
                // Even empty input encrypts to IV plus one padded block, so an empty result here
                // means failure.
                return "";
            }
			}
			public static String Verschluesselung(String strPasswort)
			{
				return Verschluesselung(strPasswort, CRYPTO);
			}

			public static String Entschluesselung(String strCrypt, String strKey)
			{
			try
			{
				RijndaelManaged rijndaelManaged = new RijndaelManaged();
				// Initizalisation Vektor aus verschluesselten Daten auslesen

				int intIVLEN = 16;
				// The 16-byte IV length matches Rijndael's default 128-bit block, the IV size
				// Verschluesselung writes.
				MD5CryptoServiceProvider hashProvider = new MD5CryptoServiceProvider();
				Byte[] bytKey = hashProvider.ComputeHash(System.Text.Encoding.UTF8.GetBytes(strKey));
				hashProvider.Clear();

				MemoryStream msEncryptedPW = new MemoryStream(System.Convert.FromBase64String(strCrypt));
				Byte[] bytIV = new Byte[intIVLEN];
				// Reading the IV advances the stream, so the CryptoStream sees only ciphertext.
				msEncryptedPW.Read(bytIV, 0, intIVLEN);
				rijndaelManaged.IV = bytIV;
				//Key übergeben
				rijndaelManaged.Key = bytKey;

				//CryptoStream erzeugen
				CryptoStream csEncryptedPW = new CryptoStream(msEncryptedPW, rijndaelManaged.CreateDecryptor(), CryptoStreamMode.Read);

				// Padding only adds bytes, so ciphertext length bounds the plaintext; the 32-byte
				// example gives a 16-byte buffer with 5 filled.
				Byte[] bytPassword = new Byte[msEncryptedPW.Length - intIVLEN];
				int bytlen = 0, n;
				while ((n = csEncryptedPW.Read(bytPassword, bytlen, bytPassword.Length - bytlen)) > 0) bytlen += n;
				// Decodes just the bytlen bytes read, dropping the unused buffer tail.
				String strPassword = System.Text.Encoding.UTF8.GetString(bytPassword, 0, bytlen);
				csEncryptedPW.Close();
				rijndaelManaged.Clear();
				return strPassword;
			}
			catch
			{
				// A wrong key, invalid Base64 or bad padding all return "", the same as an empty
				// plaintext.
				return "";
			}

			}

		/// <summary>
		/// Runs the same steps as the two-argument overload, hashing CRYPTO as the key.
		/// </summary>
		public static String Entschluesselung(String strCrypt)
		{
			try
			{
				RijndaelManaged rijndaelManaged = new RijndaelManaged();
				// Initizalisation Vektor aus verschluesselten Daten auslesen

				int intIVLEN = 16;
				MD5CryptoServiceProvider hashProvider = new MD5CryptoServiceProvider();
				Byte[] bytKey = hashProvider.ComputeHash(System.Text.Encoding.UTF8.GetBytes(CRYPTO));
				hashProvider.Clear();

				MemoryStream msEncryptedPW = new MemoryStream(System.Convert.FromBase64String(strCrypt));
				Byte[] bytIV = new Byte[intIVLEN];
				msEncryptedPW.Read(bytIV, 0, intIVLEN);
				rijndaelManaged.IV = bytIV;
				//Key übergeben
				rijndaelManaged.Key = bytKey;

				//CryptoStream erzeugen
				CryptoStream csEncryptedPW = new CryptoStream(msEncryptedPW, rijndaelManaged.CreateDecryptor(), CryptoStreamMode.Read);

				Byte[] bytPassword = new Byte[msEncryptedPW.Length - intIVLEN];
				int bytlen = 0, n;
				while ((n = csEncryptedPW.Read(bytPassword, bytlen, bytPassword.Length - bytlen)) > 0) bytlen += n;
				String strPassword = System.Text.Encoding.UTF8.GetString(bytPassword, 0, bytlen);
				csEncryptedPW.Close();
				rijndaelManaged.Clear();
				return strPassword;
			}
			catch
			{
				return "";
			}

		}
		#endregion

    }
}
