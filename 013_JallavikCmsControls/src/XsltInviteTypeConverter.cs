/*
 * Gives designers three fixed choices for an invite XSLT setting, overriding only the standard
 * values of its base converter.
 */
namespace Jallavik.Cms.Controls
{
    using System.ComponentModel;
    using System.ComponentModel.Design;

    internal class XsltInviteTypeConverter : DynamicParameterTypeConverter
    {
        public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            // The context is ignored, and the parenthesised third entry is returned unchanged,
            // like the other two strings.
            return new TypeConverter.StandardValuesCollection(new[]
            {
                "Basic Invite",
                "invite.xsl",
                "(Path To Custom Xslt)"
            });
        }
    }
}
