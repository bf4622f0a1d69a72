/*
 * Supplies the design-time dropdown for the Recommendation control's Stylesheet property: the
 * stock Recommendation.css or an entry for a custom stylesheet path.
 */
using System.ComponentModel;

namespace Jallavik.Cms.Controls
{
    class RecommendationCssTypeConverter : DynamicParameterTypeConverter
    {
        public override System.ComponentModel.TypeConverter.StandardValuesCollection
            GetStandardValues(ITypeDescriptorContext context)
        {
            string[] cssOptions
                = new string[] { "Recommendation.css", "(Path To Custom CSS)" };
            return new System.ComponentModel.TypeConverter.StandardValuesCollection(cssOptions);
        }
    }
}
