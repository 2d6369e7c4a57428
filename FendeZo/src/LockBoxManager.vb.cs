/*
 * Converts typed lists to and from the string lists that FileHandler stores, and serializes calls
 * on one FileHandler by locking it. DateTime values are written with their default ToString form
 * and parsed back with Conversions.ToDate.
 */
using System;
using System.Collections.Generic;
using Microsoft.VisualBasic.CompilerServices;

namespace FendeZo
{
    internal class LockBoxManager
    {
        private FileHandler _FileHandlerObj;

        public LockBoxManager(string path)
        {
            _FileHandlerObj = new FileHandler(path);
        }

        public bool PutStringList(string Key, List<string> ValueList)
        {
            // The lock only orders callers that share this manager instance.
            lock (_FileHandlerObj)
            {
                var functionReturnValue = default(bool);
                functionReturnValue = false;
                // WriteValue returns true or throws, so this method returns true whenever it
                // returns.
                if (_FileHandlerObj.WriteValue(Key, ValueList))
                {
                    functionReturnValue = true;
                }

                return functionReturnValue;
            }
        }

        public List<string> GetStringList(string Key)
        {
            lock (_FileHandlerObj)
            {
                List<string> ValueList = new List<string>();
                ValueList = _FileHandlerObj.ReadValue(Key);
                return ValueList;
            }
        }

        public bool PutDateTimeList(string Key, List<DateTime> DateValues)
        {
            lock (_FileHandlerObj)
            {
                var functionReturnValue = default(bool);
                functionReturnValue = false;
                List<string> ValueList = new List<string>();
                // item.ToString() uses the current culture's general format, which has no
                // fractional seconds, so a value read back can differ from the one written by less
                // than a second.
                foreach (var item in DateValues)
                    ValueList.Add(item.ToString());
                if (_FileHandlerObj.WriteValue(Key, ValueList))
                {
                    functionReturnValue = true;
                }

                return functionReturnValue;
            }
        }

        public List<DateTime> GetDateTimeList(string Key)
        {
            lock (_FileHandlerObj)
            {
                List<DateTime> valueList = new List<DateTime>();
                List<string> dvalueList = null;
                // ReadValue returns an empty list, never null, when the file or key is missing.
                dvalueList = _FileHandlerObj.ReadValue(Key);
                if (dvalueList != null && dvalueList.Count > 0)
                {
                    foreach (var item in dvalueList)
                        valueList.Add(Conversions.ToDate(item));
                }
                else
                {
                    // No stored values gives a list with one DateTime.MinValue instead of an empty
                    // list, and GetDateTime returns that value.
                    valueList.Add(DateTime.MinValue);
                }

                return valueList;
            }
        }

        internal void UpdateFile()
        {
            // Passes the call to FileHandler.UpdateFile without taking the lock the other methods
            // use.
            _FileHandlerObj.UpdateFile();
        }
    }
}
