/*
 * Envelope pairing a SyncProfileActions with a list of TaxonomySyncCriteria on top of
 * BaseSyncEnvelope; both constructors and AddCriteria call Initialize before the list is used.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Xml.Serialization;

namespace Jallavik.FileSync.Common
{
    [DataContract]
    [Serializable]
    public class TaxonomySyncEnvelope : BaseSyncEnvelope<TaxonomySyncCriteria>, ICloneable
    {
        public TaxonomySyncEnvelope()
        {
            this.Initialize();
        }

        public TaxonomySyncEnvelope(SyncProfileActions profile, List<TaxonomySyncCriteria> criteria)
        {
            this.SyncProfile = profile;
            // The caller's list is stored by reference; Initialize afterwards replaces a null list
            // with an empty one.
            this.CriteriaList = criteria;

            this.Initialize();
        }

        public void AddCriteria(long? taxonomyId, int? taxonomyLanguage)
        {
            // Initialize runs on every add, so a list set to null after construction is set up
            // again before Add is called on it.
            this.Initialize();
            _criteriaList.Add(TaxonomySyncCriteria.CreateInstance(taxonomyId, taxonomyLanguage));
        }

        #region ICloneable Members

        public object Clone()
        {
            // Shallow copy: the clone shares the same profile and criteria list, so AddCriteria on
            // either one shows in both.
            return this.MemberwiseClone();
        }

        #endregion
    }
}
