/*
 * Carries the legacy load-balancing request as a serializable data contract and converts it into a
 * LoadBalancerParameters instance. GetNonObsoleteInstance builds a fresh SyncProfileActions
 * profile and hands it, with the legacy SyncParams, to LegacyObjectTranslator. It then converts
 * the scope filter when one is present and copies the flat flags and folder lists across, some
 * onto the new object and some onto its profile.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// The is now obsolete, please use LoadBalancerParameters instead
    /// </summary>
    [Obsolete("This class is only retained for legacy purposes. Use LoadBalancerParameters instead")]
    [Serializable]
    [DataContract]
    public class LoadBalanceParams
    {
        #region ObsoleteConversionMethods

        /// <summary>
        /// SyncParams must be non-null, because its ScopeFilter is read without a check. The direct
        /// assignments run after the translator call, so for every property they set, their value
        /// is the one the returned object holds.
        /// </summary>
        public LoadBalancerParameters GetNonObsoleteInstance()
        {
            LoadBalancerParameters lbp = new LoadBalancerParameters();
#pragma warning disable 0612
            lbp.Profile = new SyncProfileActions();

            LegacyObjectTranslator.Translate(SyncParams, (BasicSyncProfile)lbp.Profile);

            if(SyncParams.ScopeFilter != null)
            {
                // When ScopeFilter is null, the profile's filter keeps whatever construction and
                // translation left in it.
                lbp.Profile.ScopeFilter = SyncParams.ScopeFilter.CreateNonObsoleteInstance();
            }
            lbp.AllDocsReIndex = AllDocsReIndex;
            lbp.Profile.SyncDatabase = SyncDatabase;
            lbp.Profile.SyncTemplates = SyncTemplates;
            lbp.Profile.SyncWorkArea = SyncWorkarea;
            // The lists are assigned by reference, so this object and the new one share the same
            // List instances.
            lbp.CommonFolderIds = CommonFolderIds;
            lbp.CommonFolderPaths = CommonFolderPaths;
            lbp.ReIndexAll = ReIndexAll;
            lbp.SyncType = this.SyncType;
            lbp.Profile.IsLoadBalancedCall = IsLoadBalancedCall;
            lbp.Profile.RemoteServerName = RemoteServerName;
            lbp.IsLocalCall = IsLocalCall;
            lbp.Profile.SyncDirection = this.SyncDirection;
#pragma warning restore 0612
            return lbp;
        }
        #endregion

        #region Data members
        /// <summary>
        /// Every property in this region is a DataMember, so each is serialized under its own name
        /// and renaming one changes the contract.
        /// </summary>
        [DataMember]
        public SyncCommonParams SyncParams
        {
            get;
            set;
        }

        [DataMember]
        public bool AllDocsReIndex
        {
            get;
            set;
        }

        [DataMember]
        public bool SyncDatabase
        {
            get;
            set;
        }

        [DataMember]
        public bool SyncTemplates
        {
            get;
            set;
        }

        [DataMember]
        public bool SyncWorkarea
        {
            get;
            set;
        }

        [DataMember]
        public long FolderToSync
        {
            get;
            set;
        }

        [DataMember]
        public string FolderPath
        {
            get;
            set;
        }

        [DataMember]
        public List<long> CommonFolderIds
        {
            get;
            set;
        }

        [DataMember]
        public List<string> CommonFolderPaths
        {
            get;
            set;
        }

        [DataMember]
        public bool ReIndexAll
        {
            get;
            set;
        }

        [DataMember]
        public SyncType SyncType
        {
            get;
            set;
        }

        [DataMember]
        public bool IsLoadBalancedCall
        {
            get;
            set;
        }

        [DataMember]
        public string RemoteServerName
        {
            get;
            set;
        }

        [DataMember]
        public bool IsLocalCall
        {
            get;
            set;
        }

        [DataMember]
        public SyncDirection SyncDirection
        {
            get;
            set;
        }

        #endregion
    }
}
