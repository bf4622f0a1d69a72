namespace Jallavik.Cms.Framework.UI.Controls
{
    using System.ComponentModel;

    /// <summary>
    /// Design-time choices for FormControl.DynamicParameter: the default (no query-string parameter)
    /// or the query-string parameter "id"; any other name may be typed.
    /// </summary>
    internal class FormDynamicParameterConverter : StringConverter
    {
        public override bool GetStandardValuesSupported(ITypeDescriptorContext context)
        {
            return true;
        }

        public override bool GetStandardValuesExclusive(ITypeDescriptorContext context)
        {
            return false;
        }

        public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            return new StandardValuesCollection(new[] { "None - Use Default", "id" });
        }
    }
}
