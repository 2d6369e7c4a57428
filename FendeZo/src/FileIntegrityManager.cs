/*
 * Ties a lockbox file to its content and machine by naming the file after its SHA-256 hash.
 * SetFileIntegrity renames the first LockBox* file in the folder to LockBox_<hash>.xml.
 * ValidateFileIntegrity recomputes the hash and compares it with that name, so any change to the
 * file's bytes after the rename makes validation fail. Both locate the file through
 * IsLockBoxExists, which records its current name in _LockBoxFileName.
 */
using System;
using System.IO;
using System.Security.Cryptography;
using Microsoft.VisualBasic;

namespace FendeZo
{
    internal class FileIntegrityManager
    {
        #region "Members"
        private string _LockBoxFolderPath; // Path of the LockBox file
        private string _LockBoxFileName; //Name of the Lockbox file.

        #endregion

        /// <summary>
        /// Any file starting with LockBox counts; errors such as a missing folder return false.
        /// </summary>
        private bool IsLockBoxExists()
        {
            bool retVal = false;
            try
            {
                var dirInfo = new DirectoryInfo(_LockBoxFolderPath);
                var fileInfos = dirInfo.GetFiles("LockBox*");
                if (fileInfos.Length > 0)
                {
                    _LockBoxFileName = fileInfos[0].Name;
                    retVal = true;
                }

            }
            catch (Exception ex)
            {
            }

            return retVal;
        }

        public FileIntegrityManager(string LockBoxFolderPath)
        {
            _LockBoxFolderPath = string.Empty;
            _LockBoxFileName = string.Empty;
            // The folder path is joined to the file name by plain concatenation, so it must end
            // with a separator.
            _LockBoxFolderPath = LockBoxFolderPath;
        }

        /// <summary>
        /// Returns true or throws InvalidOperationException. A missing file, a ComputerName that
        /// differs from Environment.MachineName (case-sensitive) or a hash mismatch all throw, and
        /// a null ComputerName fails on the Equals call.
        /// </summary>
        public bool ValidateFileIntegrity(string ComputerName)
        {
            var functionReturnValue = default(bool);

            bool isValid = false;
            if (IsLockBoxExists() && ComputerName.Equals(Environment.MachineName))
            {
                var hash = string.Empty;

                // there is no problem with the computername
                using (var fileStream = File.Open(_LockBoxFolderPath + _LockBoxFileName, FileMode.Open, FileAccess.Read, FileShare.Read))
                {
                    // BitConverter gives uppercase hex pairs joined by dashes; removing the dashes
                    // leaves 64 characters, the same form SetFileIntegrity puts into the name.
                    hash = BitConverter.ToString(new SHA256Cng().ComputeHash(fileStream)).Replace("-", string.Empty);
                }

                // For LockBox_ABC.xml the hash is compared with "ABC". A file that was never
                // renamed, such as LockBox.xml, compares with "LockBox" and fails.
                if (hash.Equals(_LockBoxFileName.Replace("LockBox_", "").Replace(".xml", "")))
                {
                    isValid = true;
                }
            }

            if (isValid)
            {
                functionReturnValue = isValid;
            }
            else
            {
                throw new InvalidOperationException("Checksum failure");
            }

            return functionReturnValue;
        }



        public bool SetFileIntegrity()
        {
            bool retVal = false;
            if (IsLockBoxExists())
            {
                string hash = string.Empty;
                using (var fileStream = File.Open(_LockBoxFolderPath + _LockBoxFileName, FileMode.Open, FileAccess.Read, FileShare.Read))
                {
                    hash = BitConverter.ToString(new SHA256Cng().ComputeHash(fileStream)).Replace("-", string.Empty);
                }
                // Renaming keeps the folder and the bytes, so the new name matches the hash until
                // the file is rewritten.
                FendeZo.My.MyProject.Computer.FileSystem.RenameFile(_LockBoxFolderPath + _LockBoxFileName, "LockBox_" + hash + ".xml");
                retVal = true;
            }
            return retVal;
        }
    }
}
