/*
 * Serializable criteria holding a list of nullable package ids, either empty from the constructor
 * or wrapping a caller's list through CreateInstance.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Xml.Serialization;

namespace Jallavik.FileSync.Common
{
    [DataContract]
    [Serializable]
    public class PackageDefnSyncCriteria
    {
        public PackageDefnSyncCriteria()
        {
            this.PackageIds = new List<Guid?>();
        }
       
        #region Factories
        public static PackageDefnSyncCriteria CreateInstance(List<Guid?> packageIds)
        {
            // The given list is stored by reference, not copied, so later changes by the caller
            // show here; a null argument leaves PackageIds null.
            PackageDefnSyncCriteria criteria = new PackageDefnSyncCriteria()
            {
                PackageIds = packageIds,
            };
            return criteria;
        }
        #endregion
        

        [DataMember]
        public List<Guid?> PackageIds { get; set; }
    }
}
