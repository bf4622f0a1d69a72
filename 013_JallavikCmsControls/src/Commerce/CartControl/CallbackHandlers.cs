/*
 * Implements a chain of responsibility for cart callbacks. Each handler compares the __opcode
 * value with its own opcode and either performs the cart action or hands the request to the next
 * handler through the base class. A handler that acts changes the cart model. It then either
 * queues a script that sends the browser to the base path, or re-renders the cart fragment and
 * queues it as markup for the cart container, often with script that updates the cart name and the
 * empty state. Every handler here except RefreshSavedBaskets calls
 * Retrigger("refresh_saved_carts") after rendering a fragment, so the caller runs the chain again
 * and the saved-cart list is rebuilt.
 */
using System;
using System.Collections.Specialized;
using System.IO;
using System.Web;

namespace Jallavik.Cms.Controls.Commerce.CartControl
{
    /// <summary>
    /// Apply a coupon to the current cart.
    /// </summary>
    class ApplyCoupon : BaseHandler
    {
        public ApplyCoupon()
            : this(null)
        {
        }
        public ApplyCoupon(BaseHandler nextHandler)
            : base(nextHandler)
        {
        }

        public override void Handle(NameValueCollection callbackData, ICallbackEventManager icallbackManager, ICartModel icartModel)
        {
            if (!Responsible(callbackData, "apply_coupon"))
            {
                base.Handle(callbackData, icallbackManager, icartModel);
                return;
            }

            // The action needs an existing cart (Id above zero) and a non-empty __code. Otherwise
            // nothing is rendered or queued for this request.
            if (icartModel.Id > 0 && !string.IsNullOrEmpty(callbackData["__code"]))
            {
                string code = (callbackData["__code"]);

                // With coupons disabled the code is ignored, but the cart fragment is still
                // re-rendered and returned.
                if (icallbackManager.EnableCoupons)
                {
                    if (code != null && code.Length > 0)
                    {
                        icartModel.ApplyCoupon(code);
                    }
                }
                // BuildOutput renders into the control and Markup then reads that rendered text,
                // so these two calls must stay in this order.
                icallbackManager.BuildOutput(OutputMode.buildCartFragment);
                // The selector targets the cart container whose id ends with the control's client
                // ID; client ID "cart1" gives "#JallavikCartCtl_cartContainer_cart1".
                icallbackManager.AddMarkup("#JallavikCartCtl_cartContainer_" + icallbackManager.ClientID, icallbackManager.Markup);

                icallbackManager.Retrigger("refresh_saved_carts");
            }
        }
    }

    /// <summary>
    /// Base of the callback handler chain; passes unhandled requests to the next handler.
    /// </summary>
    abstract class BaseHandler
    {
        protected BaseHandler _nextHandler;
        protected string _handledOpcode = string.Empty;

        public BaseHandler()
        {
        }
        /// <summary>
        /// A null next handler ends the chain: CallNext then does nothing.
        /// </summary>
        public BaseHandler(BaseHandler nextHandler)
        {
            _nextHandler = nextHandler;
        }

        protected void CallNext(NameValueCollection callbackData, ICallbackEventManager icallbackManager, ICartModel icartModel)
        {
            if (_nextHandler != null)
            {
                _nextHandler.Handle(callbackData, icallbackManager, icartModel);
            }
        }

        protected bool Responsible(NameValueCollection callbackData, string targetIdentifier)
        {
            // string.Compare is case-sensitive, so "Apply_Coupon" does not match "apply_coupon". A
            // missing opcode (null) never matches a non-null identifier.
            return string.Compare(callbackData["__opcode"], targetIdentifier) == 0;
        }

        public virtual void Handle(NameValueCollection callbackData, ICallbackEventManager icallbackManager, ICartModel icartModel)
        {
            CallNext(callbackData, icallbackManager, icartModel);
        }
    }

    /// <summary>
    /// Create a new cart.
    /// </summary>
    class CreateBasket : BaseHandler
    {
        public CreateBasket()
            : this(null)
        {
        }
        public CreateBasket(BaseHandler nextHandler)
            : base(nextHandler)
        {
        }

