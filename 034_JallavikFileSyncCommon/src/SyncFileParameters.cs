/*
 * Data-contract sync parameters for template files, adding an array of local file paths to the
 * general sync parameters; GetNewBaseInstance delegates to the merge helper to build the common
 * base object.
 */
using Jallavik.Cms.Common;
using System;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
    [DataContract]
    [Obsolete("Use TemplateFileSyncEnvelope instead.", false)]
    public class SyncFileParameters : SyncParameters
    {
        [DataMember]
        public string[] LocalFilePath { get; set; }

        // FROM ISyncCommonParams
        //
        public override SyncCommonParams GetNewBaseInstance()
        {
            return BaseOrChildObjectMergeHelper<SyncFileParameters, SyncCommonParams>.CreateNewBaseObject(this);
        }
    }
}
