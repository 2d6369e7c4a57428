using System;
using System.Security.Cryptography;
using System.Security.Cryptography.Xml;
using System.Xml;

namespace FendeZo
{
    internal class FileObfuscator
    {

        private bool _IsFIPSEnabled;
        private readonly byte[] _Key;
        private readonly byte[] _IV;

        public FileObfuscator()
        {
            _IsFIPSEnabled = false;
            var rgb = new Rfc2898DeriveBytes("PLACEHOLDER_PASSWORD", new byte[] { 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00 });
            _Key = rgb.GetBytes(32);
            _IV = rgb.GetBytes(16);
        }

        public void Encrypt(XmlDocument Doc, string ElementName, SymmetricAlgorithm Key)
        {
            //Check the arguments.  
            if (Doc == null)
                throw new ArgumentNullException("Doc");
            if (ElementName == null)
                throw new ArgumentNullException("ElementToEncrypt");
            if (Key == null)
                throw new ArgumentNullException("Alg");

            XmlElement elementToEncrypt = Doc.GetElementsByTagName(ElementName)[0] as XmlElement;
            if (elementToEncrypt == null)
            {
                throw new XmlException("The specified element was not found");
            }

            //Create a new EncryptedXml object.
            var encryptedXml = new EncryptedXml();
            //Encrypt the element with the symmetric key.
            byte[] encryptedElement = encryptedXml.EncryptData(elementToEncrypt, Key, false);

            //Construct an EncryptedData object and populate
            //it with the desired encryption information.
            EncryptedData edElement = new EncryptedData();
            edElement.Type = EncryptedXml.XmlEncElementUrl;

            string encryptionMethod = null;
            if (Key is Aes)
            {
                switch (Key.KeySize)
                {
                    case 128:
                        {
                            encryptionMethod = EncryptedXml.XmlEncAES128Url;
                            break;
                        }

                    case 192:
                        {
                            encryptionMethod = EncryptedXml.XmlEncAES192Url;
                            break;
                        }

                    case 256:
                        {
                            encryptionMethod = EncryptedXml.XmlEncAES256Url;
                            break;
                        }
                }
            }
            else
            {
                throw new CryptographicException("The specified algorithm is not supported for XML Encryption.");
            }

            edElement.EncryptionMethod = new EncryptionMethod(encryptionMethod);
            edElement.CipherData.CipherValue = encryptedElement;
            EncryptedXml.ReplaceElement(elementToEncrypt, edElement, false);
        }

        public static void Decrypt(XmlDocument Doc, SymmetricAlgorithm Alg)
        {
            // Check the arguments.  
            if (Doc == null)
                throw new ArgumentNullException("Doc");
            if (Alg == null)
                throw new ArgumentNullException("Alg");

            // Find the EncryptedData element in the XmlDocument.
            XmlElement encryptedElement = Doc.GetElementsByTagName("EncryptedData")[0] as XmlElement;

            // If the EncryptedData element was not found, throw an exception.
            if (encryptedElement == null)
            {
                throw new XmlException("The EncryptedData element was not found.");
            }

            // Create an EncryptedData object and populate it.
            var edElement = new EncryptedData();
            edElement.LoadXml(encryptedElement);

            // Create a new EncryptedXml object.
            var exml = new EncryptedXml();

            // Decrypt the element using the symmetric key.
            byte[] rgbOutput = exml.DecryptData(edElement, Alg);

            // Replace the encryptedData element with the plaintext XML element.
            exml.ReplaceData(encryptedElement, rgbOutput);
        }

