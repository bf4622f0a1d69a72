using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search.Expressions
{
    /// <summary>
    /// Represents a specified phrase test.
    /// </summary>
    /// <example>
    /// <code language="csharp">
    /// <![CDATA[
    /// ISearchQuery query = provider.CreateQuery("product");
    /// ISearchCriteria criteria = query.CreateCriteria();
    /// ContainsExpression containsExpression = new ContainsExpression("Jallavik is a Web Content Management and Collaboration System.", WordForms.Inflected);
    /// criteria.Add(containsExpression);
    /// SearchResponse results = criteria.Execute();
    /// ]]>
    /// </code>
    /// <code language="vbnet">
    /// <![CDATA[
    /// Criteria = Query.CreateCriteria()
    /// 
    /// Dim containsExpression As New ContainsExpression("Jallavik is a Web Content Management and Collaboration System.", WordForms.Inflected)
    /// Criteria.Add(containsExpression)
    /// results = Criteria.Execute()
    /// ]]>
    /// </code>
    /// </example>
    [Serializable]
    [DataContract]
    public class ContainsExpression : Expression
    {	
    	/// <summary>
    	/// The parameterless constructor leaves Property and Phrase null and Forms at the enum's
    	/// default.
    	/// </summary>
    	public ContainsExpression()
		{
		}

        /// <summary>
        /// Initializes a new instance of the <see cref="ContainsExpression"/> class.
        /// </summary>
        /// <param name="phrase">A string specifying the text to search for.</param>
        public ContainsExpression(String phrase)
            : this((StringPropertyExpression)null, phrase) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="ContainsExpression"/> class.
        /// </summary>
        /// <param name="property">A search property reference.</param>
        /// <param name="phrase">A string specifying the text to search for.</param>
        public ContainsExpression(StringPropertyExpression property, String phrase)
            : this(property, phrase, WordForms.Exact) { }

        public ContainsExpression(StringPropertyExpression property, StringValueExpression phrase)
        {
            this.Property = property;
            this.Phrase = phrase;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ContainsExpression"/> class.
        /// </summary>
        /// <param name="property">A search property reference.</param>
        /// <param name="phrase">A string specifying the text to search for.</param>
        /// <example>
        /// <code language="vbnet">
        /// <![CDATA[
        /// Criteria = Query.CreateCriteria()
        /// 
        /// Dim titleProp = library.GetPropertyByName("Title");
        /// Dim releaseDateProp = library.GetPropertyByName("ReleaseDate");
        /// 
        /// Dim titleFormQuery As New ContainsExpression(titleProp, "start office", WordForms.Inflected)
        /// Dim releaseDateQuery As New EqualsExpression(releaseDateProp, DateTime.Parse("1/1/2007"))
        /// Dim NewReleasesQuery As New AndExpression(titleFormQuery, releaseDateQuery)
        /// 
        /// Criteria.Add(NewReleasesQuery)
        /// 
        /// results = Criteria.Execute()
        /// ]]>
        /// </code>
        /// <code language="csharp">
        /// <![CDATA[
        /// Criteria = Query.CreateCriteria();
        /// 
        /// PropertyExpression titleProp = library.GetPropertyByName("Title");
        /// PropertyExpression releaseDateProp = library.GetPropertyByName("ReleaseDate");
        /// 
        /// ContainsExpression titleFormQuery = new ContainsExpression(titleProp, "start office", WordForms.Inflected);
        /// EqualsExpression releaseDateQuery = new EqualsExpression(releaseDateProp, DateTime.Parse("1/1/2007"));
        /// AndExpression newReleasesQuery = new AndExpression(titleFormQuery, releaseDateQuery);
        /// 
        /// Criteria.Add(newReleasesQuery);
        /// 
        /// results = Criteria.Execute();
        /// ]]>
        /// </code>
        /// </example>
        public ContainsExpression(StringPropertyExpression property, String phrase, WordForms forms)
        {
            // String phrases given with word forms are wrapped as quoted values, so the text is
            // matched as a phrase, unlike the multi-value string overload below.
            this.Phrase = new QuotedStringValueExpression(phrase);
            this.Property = property;
            this.Forms = forms;
        }

        /// <summary>
        /// A null property means the phrase is searched without a property restriction; the cast
        /// chooses this string overload.
        /// </summary>
        public ContainsExpression(String phrase, WordForms forms)
			: this((StringPropertyExpression)null, phrase, forms)
		{
        }

        /// <summary>
        /// Multi-value string values are stored as plain, unquoted StringValueExpression, and Forms
        /// stays at its default.
        /// </summary>
        public ContainsExpression(StringMultiValuePropertyExpression property, String value)
        {
            this.Property = property;
            this.Phrase = new StringValueExpression(value);
        }

        public ContainsExpression(IntegerMultiValuePropertyExpression property, Int64 value)
        {
            this.Property = property;
            this.Phrase = new IntegerValueExpression(value);
        }

        public ContainsExpression(DateMultiValuePropertyExpression property, DateTime value)
        {
            this.Property = property;
            this.Phrase = new DateValueExpression(value);
        }

        public ContainsExpression(DecimalMultiValuePropertyExpression property, double value)
        {
            this.Property = property;
            this.Phrase = new DecimalValueExpression(value);
        }

        public ContainsExpression(BooleanMultiValuePropertyExpression property, bool value)
        {
            this.Property = property;
            this.Phrase = new BooleanValueExpression(value);
        }

        /// <summary>
        /// The general form accepts any property and value expression without checking them and
        /// defaults to exact word forms.
        /// </summary>
        public ContainsExpression(PropertyExpression property, Expression value)
            : this(property, value, WordForms.Exact)
        { }

        /// <summary>
        /// Callers of this overload are responsible for the property and value matching in type.
        /// </summary>
        public ContainsExpression(PropertyExpression property, Expression value, WordForms forms)
        {
            this.Property = property;
            this.Phrase = value;
            this.Forms = forms;
        }

        /// <summary>
        /// Gets the phrase.
        /// </summary>
        /// <value>The phrase.</value>
        [DataMember]
        public Expression Phrase { get; protected set; }

        /// <summary>
        /// Gets the property.
        /// </summary>
        /// <value>The property.</value>
        [DataMember]
        public PropertyExpression Property { get; protected set; }

        /// <summary>
        /// Gets the form.
        /// </summary>
        /// <value>The forms.</value>
        [DataMember]
        public WordForms Forms { get; protected set; }

        /// <summary>
        /// Accepts the specified visitor.
        /// </summary>
        /// <param name="visitor">The visitor.</param>
        public override void Accept(ExpressionVisitor visitor)
        {
            visitor.Visit(this);
        }
    }
}
