namespace Jallavik.Cms.Controls
{
	using System.ComponentModel;

	/// <summary>
	/// About: XsltTypeConverter
	/// Creates a list that allows the user to select from Jallavik's built in XSLTs
	/// </summary>
	/// <exception >
	/// No Exceptions.
	/// </exception>
	internal class XsltTypeConverter : DynamicParameterTypeConverter
	{
		public override StandardValuesCollection GetStandardValues (ITypeDescriptorContext context)
		{
            // The first entry turns off XSLT rendering, and the last is a placeholder the user
            // replaces with a file path.
            return new StandardValuesCollection(new string[] { "None - Databind Only", "ecmNavigation", "ecmTeaser", "ecmUnOrderedList", "(Path To Custom Xslt)" });
        }
    }
}
