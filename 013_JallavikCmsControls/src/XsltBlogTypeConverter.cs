using System;
using System.ComponentModel;

namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// Xslt Blog Type Converter
    /// </summary>
    /// <seealso cref="Jallavik.Cms.Controls.DynamicParameterTypeConverter" />
    internal class XsltBlogTypeConverter : DynamicParameterTypeConverter
    {
        /// <summary>
        /// Gets the standard values.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <returns>StandardValuesCollection.</returns>
        public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            // Offers three fixed choices in this order: data binding only, the built-in "ecmBlog"
            // stylesheet, or a placeholder for a custom stylesheet path. The context argument is
            // ignored, so every caller sees the same list.
            return new TypeConverter.StandardValuesCollection(
            new[]
                {
                    "None - Databind Only",
                    "ecmBlog",
                    "(Path To Custom Xslt)",
                });
        }
    }
}
