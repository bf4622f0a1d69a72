/*
 * Serializable pair of taxonomy id and language, built from nullable inputs by CreateInstance and
 * shown by ToString.
 */
using System;
using System.Runtime.Serialization;
using System.Xml.Serialization;

namespace Jallavik.FileSync.Common
{
    [DataContract]
    [Serializable]
    public class TaxonomySyncCriteria
    {
        public TaxonomySyncCriteria()
        {
        }

        [DataMember]
        public long TaxonomyId { get; set; }

        [DataMember]
        public int TaxonomyLanguage { get; set; }

        #region Factories
        public static TaxonomySyncCriteria CreateInstance(long? taxonomyId, int? taxonomyLanguage)
        {
            TaxonomySyncCriteria reference = new TaxonomySyncCriteria();

            // Null inputs leave the property at its default 0, so CreateInstance(null, 3) gives id
            // 0 and language 3.
            if (taxonomyId != null)
            {
                reference.TaxonomyId = (long)taxonomyId;
            }

            if (taxonomyLanguage != null)
            {
                reference.TaxonomyLanguage = (int)taxonomyLanguage;
            }

            return reference;
        }
        #endregion

        public override string ToString()
        {
            // Formats as bracketed id and language, e.g. id 12 with language 3 gives [12, 3].
            return string.Format("[{0}, {1}]", TaxonomyId, TaxonomyLanguage);
        }
    }
}
