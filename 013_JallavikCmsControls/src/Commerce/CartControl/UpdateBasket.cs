using System;
using System.Collections.Specialized;

namespace Jallavik.Cms.Controls.Commerce.CartControl
{
    /// <summary>
    /// Handles the update_cart request
    /// </summary>
    internal class UpdateBasket : BaseHandler
    {
        /// <summary>
        /// Constructor for UpdateBasket
        /// </summary>
        public UpdateBasket()
            : this(null)
        { }

        /// <summary>
        /// Constructor accepting <see cref="BaseHandler">BaseHandler</see>
        /// </summary>
        /// <param name="nextHandler">A <see cref="BaseHandler">BaseHandler</see></param>
        public UpdateBasket(BaseHandler nextHandler)
            : base(nextHandler)
        { }

        /// <summary>
        /// Handle update_cart ajax callback event
        /// </summary>
        /// <param name="callbackData">NameValueCollection containing all querystring arguments</param>
        /// <param name="icallbackManager"></param>
        /// <param name="icartModel">ICartModel object</param>
        public override void Handle(System.Collections.Specialized.NameValueCollection callbackData, ICallbackEventManager icallbackManager, ICartModel icartModel)
        {
            // Each handler checks whether it owns the request and otherwise passes it down the
            // chain; returning here keeps this handler from also acting on a request it does not
            // own.
            if (!Responsible(callbackData, "update_cart"))
            {
                base.Handle(callbackData, icallbackManager, icartModel);
                return;
            }
            long itemId = 0;
            int quantity = 0;
            // The three lists are parallel: the Nth entry of each describes the same line item, so
            // "5,9" with "2,0" sets item 5 to quantity 2 and item 9 to quantity 0.
            string[] itemIdCollection = callbackData["__itemid"].Split(new char[] { ',' });
            string[] productIdCollection = callbackData["__prodid"].Split(new char[] { ',' });
            string[] productQtyCollection = callbackData["__prodqty"].Split(new char[] { ',' });
            //to avoid breaking changes not sure what is the right way to do this because of the way this is used in the inline V1 controls
            var iPublishEvent = icartModel.GetIPublishEvent;
            bool isV1Form = iPublishEvent != null && iPublishEvent.PublishEventFlag;

            // we may have multiple product arguments. Products and quantity
            // collections from the callbackData are comma separated lists that correspond
            // to each other.
            for (int i = 0; i < productQtyCollection.Length; i++)
            {
                // Stops at the shortest list, so a quantity with no matching item id or product id
                // is ignored rather than read past the end of an array.
                if (itemIdCollection.Length <= i || productIdCollection.Length <= i)
                {
                    break;
                }
                // Entries that fail to parse, have a non-positive item id or a negative quantity
                // are skipped one by one without aborting the rest; a quantity of zero is passed
                // on to Update.
                if (int.TryParse(  productQtyCollection[i].Trim(), out quantity) && long.TryParse(itemIdCollection[i].Trim(), out itemId) && itemId > 0 && quantity >=0 )
                {
					icartModel.Update(itemId, quantity);
                }
            }
            // The inline form reloads the whole page at the URL without its query string instead
            // of taking markup fragments.
            if(isV1Form)
            {
                //always redirect to the default view use templates to control caching
                icallbackManager.AddJson("location.href='" + icartModel.GetBasePath() +"'");
                return;
            }
            // The cart is reloaded after the updates so the rebuilt fragment and the empty flag
            // reflect the saved quantities.
            icartModel.LoadDefault();
            icallbackManager.BuildOutput(OutputMode.buildCartFragment);
            icallbackManager.AddMarkup("#JallavikCartCtl_cartContainer_" + icallbackManager.ClientID, icallbackManager.Markup);
            icallbackManager.AddJson("this.EmptyCart(" + ((icartModel.IsEmpty) ? "true" : "false") + ");");
            // Saved-cart counts and subtotals may have changed, so that list is refreshed as a
            // follow-on request.
            icallbackManager.Retrigger("refresh_saved_carts");
        }
    }
}
