/*
 * Defines how to load a paged, ordered list filtered by ICriteriaFilter entries whose Field uses
 * the same TProperty type as the orderBy argument.
 */
using System.Collections.Generic;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Framework.UI
{
    #region ICriteria interface
    //ICriteria interface
    #region ICriteria
    public interface ICriteria<TProperty>
    {
        void LoadList(List<ICriteriaFilter<TProperty>> filters, PagingInfo paging, TProperty orderBy, EkEnumeration.OrderByDirection orderDirection);        
    }
    #endregion
    #endregion
}
