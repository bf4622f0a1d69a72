/*
 * A serializable data-contract record describing one file or directory: its relative path,
 * attributes, creation, access and write times, and size. The constructor sets all of these.
 * IsDirectory and Name are worked out from the attributes and the path each time they are read, so
 * values given to their setters do not change what their getters return.
 */
using System;
using System.IO;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common.FileEvents
{
	[Serializable]
    [DataContract]
	public class FileDataInfo
	{

        private FileAttributes _attributes;
        private DateTime _creationTime;
        private DateTime _lastAccessTime;
        private DateTime _lastWriteTime;
        private string _relativePath;
        private long _size;
        /// <summary>
        /// Written by the IsDirectory setter, but the getter overwrites it from _attributes before
        /// returning it.
        /// </summary>
        private bool _isDirectory;
        private string _fileName;

		/// <summary>
		/// The directory flag is not a parameter; IsDirectory derives it from attributes.
		/// </summary>
		public FileDataInfo(string relativePath, FileAttributes attributes, DateTime creationTime, DateTime lastAccessTime, DateTime lastWriteTime, long fileSize)
		{
		    _relativePath = relativePath;
			_attributes = attributes;
			_creationTime = creationTime;
			_lastAccessTime = lastAccessTime;
            _lastWriteTime = lastWriteTime;
            _size = fileSize;
		}

        [DataMember]
        public FileAttributes Attributes
        {
            get { return _attributes; }
            set { _attributes = value; }
        }

        [DataMember]
        public DateTime CreationTime
        {
            get { return _creationTime; }
            set { _creationTime = value; }
        }

        [DataMember]
        public bool IsDirectory
        {
            get
            {
                // Tests a single flag: Directory|ReadOnly gives true, while Archive alone gives
                // false.
                _isDirectory = (_attributes & FileAttributes.Directory) == FileAttributes.Directory;
                return _isDirectory;
            }
            set { _isDirectory = value; }
        }

        [DataMember]
        public DateTime LastAccessTime
        {
            get { return _lastAccessTime; }
            set { _lastAccessTime = value; }
        }

        [DataMember]
        public DateTime LastWriteTime
        {
            get { return _lastWriteTime; }
            set { _lastWriteTime = value; }
        }

        [DataMember]
        public string Name
        {
            // Takes the text after the last separator, so "docs\a.txt" gives "a.txt"; a path
            // ending in a separator gives "" and a null path gives null.
            get { return Path.GetFileName(_relativePath); }
            // The value goes to _fileName, which the getter ignores.
            set { _fileName = value; }
        }

        [DataMember]
        public string RelativePath
        {
            get { return _relativePath; }
            set { _relativePath = value; }
        }

        [DataMember]
        public long Size
        {
            get { return _size; }
            set { _size = value; }
        }
	}
}
