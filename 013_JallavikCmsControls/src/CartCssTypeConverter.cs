namespace Jallavik.Cms.Controls
{
    using System.ComponentModel;
    using Jallavik.Cms;

    /// <summary>
    /// About: CartCssTypeConverter
    /// Creates a dropdown to be used for Cart style sheets in the PropertyGrid.
    /// 
    /// Purpose: Allows rendering an HTML dropdown for Cart-related style sheet 
    /// properties in the property inspector.
    /// </summary>
    /// <seealso cref="">
    /// No Seealso.
    /// </seealso>
    /// <exception >
    /// No Exceptions.
    /// </exception>
    internal class CartCssTypeConverter : DynamicParameterTypeConverter
    {
        public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            // "Cart.css" is the built-in choice; the second entry is a placeholder the user
            // replaces with a path.
            return new StandardValuesCollection(new string[] {
                                                    "Cart.css",
                                                    "(Path To Custom CSS)",
                                });
        }
    }
}
