using System;
using System.IO;

namespace GardaTia.XmlManager
{
	public class Utils
	{

		private static string ENCRYPTION_PASSWORD = "<ENCRYPTION_PASSWORD>";

		public static bool EncryptXML(string pstrFilePath)
		{
			StreamReader xmlFile = null;
			StreamWriter enXmlFile = null;
			string xmlFileData = string.Empty;
			string encrXmlFileData = string.Empty;

			try
			{
				// If the file exists
				if (File.Exists(pstrFilePath))
				{
					// Open the file to encrypt
					xmlFile = File.OpenText(pstrFilePath);

					// Read Xml file data
					xmlFileData = xmlFile.ReadToEnd();

					// Encrypt Xml file data
					encrXmlFileData = EncryptActivityXML(xmlFileData);

					// Close Xml file
					xmlFile.Close();

					// Create a new encrypted file beside the original
					enXmlFile = File.CreateText(pstrFilePath + ".tmp");

					// Write the encrypted data to the file
					enXmlFile.Write(encrXmlFileData);

					// Close Xml file
					enXmlFile.Close();

					// Delete the original file and put the encrypted one in its place
					File.Delete(pstrFilePath);
					File.Move(pstrFilePath + ".tmp", pstrFilePath);
				}

				return true;
			}
			catch (Exception)
			{
				return false;
			}
			finally
			{
				if (xmlFile != null)
					xmlFile.Close();
				if (enXmlFile != null)
					enXmlFile.Close();

				GC.Collect();
			}
		}

		private static string EncryptActivityXML(string pstrXmlData)
		{
			CAPICOM.EncryptedData objEncryptedData = null;
			string encryptedData = string.Empty;
			try
			{
				// Create a new encrypted data object
				objEncryptedData = new CAPICOM.EncryptedData();

				if (objEncryptedData != null)
				{
					// Set the encryption algorithm name
					objEncryptedData.Algorithm.Name = CAPICOM.CAPICOM_ENCRYPTION_ALGORITHM.CAPICOM_ENCRYPTION_ALGORITHM_RC2;

					// Set the key length
					objEncryptedData.Algorithm.KeyLength = CAPICOM.CAPICOM_ENCRYPTION_KEY_LENGTH.CAPICOM_ENCRYPTION_KEY_LENGTH_40_BITS;

					// Set the data to encrypt
					objEncryptedData.Content = pstrXmlData;

					// Set the encryption password
					objEncryptedData.SetSecret(ENCRYPTION_PASSWORD, CAPICOM.CAPICOM_SECRET_TYPE.CAPICOM_SECRET_PASSWORD);

					// Encrypt the data
					encryptedData = objEncryptedData.Encrypt(CAPICOM.CAPICOM_ENCODING_TYPE.CAPICOM_ENCODE_BASE64);
				}
			}
			catch (Exception ex)
			{
				throw ex;
			}
			finally
			{
				objEncryptedData = null;

				GC.Collect();
			}
			return encryptedData;
		}

		public static bool DecryptXML(string pstrFilePath)
		{
			StreamReader se_xmlFile = null;
			StreamWriter de_xmlFile = null;
			string se_xmlFileData = string.Empty;
			string de_xmlFileData = string.Empty;

			try
			{
				if (File.Exists(pstrFilePath))
				{
					// Open the file to decrypt
					se_xmlFile = File.OpenText(pstrFilePath);

					// Read Xml file data
					se_xmlFileData = se_xmlFile.ReadToEnd();

					// Decrypt Xml file data
					de_xmlFileData = DecryptActivityXML(se_xmlFileData);

					// Close Xml file
					se_xmlFile.Close();

					// Create the decrypted file beside the encrypted one
					de_xmlFile = File.CreateText(pstrFilePath + ".tmp");

					// Write the decrypted data to the file
					de_xmlFile.Write(de_xmlFileData);

					// Close Xml file
					de_xmlFile.Close();

					// Delete the encrypted file and put the decrypted one in its place
					File.Delete(pstrFilePath);
					File.Move(pstrFilePath + ".tmp", pstrFilePath);
				}

				return true;
			}
			catch (Exception)
			{
				return false;
			}
			finally
			{
				if (se_xmlFile != null)
					se_xmlFile.Close();
				if (de_xmlFile != null)
					de_xmlFile.Close();
			}
		}

		private static string DecryptActivityXML(string pstrEncryptedData)
		{
			CAPICOM.EncryptedData objEncryptedData = null;
			string decryptedString = string.Empty;

			try
			{
				// Create a new encrypted data object
				objEncryptedData = new CAPICOM.EncryptedData();

				if (objEncryptedData != null)
				{
					// Set the encryption algorithm name
					objEncryptedData.Algorithm.Name = CAPICOM.CAPICOM_ENCRYPTION_ALGORITHM.CAPICOM_ENCRYPTION_ALGORITHM_RC2;

					// Set the key length
					objEncryptedData.Algorithm.KeyLength = CAPICOM.CAPICOM_ENCRYPTION_KEY_LENGTH.CAPICOM_ENCRYPTION_KEY_LENGTH_56_BITS;

					// Set the secret
					objEncryptedData.SetSecret(ENCRYPTION_PASSWORD, CAPICOM.CAPICOM_SECRET_TYPE.CAPICOM_SECRET_PASSWORD);

					// Decrypt the data
					objEncryptedData.Decrypt(pstrEncryptedData);

					// Decrypted content
					decryptedString = objEncryptedData.Content;
				}
			}
			catch (Exception ex)
			{
				throw ex;
			}
			finally
			{
				objEncryptedData = null;
			}

			return decryptedString;
		}
	}
}
