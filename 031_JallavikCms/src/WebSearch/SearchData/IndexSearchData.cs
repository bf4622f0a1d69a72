/*
 * Declares the enumerations that describe search criteria: the area searched, the data type and
 * range comparison of an XML field, metadata and taxonomy operators, and how index clauses are
 * joined. MakeIndexSearchText reads XMLDataType, XMLSearchRangeType and IndexSearchType.
 */
using System;
using System.Xml.Serialization;

namespace Jallavik.Cms.WebSearch.SearchData
{
	public enum SearchForType
	{
		Content = 0,
		Map = 1,
		Taxonomy = 2,
		User = 3,
		Tags = 4,
		ECom = 5,
		PageBuilder = 6
	}

    public enum XMLDataType
    {
        Boolean,
        Date,
        Multiselection,
        Number,
        Selection,
        String
    }

    public enum XMLSearchRangeType
    {
        GreaterThan,
        LessThan,
        EqualTo,
        Between,
        ExactPhrase,
        Contains,
        True,              
        False
    }
    public enum MetaOperator
    {
        and,
        or,
        andnot
    }
    public enum MetaComparer
    {
        equalTo,
        notEqualTo,
        greaterThan,
        lessThan,
        greaterThanEqual,
        lessThanEqual,
        range
    }
    public enum TaxCategoryOperator
    {
        or,
        and     
    }
    public enum TaxonomyOperator
    {
        and,
        or,
        not
    }
    /// <summary>
    /// MakeIndexSearchText joins clauses with " or " only for or; any other value joins them with "
    /// and ".
    /// </summary>
    public enum IndexSearchType
    {
        and,
        or
    }
}
