/*
 * Public entry point that stores and reads strings and DateTime values by key in a lockbox file,
 * passing every call to a single LockBoxManager. Most methods reject a key whose first character
 * is numeric before passing it on, because keys become XML element names, which cannot start with
 * a digit.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.VisualBasic.CompilerServices;

namespace FendeZo
{
    public class LockBox
    {
        private LockBoxManager _LockBoxMgr;

        public LockBox(string path)
        {
            // path is either a folder ending in a separator, which uses LockBox.xml, or a full
            // file path, as FileHandler's constructor decides.
            _LockBoxMgr = new LockBoxManager(path);
        }

        public void PutStringList(string Key, List<string> ValueList)
        {
            // An empty Key throws IndexOutOfRangeException here, before the numeric check runs.
            if (Versioned.IsNumeric(Key[0]))
            {
                throw new Exception("PutStringList: Lockbox key cannot start with a number: " + Key);
            }

            _LockBoxMgr.PutStringList(Key, ValueList);
        }

        public List<string> GetStringList(string Key)
        {
            if (Versioned.IsNumeric(Key[0]))
            {
                throw new Exception("GetStringList: Lockbox key cannot start with a number: " + Key);
            }

            return _LockBoxMgr.GetStringList(Key);
        }

        public void PutDateTimeList(string Key, List<DateTime> ValueList)
        {
            if (Versioned.IsNumeric(Key[0]))
            {
                throw new Exception("PutDateTimeList: Lockbox key cannot start with a number: " + Key);
            }

            _LockBoxMgr.PutDateTimeList(Key, ValueList);
        }

        public List<DateTime> GetDateTimeList(string Key)
        {
            if (Versioned.IsNumeric(Key[0]))
            {
                throw new Exception("GetDateTimeList: Lockbox key cannot start with a number: " + Key);
            }

            return _LockBoxMgr.GetDateTimeList(Key);
        }

        public void PutString(string Key, string Value)
        {
            if (Versioned.IsNumeric(Key[0]))
            {
                throw new Exception("PutString: Lockbox key cannot start with a number: " + Key);
            }

            // A single value is stored as a one-item list, so GetStringList on this key returns
            // just that item.
            List<string> ValueList = new List<string>();
            ValueList.Add(Value);
            _LockBoxMgr.PutStringList(Key, ValueList);
        }

        public string GetString(string Key)
        {
            var stringList = _LockBoxMgr.GetStringList(Key);
            // Returns null when the key or the file is missing, because the list is then empty.
            return stringList.FirstOrDefault();
        }

        public void PutDateTime(string Key, DateTime Value)
        {
            if (Versioned.IsNumeric(Key[0]))
            {
                throw new Exception("PutDateTime: Lockbox key cannot start with a number: " + Key);
            }

            List<DateTime> ValueList = new List<DateTime>();
            ValueList.Add(Value);
            _LockBoxMgr.PutDateTimeList(Key, ValueList);
        }

        public DateTime GetDateTime(string Key)
        {
            if (Versioned.IsNumeric(Key[0]))
            {
                throw new Exception("GetDateTime: Lockbox key cannot start with a number: " + Key);
            }

            var dateTimeList = _LockBoxMgr.GetDateTimeList(Key);
            // A missing key yields DateTime.MinValue, because the manager then returns a one-item
            // list holding it.
            return dateTimeList.FirstOrDefault();
        }

        public void UpdateFile()
        {
            // Renames a lockbox stored under another name back to its configured name, as
            // FileHandler.UpdateFile does.
            _LockBoxMgr.UpdateFile();
        }
    }
}