        public override void Handle(NameValueCollection callbackData, ICallbackEventManager icallbackManager, ICartModel icartModel)
        {
            if (!Responsible(callbackData, "create_cart"))
            {
                base.Handle(callbackData, icallbackManager, icartModel);
                return;
            }

            if (!string.IsNullOrEmpty(callbackData["__name"]))
            {
                // The publish flag is read before Create runs, so the choice between redirect and
                // fragment uses the flag's state from before this action.
                bool publishEventFlag = icartModel.GetIPublishEvent != null ? icartModel.GetIPublishEvent.PublishEventFlag : false;
                icartModel.Create(callbackData["__name"]);
                if (publishEventFlag)
                {
                    // When the flag is set, the client gets a script that loads the base path
                    // instead of a new fragment.
                    icallbackManager.AddJson("location.href='" + icartModel.GetBasePath() + "'");
                }
                else
                {
                    icallbackManager.BuildOutput(OutputMode.buildCartFragment);
                    icallbackManager.AddMarkup("#JallavikCartCtl_cartContainer_" + icallbackManager.ClientID, icallbackManager.Markup);
                    // The name is JavaScript-escaped because it goes inside a single-quoted script
                    // literal. A cart whose Id is zero or less sends an empty name.
                    icallbackManager.AddJson("this.SetCurrentCartName('" + HttpUtility.JavaScriptStringEncode(icartModel.Id > 0 ? icartModel.Name : "") + "');this.EmptyCart(" + (icartModel.IsEmpty ? "true" : "false") + ");");
                    icallbackManager.Retrigger("refresh_saved_carts");
                }
            }
        }
    }

    /// <summary>
    /// Delete the indicated saved cart.
    /// </summary>
    class DeleteSavedBasket : BaseHandler
    {
        public DeleteSavedBasket()
            : this(null)
        {
        }
        public DeleteSavedBasket(BaseHandler nextHandler)
            : base(nextHandler)
        {
        }

        public override void Handle(NameValueCollection callbackData, ICallbackEventManager icallbackManager, ICartModel icartModel)
        {
            if (!Responsible(callbackData, "delete_saved_cart"))
            {
                base.Handle(callbackData, icallbackManager, icartModel);
                return;
            }

            if (!string.IsNullOrEmpty(callbackData["__cartid"]))
            {
                long cartid = 0;
                // The id is trimmed and parsed as a long. A value that does not parse, such as
                // "abc", makes the request change nothing and return no markup.
                if (long.TryParse(callbackData["__cartid"].Trim(), out cartid))
                {
                    icartModel.DeleteSaved(cartid);
                    // After the delete, the default cart is loaded so the rendered fragment and
                    // the queued name describe the cart now in use.
                    icartModel.LoadDefault();
                    icallbackManager.BuildOutput(OutputMode.buildCartFragment);
                    icallbackManager.AddMarkup("#JallavikCartCtl_cartContainer_" + icallbackManager.ClientID, icallbackManager.Markup);
                    icallbackManager.AddJson("this.SetCurrentCartName('" + HttpUtility.JavaScriptStringEncode(icartModel.Id > 0 ? icartModel.Name : "") + "');this.EmptyCart(" + (icartModel.IsEmpty ? "true" : "false") + ");");
                    icallbackManager.Retrigger("refresh_saved_carts");
                }
            }
        }
    }

    /// <summary>
    /// Refresh the saved carts markup.
    /// </summary>
    class RefreshSavedBaskets : BaseHandler
    {
        public RefreshSavedBaskets()
            : this(null)
        {
        }
        public RefreshSavedBaskets(BaseHandler nextHandler)
            : base(nextHandler)
        {
        }

        public override void Handle(NameValueCollection callbackData, ICallbackEventManager icallbackManager, ICartModel icartModel)
        {
            if (!Responsible(callbackData, "refresh_saved_carts"))
            {
                base.Handle(callbackData, icallbackManager, icartModel);
                return;
            }
            // Renders the saved-cart list into its own container. This handler queues nothing else
            // and does not retrigger, which ends the repeat loop.
            icallbackManager.BuildOutput(OutputMode.buildSavedCartFragment);
            icallbackManager.AddMarkup("#JallavikCartCtl_savedCartContainer_" + icallbackManager.ClientID, icallbackManager.Markup);
        }
    }

