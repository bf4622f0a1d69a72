/*
 * Exposes AccordionBase as a toolbox-ready Accordion server control with no members of its own;
 * child elements parsed from markup must be Tab controls, and ZenteToControlDesigner handles
 * design time.
 */
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    #region Using Directives

    using System.ComponentModel;
    using System.Drawing;
    using System.Web.UI;
    using Jallavik.Cms.Framework.UI;
    using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;

    #endregion

    [ToolboxData("<{0}:Accordion runat=server></{0}:Accordion>")]
    [ParseChildren(typeof(Tab))]
    [ToolboxBitmap(typeof(Accordion), "Resources.Jallavik.bmp")]
    [Designer(typeof(ZenteToControlDesigner))]
    public class Accordion : AccordionBase
    {
    }
}
