using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// The content template a Message builds from its Text: the text as it was given.
    /// </summary>
    public class MessageTextTemplate : ITemplate
    {
        private readonly string text;

        public MessageTextTemplate(string text)
        {
            this.text = text;
        }

        public void InstantiateIn(Control container)
        {
            container.Controls.Add(new LiteralControl(this.text));
        }
    }
}
