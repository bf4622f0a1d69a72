/*
 * Identifies one localizable CMS object by type and id, plus the languages it applies to. It can
 * also carry a per-language translation flag map and links to items it references or is referenced
 * by. Two nested comparers define equality: items match on id and type, and references match on
 * type name and item.
 */
using Microsoft.Practices.EnterpriseLibrary.Validation.Validators;
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Localization
{
    [Serializable]
    public class LocalizableItem
    {
        #region Constructor(s)

        /// <summary>
        /// The three constructors all end here. Only this one lets the caller choose Recursive; the
        /// shorter ones always pass true.
        /// </summary>
        public LocalizableItem(LocalizableCmsObjectType localizableType, bool recursive, long id, List<int> languageIds)
        {
            LocalizableType = localizableType;
            Recursive = recursive;
            Id = id;
            LanguageIds = languageIds;
        }

        /// <summary>
        /// Recursive is set to true.
        /// </summary>
        public LocalizableItem(LocalizableCmsObjectType localizableType, long id, List<int> languageIds)
            : this(localizableType, true, id, languageIds) { }

        /// <summary>
        /// Recursive is set to true and LanguageIds to null, so callers must treat a null language
        /// list as a valid state.
        /// </summary>
        public LocalizableItem(LocalizableCmsObjectType localizableType, long id)
            : this(localizableType, true, id, null) { }

        #endregion

        #region Public Properties

        /// <summary>
        /// The identity properties have private setters and are fixed after construction. The
        /// reference and translation-flag properties below stay public and settable.
        /// </summary>
        public LocalizableCmsObjectType LocalizableType { get; private set; }
        public bool Recursive { get; private set; }
        public long Id { get; private set; }
        public List<int> LanguageIds { get; private set; }
        public Dictionary<int, bool> NeedsTranslation { get; set; }
        public List<LocalizableItem> References { get; set; }
        public List<ReferenceType> ReferencedBy { get; set; }

        #endregion

        #region Methods

        /// <summary>
        /// Creates the ReferencedBy list on first use, then appends a new reference. No duplicate
        /// check is made, so adding the same item and type name twice gives two entries.
        /// </summary>
        public void AddReferencedBy(LocalizableItem item, string referenceTypeName)
        {
            if (ReferencedBy == null)
                ReferencedBy = new List<ReferenceType>();

            ReferencedBy.Add(new ReferenceType(item, referenceTypeName));
        }

        /// <summary>
        /// A null argument is ignored and leaves ReferencedBy as it was, possibly still null.
        /// Otherwise every entry is appended, including any already present.
        /// </summary>
        public void AddReferencedBy(List<ReferenceType> referencedBy)
        {
            if (referencedBy != null)
            {
                if (ReferencedBy == null)
                    ReferencedBy = new List<ReferenceType>();
                ReferencedBy.AddRange(referencedBy);
            }
        }

        #endregion

        #region ReferenceType

        /// <summary>
        /// Pairs a referencing item with the name of the reference type.
        /// </summary>
        public class ReferenceType
        {
            public ReferenceType(LocalizableItem item, string typeName)
            {
                Item = item;
                TypeName = typeName;
            }

            [NotNullValidator]
            public LocalizableItem Item { get; private set; }
            [NotNullValidator]
            public string TypeName { get; private set; }

            /// <summary>
            /// Type names match ignoring case, so "Link" and "link" match if their items are also
            /// equal by id and type.
            /// </summary>
            public class EqualityComparer : IEqualityComparer<LocalizableItem.ReferenceType>
            {
                public bool Equals(ReferenceType x, ReferenceType y)
                {
                    if (ReferenceEquals(x, y))
                        return true;

                    if (x == null || y == null)
                        return false;

                    return string.Equals(x.TypeName, y.TypeName, StringComparison.OrdinalIgnoreCase) && new LocalizableItem.EqualityComparer().Equals(x.Item, y.Item);
                }

                public int GetHashCode(ReferenceType obj)
                {
                    if (obj == null)
                        return 0;

                    // The type name is lowercased before hashing, so names that differ only in
                    // case give the same hash, in line with the case-insensitive Equals.
                    LocalizableItem.EqualityComparer equalityComparer = new LocalizableItem.EqualityComparer();

                    return obj.TypeName.ToLower().GetHashCode() + equalityComparer.GetHashCode(obj.Item);
                }
            }
        }

        #endregion

        #region EqualityComparer

        /// <summary>
        /// Equality ignores Recursive, LanguageIds and the reference lists; only Id and
        /// LocalizableType count.
        /// </summary>
        public class EqualityComparer : IEqualityComparer<LocalizableItem>
        {
            public bool Equals(LocalizableItem x, LocalizableItem y)
            {
                if (ReferenceEquals(x, y))
                    return true;

                if (x == null || y == null)
                    return false;

                return (x.Id == y.Id) && (x.LocalizableType == y.LocalizableType);
            }

            public int GetHashCode(LocalizableItem obj)
            {
                if (obj == null)
                    return 0;

                // Adds the two hashes together. For instance, id 5 and type A give the same hash
                // as id 5 and type B only if the type hashes match; Equals still separates them.
                return obj.Id.GetHashCode() + obj.LocalizableType.GetHashCode();
            }
        }

        #endregion
    }
}
