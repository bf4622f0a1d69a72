namespace Jallavik.Cms.Controls
{
    using System.ComponentModel;

    /// <summary>
    /// The tags a control may wrap its output in (WrapTag): span first, div second (the controls
    /// fall back to the first); any other tag may be typed in.
    /// </summary>
    public class WrapTagTypeConverter : StringConverter
    {
        private static readonly string[] Tags = new string[] { "span", "div", "p", "ul", "ol", "li", "table", "(custom)" };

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
            return new StandardValuesCollection(Tags);
        }
    }
}
