/*
 * Collects the pieces of a callback response as a chain of payloads, each new markup or JSON
 * payload wrapping the one added before it. Get asks the newest payload for the text and returns
 * an empty string when nothing was added.
 */
namespace Jallavik.Cms.Controls.Commerce.Cart
{
    public class ResponseManager
    {
        protected Jallavik.Cms.Controls.Commerce.CartControl.IPayload lastPayload;

        public ResponseManager()
        {
        }

        public void AddMarkup(string targetSelector, string markup)
        {
            lastPayload = new Jallavik.Cms.Controls.Commerce.CartControl.MarkupPayload(targetSelector, markup, this.lastPayload);
        }

        public void AddJson(string json)
        {
            lastPayload = new Jallavik.Cms.Controls.Commerce.CartControl.JsonPayload(json, this.lastPayload);
        }

        public string Get()
        {
            if (lastPayload != null)
            {
                return lastPayload.Get();
            }

            return string.Empty;
        }
    }
}
