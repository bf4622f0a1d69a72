/*
 * A serializable List of TaxonomyData that adds no members of its own.
 */
namespace Jallavik.Cms
{
    using System;
    using System.Collections.Generic;

    [Serializable()]
    public class TaxonomyDataCollection : List<TaxonomyData>
    {

    }
}
