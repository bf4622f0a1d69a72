/*
 * Supplies a one-entry list of standard values, a single placeholder path string, for properties
 * edited with this converter.
 */
using System.ComponentModel;

namespace Jallavik.Cms.Controls
{
	internal class XsltSocialBarTypeConverter : DynamicParameterTypeConverter
	{
		public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
		{
			string[] paths = { "(Path To Custom Xslt)" };
			return new TypeConverter.StandardValuesCollection(paths);
		}
	}
}
