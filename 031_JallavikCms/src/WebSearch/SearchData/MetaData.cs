namespace Jallavik.Cms.WebSearch.SearchData 
{
	/// <summary>
	/// This class represents a search against a particular meta tag name.
	/// </summary>
	public class MetaData
	{
		object _dataValue;
		object _dataValue2;
		string _metaName;
		MetaOperator _operator;
		MetaComparer _comparer;
		int _precedence;

		//Constructor
		public MetaData()
		{
			_dataValue = null;
			_dataValue2 = null;
			_metaName = "";
			_operator = MetaOperator.and;
			_comparer = MetaComparer.equalTo;
			_precedence = 0;
		}
		public MetaData(MetaData value)
		{
			_dataValue = value._dataValue;
			_dataValue2 = value._dataValue2;
			_metaName = value._metaName;
			_operator = value._operator;
			_comparer = value._comparer;
			_precedence = value._precedence;
		}

		/// <summary>
		/// This is the start of a data range for a meta names with a custom meta type..
		/// </summary>
		public object MetaDataValue
		{
			get{ return _dataValue;}
			set{_dataValue = value;}
		}
		/// <summary>
		/// This is the end of a data range for a meta names with a custom meta type of date.
		/// </summary>
		public object MetaDataValue2
		{
			get{ return _dataValue2;}
			set{_dataValue2 = value;}
		}
		/// <summary>
		/// This is the meta name to search.
		/// </summary>
		public string MetaName
		{
			get{ return _metaName;}
			set{_metaName = value;}
		}
		/// <summary>
		/// This is the operator used between the other filters.  If the meta operator is in the same grouping then we swap the 
		/// previous operator.
		/// </summary>
		public MetaOperator Operator
		{
			get{ return _operator;}
			set{_operator = value;}
		}
		/// <summary>
		/// This is the type of comparison to perform with the givin query data.  The comparison is done against lucene with a string.
		/// </summary>
		public MetaComparer DataComparer
		{
			get{ return _comparer;}
			set{_comparer = value;}
		}

		/// <summary>
		/// This is the predecent order for grouping used with the combined operators.  We want a certian grouping for the 
		/// display.  This is dynamically set by the order as a proper XML structure is indescriptive and complicated.  
		/// This must be set before assigning to the Metadata array.
		/// </summary>
		public int Precedence
		{
			get{ return _precedence;}
			set{_precedence = value;}
		}
	}
}
