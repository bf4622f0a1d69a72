namespace Jallavik.Cms.Controls
{
	using System.ComponentModel;

	/// <summary>
	/// About: DynamicCollectionTypeConverter
	/// Creates a dropdown to be used for dynamic collection parameters.
	/// 
	/// Purpose: Allows rendering an HTML dropdown for collection-related properties in the
	/// HTML editor control's property inspector.
	/// </summary>
	/// <seealso cref="">
	/// No Seealso.
	/// </seealso>
	/// <exception >
	/// No Exceptions.
	/// </exception>
	internal class DynamicCollectionTypeConverter : DynamicParameterTypeConverter
	{
		public override StandardValuesCollection GetStandardValues (ITypeDescriptorContext context)
		{
			// Standard values for the property dropdown. The empty first entry lets the property
			// be left blank; "coll_id" is offered as a parameter name.
			return new StandardValuesCollection(new string[] {"", "None - Use Default", "coll_id"});
		}
	}
}
