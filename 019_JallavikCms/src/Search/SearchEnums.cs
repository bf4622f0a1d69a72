using System;
using System.Runtime.Serialization;
using System.Linq;

namespace Jallavik.Cms.Search
{
	/// <summary>
	/// Contains values to be used to map enum objects. Descriptions are configured in the resxs corresponding to this file, either by Content or by Refinement, minus hasHtml.
	/// </summary>
	public enum IntegratedSearchMappingProperty
	{
		/// <summary>
		/// Id on the Content or Refinement table.
		/// </summary>
		Id,

		/// <summary>
		/// The starting address for the site on Refinement.
		/// </summary>
		StartAddress,

		/// <summary>
		/// The virtual directory for the refinement.
		/// </summary>
		VirtualDirectory,
	}

	/// <summary>
	/// How Search should run a keyword-only (non-advanced) query.
	/// </summary>
	[Serializable]
	[DataContract]
	public enum KeywordMode
	{
		/// <summary>
		/// Process an implicit "AND" (+) operator between terms.
		/// </summary>
		[EnumMember]
		ImplicitAnd = 0,
		/// <summary>
		/// Process an implicit "OR" (|) operator between terms
		/// </summary>
		[EnumMember]
		ImplicitOr = 1,
		/// <summary>
		/// The names the providers use: every term must match (And, AllKeywords, MatchAllWords; a
		/// plain keyword, Normal or Include, is one of them; FreeText, the words as a user typed
		/// them, which the WebSearch converter sends), or any term (Or).
		/// </summary>
		And = ImplicitAnd,
		AllKeywords = ImplicitAnd,
		MatchAllWords = ImplicitAnd,
		Normal = ImplicitAnd,
		Include = ImplicitAnd,
		FreeText = ImplicitAnd,
		Or = ImplicitOr,
		/// <summary>
		/// A keyword with a trailing wildcard (WebSearch's author search): the terms as given, the
		/// wildcard kept in them.
		/// </summary>
		SearchStartsWith = ImplicitAnd,
	}

	/// <summary>
	/// Values to be used to specify whether to query for results in ascending or descending order.
	/// </summary>
	public enum OrderDirection
	{
		/// <summary>
		/// Return the results in ascending order (for example, from A-Z).
		/// </summary>
		Ascending = 0,
		/// <summary>
		/// Return the results in descending order (for   example, from Z-A).
		/// </summary>
		Descending = 1,
	}

	/// <summary>
	/// Category of content properties.
	/// </summary>
	[Serializable]
	[DataContract]
	public enum PropertyCategory
	{
		/// <summary>
		/// Custom metadata.
		/// </summary>
		[EnumMember]
		Custom = 0,

		/// <summary>
		/// User defined metadata.
		/// </summary>
		[EnumMember]
		Metadata = 1,

		/// <summary>
		/// SmartForm metadata.
		/// </summary>
		[EnumMember]
		SmartForm = 2,

		/// <summary>
		/// Built-in meta data.
		/// </summary>
		[EnumMember]
		Core = 3,

		/// <summary>
		/// This metadata has no category.
		/// </summary>
		[EnumMember]
		None = 4,

		/// <summary>
		/// The names the index providers use. Solr: Content (c), Metadata (m), SmartForms (s), Core (b)
		/// and Score (no prefix); SharePoint: CrawledProperty, ManagedProperty, MappedProperty,
		/// RefinableProperty and Unspecified, with the same letters; ContentMetadata is the SmartForm
		/// data of content.
		/// </summary>
		Content = Custom,
		CrawledProperty = Custom,
		ManagedProperty = Metadata,
		SmartForms = SmartForm,
		ContentMetadata = SmartForm,
		MappedProperty = SmartForm,
		RefinableProperty = Core,
		Score = None,
		Unspecified = None,

		/// <summary>
		/// Taxonomy data.
		/// </summary>
		Taxonomy = 5,

		/// <summary>
		/// User defined metadata that holds a single value.
		/// </summary>
		MetadataSingleValue = 6
	}

	/// <summary>
	/// Data types of content properties.
	/// </summary>
	[DataContract]
	public enum PropertyType
	{
		/// <summary>
		/// Undefined type of property.
		/// </summary>
		[EnumMember]
		None = 0,

		/// <summary>
		/// Property consists of string value.
		/// </summary>
		[EnumMember]
		Text = 1,

		/// <summary>
		/// Property consists of integer value.
		/// </summary>
		[EnumMember]
		Integer = 2,

		/// <summary>
		/// Property consists of decimal value.
		/// </summary>
		[EnumMember]
		Decimal = 3,

		/// <summary>
		/// Property contains date and time value.
		/// </summary>
		[EnumMember]
		DateTime = 4,

		/// <summary>
		/// Property contains boolean value.
		/// </summary>
		[EnumMember]
		Boolean = 5,

		/// <summary>
		/// The names the index providers use (Solr: String, Unknown; SharePoint: TextValue, Int,
		/// Float, Unspecified).
		/// </summary>
		String = Text,
		TextValue = Text,
		Int = Integer,
		Float = Decimal,
		Unknown = None,
		Unspecified = None,
	}

	/// <summary>
	/// How to sort GetCompletions() results by using the QueryCompletionSortOrder enumeration.
	/// </summary>
	public enum QueryCompletionSortOrder
	{
		/// <summary>
		/// Query suggestions are sorted by the query text
		/// </summary>
		Text = 0,
		/// <summary>
		/// Query suggestions are sorted by their popularity
		/// </summary>
		Popular = 1,
		/// <summary>
		/// Query suggestions are sorted as the index holds them, by their text
		/// </summary>
		Index = Text,
	}

	/// <summary>
	/// Order in which refinements are returned: by frequency, by count or by label. The type is
	/// internal, so code outside this assembly cannot name it, yet it still carries DataContract,
	/// which lets it travel inside data contracts exchanged by the services. Because every member
	/// is marked EnumMember, the data contract serializer writes each value by its member name, not
	/// by its number. Renaming a member therefore changes the wire format, and both the client and
	/// the server must be updated together. The numbers are set explicitly, starting from zero, so
	/// Frequency is the default value of an unset field. Keep these numbers fixed when adding
	/// members: any code that stores or compares the numeric value depends on them. A value with no
	/// matching member cannot be serialized by the data contract serializer.
	/// </summary>
	[DataContract]
	internal enum RefinementOrder
	{
		/// <summary>
		/// Order by the frequency.
		/// </summary>
		[EnumMember]
		Frequency = 0,

		/// <summary>
		/// Order by the count.
		/// </summary>		
		[EnumMember]
		Count = 1,

		/// <summary>
		/// Order by the label.
		/// </summary>
		[EnumMember]
		Label = 2,
	}

	/// <summary>
	/// How to use a mixture of required, requested and excluded terms
	/// </summary>
	[DataContract]
	public enum SimilarityQueryType
	{
		/// <summary>
		/// The Similar search result should contain this keyword but the direct results will not be affected.
		/// </summary>
		[EnumMember]
		Include = 1,
		/// <summary>
		/// The Similar search results to contain this keyword (AND based)
		/// </summary>
		[EnumMember]
		Require = 2,
		/// <summary>
		/// The Similar search result set should not contain this term
		/// </summary>
		[EnumMember]
		Exclude = 4,
		/// <summary>
		/// The names of the similarity providers: only the similarity vector (Require), the vector
		/// with the query (Include), or the query alone (Exclude).
		/// </summary>
		VectorOnly = Require,
		VectorAndQuery = Include,
		QueryOnly = Exclude,
	}
}
