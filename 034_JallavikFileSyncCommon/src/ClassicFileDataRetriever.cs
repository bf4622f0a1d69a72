/*
 * Holds a file's metadata as a FileData for classic (non-hash) sync and serializes it through the
 * base class's GetObjectData helper. InitializeFileData builds the FileData from the given times
 * and size plus the base class's _attributes. IsDirectory and GetObjectData read that FileData, so
 * it must exist before either is used. ComputeEssentialSyncData has no work in this mode.
 */
using System;
using System.Net;
using System.Runtime.Serialization;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;
using Microsoft.Practices.Unity.InterceptionExtension;
using Microsoft.Synchronization.Files;


namespace Jallavik.FileSync.Common
{
    [Serializable]
    public class ClassicFileDataRetriever : BaseFileDataRetriever, IFileDataRetriever, ISerializable
    {
        private FileData _fileData;

        /// <summary>
        /// Deserialization constructor: the base class restores every stored value, because
        /// GetObjectData below adds no keys of its own.
        /// </summary>
        public ClassicFileDataRetriever(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }

        public ClassicFileDataRetriever()
            : base()
        {
        }

        protected override void InitializeFileData(string relativePath, DateTime creationTime, DateTime lastAccessTime, DateTime lastWriteTime, long size)
        {
            // If FileData's constructor throws, the exception is printed and handed to the "Log
            // Policy" exception policy and is not rethrown here. _fileData then keeps its earlier
            // value, which is null on a new object.
            try
            {
                this._fileData = new FileData(relativePath, this._attributes, creationTime, lastAccessTime, lastWriteTime, size);
            }
            catch (Exception e)
            {
                ConsoleWriter.WriteLine(e);
                ExceptionPolicy.HandleException(e, "Log Policy");
            }
        }

        public override void ComputeEssentialSyncData()
        {
            //not required here
        }


        #region Property Overrides

        public FileData FileData
        {
            get { return this._fileData; }
            set { this._fileData = value; }
        }

        public override bool IsDirectory
        {
            get { return this.FileData.IsDirectory; }
        }

        #endregion Property Overrides


        // ** serialization code **

        #region ISerializable Members

        public void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // Passes the FileData fields and this machine's host name to the base helper, which
            // fills info. FileData must be non-null.
            GetObjectData(info, context, (int)this.FileData.Attributes, this.FileData.CreationTime, this.FileData.IsDirectory, this.FileData.LastAccessTime, this.FileData.LastWriteTime, this.FileData.Name, this.FileData.RelativePath, this.FileData.Size, Dns.GetHostName());
        }

        #endregion ISerializable Members
    }
}
