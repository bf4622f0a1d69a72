/*
 * Defines a metadata filter that pairs a type, identified by both its id and its name, with an
 * operator and a string value.
 */
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Framework.UI
{
    //IContentMetadataFilter interface
    #region IContentMetadataFilter
    public interface IContentMetadataFilter
    {
        CriteriaFilterOperator Operator { get; set; }
        
        long TypeId { get; set; }
        
        string TypeName { get; set; }
        
        string Value { get; set; }
    }
    #endregion
}
