using System.Data.SqlClient;

using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using EkEnumeration = Jallavik.Cms.Common.EkEnumeration;

namespace Jallavik.Cms.Settings.UrlAliasing
{
    /// <summary>
    /// Not a service contract, so it is only called in process. The mode says which create, read,
    /// update or delete check applies to the pair of aliases.
    /// </summary>
    public interface IAliasDataValidator
    {
        /// <summary>
        /// Given the old AliasData and an AliasData with changes returns
        /// a validated AliasData - A data object that should represents
        /// what could be persisted
        /// </summary>
        /// <param name="oldAlias">AliasData object before modification</param>
        /// <param name="newAlias">AliasData object with the potential modifications</param>
        /// <param name="mode">A CRUDMode that represents the intended modication</param>
        AliasData validate(AliasData oldAlias, AliasData newAlias, EkEnumeration.CRUDMode mode);
    }
}
