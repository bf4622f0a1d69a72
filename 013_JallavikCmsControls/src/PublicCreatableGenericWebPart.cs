/*
 * Exposes a public constructor for wrapping any control in a GenericWebPart.
 */
using System.Web.UI;
using System.Web.UI.WebControls.WebParts;

namespace Jallavik.Cms.Controls
{
    public class PublicCreatableGenericWebPart : GenericWebPart
    {
        public PublicCreatableGenericWebPart(Control c) : base(c)
        {
        }
    }
}