        private void Encrypt(ref XmlDocument Doc, string EncryptionElement, string EncryptionElementID, RSA Alg, string KeyName)
        {
            // Check the arguments.  
            if (Doc == null)
                throw new ArgumentNullException("Doc");
            if (EncryptionElement == null)
                throw new ArgumentNullException("EncryptionElement");
            if (EncryptionElementID == null)
                throw new ArgumentNullException("EncryptionElementID");
            if (Alg == null)
                throw new ArgumentNullException("Alg");
            if (KeyName == null)
                throw new ArgumentNullException("KeyName");

            ////////////////////////////////////////////////
            // Find the specified element in the XmlDocument
            // object and create a new XmlElemnt object.
            ////////////////////////////////////////////////
            XmlElement elementToEncrypt = (XmlElement)Doc.GetElementsByTagName(EncryptionElement)[0];

            // If the element was not found, throw an exception.
            if (elementToEncrypt == null)
            {
                throw new XmlException("The specified element was not found");
            }

            ////////////////////////////////////////////////
            // Create a new instance of the EncryptedXml
            // class and use it to encrypt the XmlElement
            // with the a new random symmetric key.
            ////////////////////////////////////////////////

            // Create a 3DES key.
            SymmetricAlgorithm IV32BitSK = null;
            try
            {

                IV32BitSK = new TripleDESCryptoServiceProvider();


                // Create a new EncryptedXml object.
                var exml = new EncryptedXml();
                byte[] encryptedElement = exml.EncryptData(elementToEncrypt, IV32BitSK, false);

                //////////////////////////////////////////////////
                // Construct an EncryptedData object and populate
                // it with the desired encryption information.
                //////////////////////////////////////////////////
                var edElement = new EncryptedData();
                edElement.Type = EncryptedXml.XmlEncElementUrl;
                edElement.Id = EncryptionElementID;
                // Create an EncryptionMethod element so that the 
                // receiver knows which algorithm to use for decryption.

                edElement.EncryptionMethod = new EncryptionMethod(EncryptedXml.XmlEncTripleDESUrl);

                //////////////////////////////////////////////////
                // Encrypt the session key and add it to an 
                // EncryptedKey element.
                //////////////////////////////////////////////////

                // Create a new EncryptedKey object.
                var ek = new EncryptedKey();

                byte[] encryptedKey = EncryptedXml.EncryptKey(IV32BitSK.Key, Alg, false);

                ek.CipherData = new CipherData(encryptedKey);

                ek.EncryptionMethod = new EncryptionMethod(EncryptedXml.XmlEncRSA15Url);

                // Add the encrypted key to the
                // EncryptedData object.
                DataReference dr = new DataReference();
                dr.Uri = "#" + EncryptionElementID;
                ek.AddReference(dr);
                edElement.KeyInfo.AddClause(new KeyInfoEncryptedKey(ek));
                KeyInfoName kin = new KeyInfoName();
                kin.Value = KeyName;
                ek.KeyInfo.AddClause(kin);

                /////////////////////////////////////////////////
                // Add the encrypted element data to the 
                // EncryptedData object.
                /////////////////////////////////////////////////
                edElement.CipherData.CipherValue = encryptedElement;

                ////////////////////////////////////////////////////
                // Replace the element from the original XmlDocument
                // object with the EncryptedData element.
                ////////////////////////////////////////////////////
                EncryptedXml.ReplaceElement(elementToEncrypt, edElement, false);
            }
            catch (Exception e)
            {
                throw e;
            }
            finally
            {
                if (IV32BitSK != null)
                    IV32BitSK.Clear();
            }
        }

        private void Decrypt(ref XmlDocument Doc, RSA Alg, string KeyName)
        {
            try
            {
                // Check the arguments.  
                if (Doc == null)
                    throw new ArgumentNullException("Doc");
                if (Alg == null)
                    throw new ArgumentNullException("Alg");
                if (KeyName == null)
                    throw new ArgumentNullException("KeyName");

                var exml = new EncryptedXml(Doc);
                exml.AddKeyNameMapping(KeyName, Alg);

                exml.DecryptDocument();
            }
            catch (Exception e)
            {
                throw e;

            }
        }

        #region New Obufuscation/Encryption methods

        public void EncryptLockBox(ref XmlDocument xmlDoc)
        {
            using (var inst = Aes.Create())
            {
                inst.Key = _Key;
                inst.IV = _IV;
                Encrypt(xmlDoc, "Root", inst);
            }
        }

        public void DecryptLockBox(ref XmlDocument xmlDoc)
        {
            using (var inst = Aes.Create())
            {
                inst.Key = _Key;
                inst.IV = _IV;
                Decrypt(xmlDoc, inst);
            }
        }

        public void ObfuscateLockBox(ref XmlDocument xmlDoc)
        {
            var rsa = new CspParameters();
            rsa.KeyContainerName = "XML_ENC_RSA_KEY";
            //Create a new RSA key and save it in the container.  This key will encrypt
            //a symmetric key, which will then be encryped in the XML document.
            var rsaKey = new RSACryptoServiceProvider(rsa);

            Encrypt(ref xmlDoc, "Root", "EncryptedRoot", rsaKey, "rsaKey");
        }

        public void DeObfuscateLockBox(ref XmlDocument xmlDoc)
        {
            var rsa = new CspParameters();
            rsa.KeyContainerName = "XML_ENC_RSA_KEY";
            //Create a new RSA key and save it in the container.  This key will encrypt
            //a symmetric key, which will then be encryped in the XML document.
            var rsaKey = new RSACryptoServiceProvider(rsa);

            Decrypt(ref xmlDoc, rsaKey, "rsaKey");
        }
        #endregion

    }
}
