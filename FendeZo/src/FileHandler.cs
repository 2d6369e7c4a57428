using System;
using System.Collections.Generic;
using System.Xml;
using System.IO;
using Microsoft.VisualBasic;

namespace FendeZo
{
    internal class FileHandler
    {

        #region "Public Methods"

        /// <summary>
        /// Initialize FileHandler with filePath
        /// </summary>
        /// <param name="filePath">Path of LockBox file</param>
        /// <remarks></remarks>
        public FileHandler(string filePath)
        {
            _LockBoxFolderPath = string.Empty;
            _LockBoxFileName = string.Empty;

            _FileObfuscator = new FileObfuscator();
            // Every stored value is followed by this delimiter, so a value that contains it comes
            // back as several values on read.
            _ValuesDelimiter = "&%_$";

            // Path.GetFileName returns an empty string when filePath ends with a separator:
            // "C:\data\" keeps the path as the folder and uses the default LockBox.xml, while
            // "C:\data\box.xml" gives folder "C:\data\" and name box.xml.
            string FileNameWithExt = Path.GetFileName(filePath);
            if (FileNameWithExt.Equals(string.Empty))
            {
                // Folder and file names are later joined by plain concatenation, which works here
                // because this path already ends in a separator.
                _LockBoxFolderPath = filePath;
                FILENAME = "LockBox.xml";
            }
            else
            {
                // GetDirectoryName drops the trailing separator, so one is appended for the later
                // concatenation.
                _LockBoxFolderPath = Path.GetDirectoryName(filePath) + @"\";
                FILENAME = FileNameWithExt;
                // A custom name makes IsLockBoxExists look for that exact file instead of the
                // LockBox* pattern.
                CustomLockboxFile = true;
            }
        }

        /// <summary>
        /// Write Value to LockBox file
        /// </summary>
        /// <param name="Key"></param>
        /// <param name="Values"></param>
        /// <returns></returns>
        /// <remarks></remarks>
        public bool WriteValue(string Key, List<string> Values)
        {
            var Value = string.Empty;
            // On first use the file is created and the machine name is stored under _ComputerName
            // by a recursive call. That call finds the new file and does not recurse again, and it
            // saves before this call loads the file below.
            if (!IsLockBoxExists())
            {
                if (CreateXMLFile())
                {
                    //Call WriteValue to store the system name.
                    List<string> Values1 = new List<string>();
                    Values1.Add(Environment.MachineName);
                    WriteValue("_ComputerName", Values1);
                }
                else
                {
                    throw new Exception("Unable to Create LockBox File.");
                }
            }

            XmlDocument xmlDoc = new XmlDocument();
            xmlDoc.Load(_LockBoxFolderPath + _LockBoxFileName);

            XmlNode xmlNode = default(XmlNode);
            // FindXMLNode also decrypts xmlDoc in place, so from here on the document holds plain
            // Root content, or stays as loaded if it had no EncryptedData element.
            xmlNode = FindXMLNode(ref xmlDoc, Key);
            if (xmlNode == null)
            {
                xmlNode = xmlDoc.CreateElement(Key);
            }

            foreach (string item in Values)
            {

                // Each item gets a trailing delimiter, so ["a","b"] becomes "a&%_$b&%_$". An empty
                // list gives empty text, which ReadValue returns as an empty list.
                Value = Value + item + _ValuesDelimiter;
            }

            xmlNode.InnerText = Value;
            // AppendChild on a node already in the tree moves it, so an existing key ends up as
            // Root's last child, and a new key is added there too.
            xmlDoc.DocumentElement.AppendChild(xmlNode);
            // Root is replaced by an EncryptedData element before saving, the form that ReadValue
            // and FindXMLNode decrypt.
            _FileObfuscator.EncryptLockBox(ref xmlDoc);
            xmlDoc.Save(_LockBoxFolderPath + _LockBoxFileName);
            // Returns true whenever it returns; failures surface as exceptions.
            return true;
        }

        /// <summary>
        /// Rewrites a lockbox found under a name other than FILENAME, such as
        /// LockBox_&lt;hash&gt;.xml, into FILENAME and removes the old file. All exceptions are
        /// swallowed.
        /// </summary>
        internal void UpdateFile()
        {
            bool saved = false;
            try
            {
                if (IsLockBoxExists())
                {
                    // Only a name that differs from FILENAME, ignoring case, triggers the rewrite.
                    // For a custom file IsLockBoxExists sets the two equal, so nothing happens.
                    if (!_LockBoxFileName.Equals(FILENAME, StringComparison.CurrentCultureIgnoreCase))
                    {
                        XmlDocument xmlDoc = new XmlDocument();
                        xmlDoc.Load(_LockBoxFolderPath + _LockBoxFileName);
                        _FileObfuscator.DeObfuscateLockBox(ref xmlDoc);
                        _FileObfuscator.EncryptLockBox(ref xmlDoc);
                        xmlDoc.Save(_LockBoxFolderPath + FILENAME);
                        // saved records that the new file exists, so the catch block knows the old
                        // copy can be removed.
                        saved = true;
                        // The old file is deleted only after the new one is saved, so a failure
                        // before this point leaves the original in place.
                        File.Delete(_LockBoxFolderPath + _LockBoxFileName);
                        _LockBoxFileName = FILENAME;
                    }
                }
            }
            catch (Exception ex)
            {
                // If the new file was saved but the old one was not deleted, the delete is tried
                // once more and its errors are ignored.
                if (saved && !_LockBoxFileName.Equals(FILENAME, StringComparison.CurrentCultureIgnoreCase))
                {
                    try
                    {
                        File.Delete(_LockBoxFolderPath + _LockBoxFileName);
                    }
                    catch (Exception ex1)
                    {
                    }
                }
            }
        }

