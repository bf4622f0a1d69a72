/*
 * Offers a fixed list of three standard values for a parameter, ending with placeholder text for a
 * custom template path.
 */
using System;
using System.ComponentModel;

namespace Jallavik.Cms.Controls
{
    class AllowAvatarUploadTypeConverter : DynamicParameterTypeConverter
    {
        public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            // Builds a new collection on each call, keeping the entries in display order.
            return new TypeConverter.StandardValuesCollection(
                new String[]
                    {
                        "Active",
                        "Disable",
                        "(Path To Custom Template)"
                    }
                );
        }
    }
}