    /// <summary>
    /// Remove all items from the current cart.
    /// </summary>
    class RemoveAllFromBasket : BaseHandler
    {
        public RemoveAllFromBasket()
            : this(null)
        {
        }
        public RemoveAllFromBasket(BaseHandler nextHandler)
            : base(nextHandler)
        {
        }

        public override void Handle(NameValueCollection callbackData, ICallbackEventManager icallbackManager, ICartModel icartModel)
        {
            if (!Responsible(callbackData, "removeall_cart"))
            {
                base.Handle(callbackData, icallbackManager, icartModel);
                return;
            }

            if (icartModel.Id > 0)
            {
                // As in CreateBasket, the flag is captured before the model is changed.
                bool publishEventFlag = icartModel.GetIPublishEvent != null ? icartModel.GetIPublishEvent.PublishEventFlag : false;
                icartModel.RemoveAllItems();
                if (publishEventFlag)
                {
                    icallbackManager.AddJson("location.href='" + icartModel.GetBasePath() + "'");
                }
                else
                {
                    // The default cart is reloaded after emptying, so the fragment and the
                    // EmptyCart flag reflect the reloaded state.
                    icartModel.LoadDefault();
                    icallbackManager.BuildOutput(OutputMode.buildCartFragment);
                    icallbackManager.AddMarkup("#JallavikCartCtl_cartContainer_" + icallbackManager.ClientID, icallbackManager.Markup);
                    icallbackManager.AddJson("this.EmptyCart(" + (icartModel.IsEmpty ? "true" : "false") + ");");
                    icallbackManager.Retrigger("refresh_saved_carts");
                }
            }
        }
    }

    /// <summary>
    /// Remove a cart item from the current cart.
    /// </summary>
    class RemoveBasketItem : BaseHandler
    {
        public RemoveBasketItem()
            : this(null)
        {
        }
        public RemoveBasketItem(BaseHandler nextHandler)
            : base(nextHandler)
        {
        }

        public override void Handle(NameValueCollection callbackData, ICallbackEventManager icallbackManager, ICartModel icartModel)
        {
            if (!Responsible(callbackData, "remove_cart_item"))
            {
                base.Handle(callbackData, icallbackManager, icartModel);
                return;
            }

            long itemid = 0;
            long prodid = 0;
            string itemIdStr = callbackData["__itemid"];
            string prodIdStr = callbackData["__prodid"];
            // Read before RemoveItem, so the redirect decision uses the flag as it stood before
            // the removal.
            bool publishEventFlag = icartModel.GetIPublishEvent != null ? icartModel.GetIPublishEvent.PublishEventFlag : false;

            // Both ids must parse and be positive for the item to be removed; the product id is
            // checked but not passed to the model. Invalid ids still produce the redirect or
            // refreshed fragment below. For example, __itemid "5" with __prodid "0" removes
            // nothing but re-renders the cart.
            if (long.TryParse(itemIdStr, out itemid) && long.TryParse(prodIdStr, out prodid) && itemid > 0 && prodid > 0)
            {
                icartModel.RemoveItem(itemid);
            }
            if (publishEventFlag)
            {
                icallbackManager.AddJson("location.href='" + icartModel.GetBasePath() + "'");
            }
            else
            {
                icartModel.LoadDefault();
                icallbackManager.BuildOutput(OutputMode.buildCartFragment);
                icallbackManager.AddMarkup("#JallavikCartCtl_cartContainer_" + icallbackManager.ClientID, icallbackManager.Markup);
                icallbackManager.AddJson("this.EmptyCart(" + (icartModel.IsEmpty ? "true" : "false") + ");");
                icallbackManager.Retrigger("refresh_saved_carts");
            }

        }
    }

    /// <summary>
    /// Remove the assigned coupon.
    /// </summary>
    class RemoveCoupon : BaseHandler
    {
        public RemoveCoupon()
            : this(null)
        {
        }
        public RemoveCoupon(BaseHandler nextHandler)
            : base(nextHandler)
        {
        }