        /// <summary>
        /// Reads value from the LockBox with corresponding Key
        /// </summary>
        /// <param name="Key">Key for which value needs to be retreived</param>
        /// <returns>values corresponding to this Key czm a List of string</returns>
        /// <remarks></remarks>
        public List<string> ReadValue(string Key)
        {
            var valueList = new List<string>();
            // A missing file reads as an empty list rather than an error.
            if (!IsLockBoxExists())
                return valueList;

            var xmlDoc = new XmlDocument();
            // The file is opened read-only with FileShare.Read, and the decryption below changes
            // only the in-memory copy.
            using (var istream = File.Open(_LockBoxFolderPath + _LockBoxFileName, FileMode.Open, FileAccess.Read, FileShare.Read))
            {
                xmlDoc.Load(istream);
            }

            _FileObfuscator.DecryptLockBox(ref xmlDoc);
            // Only the first element with this tag name is read.
            var values = xmlDoc.GetElementsByTagName(Key);
            if (values.Count > 0)
            {
                // Splitting "a&%_$b&%_$" yields "a", "b" and a trailing empty piece. Empty pieces
                // are dropped, so empty strings passed to WriteValue are not returned.
                var val = values[0].InnerText.Split(new[] { _ValuesDelimiter }, StringSplitOptions.None);
                for (int i = 0; i < val.Length; i++)
                {
                    var value = val[i];
                    if (!string.IsNullOrEmpty(value))
                        valueList.Add(value);
                }
            }

            return valueList;
        }
        #endregion

        #region "Private Methods"

        /// <summary>
        /// Creates the folder if needed, writes an XML declaration with an empty Root element to
        /// FILENAME (replacing any file there) and records FILENAME as the current name. I/O errors
        /// propagate, so the method only ever returns true.
        /// </summary>
        private bool CreateXMLFile()
        {
            bool retVal = false;

            if (!Directory.Exists(_LockBoxFolderPath))
            {
                Directory.CreateDirectory(_LockBoxFolderPath);
            }

            XmlWriterSettings settings = new XmlWriterSettings();
            settings.Indent = true;
            using (XmlWriter writer = XmlWriter.Create(_LockBoxFolderPath + FILENAME, settings))
            {
                writer.WriteStartDocument();
                writer.WriteStartElement("Root");
                // WriteEndDocument closes the still-open Root element.
                writer.WriteEndDocument();
                _LockBoxFileName = FILENAME;
                retVal = true;
            }

            return retVal;
        }

        /// <summary>
        /// Decrypts xmlDoc in place and returns the first element named Key, or null. Any
        /// exception, including a document without an EncryptedData element, also gives null.
        /// </summary>
        private XmlNode FindXMLNode(ref XmlDocument xmlDoc, string Key)
        {
            XmlNode xmlNode = null;

            try
            {
                //start obfsuscation decryption
                _FileObfuscator.DecryptLockBox(ref xmlDoc);
                //end of obfsuscation decryption

                XmlNodeList xmlNodeList = default(XmlNodeList);
                xmlNodeList = xmlDoc.GetElementsByTagName(Key);
                if (xmlNodeList.Count > 0)
                {
                    xmlNode = xmlNodeList[0];
                }
            }
            catch (Exception ex)
            {
            }

            return xmlNode;
        }

        /// <summary>
        /// Sets _LockBoxFileName as a side effect, and callers rely on it for every later load and
        /// save. Any exception, such as a missing folder, reads as false.
        /// </summary>
        private bool IsLockBoxExists()
        {
            bool retVal = false;
            try
            {
                if (CustomLockboxFile)
                {
                    if (File.Exists(_LockBoxFolderPath + FILENAME))
                    {
                        _LockBoxFileName = FILENAME;
                        retVal = true;
                    }
                }
                else
                {
                    var dirInfo = new DirectoryInfo(_LockBoxFolderPath);
                    // Any file whose name starts with LockBox is accepted, so hash-named files
                    // such as LockBox_<hash>.xml are found. When several match, the first one
                    // GetFiles returns is used.
                    var fileInfos = dirInfo.GetFiles("LockBox*");
                    if (fileInfos.Length > 0)
                    {
                        _LockBoxFileName = fileInfos[0].Name;
                        retVal = true;
                    }
                }
            }
            catch (Exception ex)
            {
            }


            return retVal;
        }
        #endregion

        #region "Members"

        private string _LockBoxFolderPath; //configurable Path of the LockBox file
        /// <summary>
        /// Actual name of the file that was found or created; in default mode it can differ from
        /// FILENAME.
        /// </summary>
        private string _LockBoxFileName; //Name of the Lockbox file.
        private readonly string FILENAME; //Lockbox file name, It can be LockBox.xml file or a user defined filename
        private bool CustomLockboxFile; //Set to true if user defined Lockbox file is given
        private FileObfuscator _FileObfuscator;
        private string _ValuesDelimiter;

        #endregion
    }

}