        public override void Handle(NameValueCollection callbackData, ICallbackEventManager icallbackManager, ICartModel icartModel)
        {
            if (!Responsible(callbackData, "remove_coupon"))
            {
                base.Handle(callbackData, icallbackManager, icartModel);
                return;
            }

            // Same preconditions as ApplyCoupon: an existing cart and a non-empty __code.
            if (icartModel.Id > 0 && !string.IsNullOrEmpty(callbackData["__code"]))
            {
                string code = (callbackData["__code"]);

                if (icallbackManager.EnableCoupons)
                {
                    if (code != null && code.Length > 0)
                    {
                        icartModel.RemoveCoupon(code);
                    }
                }
                icallbackManager.BuildOutput(OutputMode.buildCartFragment);
                icallbackManager.AddMarkup("#JallavikCartCtl_cartContainer_" + icallbackManager.ClientID, icallbackManager.Markup);
                // Unlike ApplyCoupon's siblings that change the cart, this sends no
                // SetCurrentCartName or EmptyCart script.
                icallbackManager.Retrigger("refresh_saved_carts");
            }
        }
    }

    /// <summary>
    /// Change the name of the current cart.
    /// </summary>
    class RenameBasket : BaseHandler
    {
        public RenameBasket()
            : this(null)
        {
        }
        public RenameBasket(BaseHandler nextHandler)
            : base(nextHandler)
        {
        }

        public override void Handle(NameValueCollection callbackData, ICallbackEventManager icallbackManager, ICartModel icartModel)
        {
            if (!Responsible(callbackData, "rename_cart"))
            {
                base.Handle(callbackData, icallbackManager, icartModel);
                return;
            }
            // Renaming needs an existing cart and a non-empty __newname. Otherwise the request
            // produces no output.
            if (icartModel.Id > 0 && !string.IsNullOrEmpty(callbackData["__newname"]))
            {
                icartModel.Rename(callbackData["__newname"]);
                icallbackManager.BuildOutput(OutputMode.buildCartFragment);
                icallbackManager.AddMarkup("#JallavikCartCtl_cartContainer_" + icallbackManager.ClientID, icallbackManager.Markup);
                icallbackManager.Retrigger("refresh_saved_carts");
            }
        }
    }

    /// <summary>
    /// Select a (saved) cart using its cart ID.
    /// </summary>
    class SelectBasket : BaseHandler
    {
        public SelectBasket()
            : this(null)
        {
        }
        public SelectBasket(BaseHandler nextHandler)
            : base(nextHandler)
        {
        }

        public override void Handle(NameValueCollection callbackData, ICallbackEventManager icallbackManager, ICartModel icartModel)
        {
            if (!Responsible(callbackData, "select_cart"))
            {
                base.Handle(callbackData, icallbackManager, icartModel);
                return;
            }

            if (!string.IsNullOrEmpty(callbackData["__cartid"]))
            {
                bool publishEventFlag = icartModel.GetIPublishEvent != null ? icartModel.GetIPublishEvent.PublishEventFlag : false;
                long cartid = 0;
                // A missing or unparsable __cartid leaves the current cart loaded and queues
                // nothing.
                if (long.TryParse(callbackData["__cartid"].Trim(), out cartid))
                {
                    icartModel.Load(cartid);

                    if (publishEventFlag)
                    {
                        icallbackManager.AddJson("location.href='" + icartModel.GetBasePath() + "'");
                    }                    
                    else
                    {
                        icallbackManager.BuildOutput(OutputMode.buildCartFragment);
                        icallbackManager.AddMarkup("#JallavikCartCtl_cartContainer_" + icallbackManager.ClientID, icallbackManager.Markup);
                    
                        icallbackManager.AddJson("this.SetCurrentCartName('" + HttpUtility.JavaScriptStringEncode(icartModel.Id > 0 ? icartModel.Name : "") + "');this.EmptyCart(" + (icartModel.IsEmpty ? "true" : "false") + ");");
                        icallbackManager.Retrigger("refresh_saved_carts");
                    }                   
                }
            }
        }
    }
}
