/*
 * Connects the cart user control to the cart model for normal page requests. The constructor wires
 * the presenter into the view and then runs a fixed start-up sequence: it copies paths, language
 * and client ID into the view, lets the view initialize itself, and then pushes the model's state
 * into it. Each view action handler changes the model and calls PostJallavikPageInit again, so the
 * view shows the updated cart.
 */
using System.IO;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;

namespace Jallavik.Cms.Controls.Commerce.CartControl
{
    /// <summary>
    /// Glue that connects the view and the model
    /// </summary>
    class CartPresenter : BasePresenter, ICartViewToPresenter
    {
        private ICartControl _iCartControl;
        private ICartModel _icartModel;
        private UserControlManager _userControlManager;
        private IPublishEvent _iPublishEvent;

        /// <summary>
        /// Constructor for the presenter
        /// </summary>
        /// <param name="iCartControl">ICartControl instance.</param>
        /// <param name="userControlManager">userControlManager instance.</param>
        public CartPresenter(ICartControl iCartControl, UserControlManager userControlManager)
            : this(iCartControl, userControlManager, null)
        {
        }

        /// <summary>
        /// Constructor for the presenter. Used by unit test code.
        /// </summary>
        /// <param name="iCartControl">ICartControl instance.</param>
        /// <param name="userControlManager">userControlManager instance.</param>
        /// <param name="icartModel">Mock, passed in during unit testing.</param>
        public CartPresenter(ICartControl iCartControl, UserControlManager userControlManager, ICartModel icartModel)
        {
            _iCartControl = iCartControl;
            _iPublishEvent = _iCartControl.GetIPublishEvent;
            _userControlManager = userControlManager;
            // Without an injected model, the CartModel is built on the same publish-event object
            // that UpdateAdvisoryMessage reads.
            _icartModel = icartModel ?? new CartModel(_iPublishEvent);

            // hook these up
            _iCartControl.HookAjaxCallbackEvent(AjaxCallbackEventHandler);
            _userControlManager.CartUIControl.SetICartViewToPresenter(this);

            // initialize
            PreJallavikPageInit();
            _userControlManager.CartUIControl.JallavikPageInit();
            PostJallavikPageInit();
        }

        #region ICartViewToPresenter Members
        void ICartViewToPresenter.ApplyCouponHandler(string couponCode)
        {
            _icartModel.ApplyCoupon(couponCode);

            // Only applying a coupon refreshes the advisory message. That happens before the view
            // is repopulated.
            UpdateAdvisoryMessage();
            PostJallavikPageInit();
        }

        void ICartViewToPresenter.CreateCartHandler(string cartName)
        {
            _icartModel.Create(cartName);

            PostJallavikPageInit();
        }

        void ICartViewToPresenter.DeleteCartHandler(long cartId)
        {
            _icartModel.DeleteSaved(cartId);

            PostJallavikPageInit();

        }

        void ICartViewToPresenter.EmptyCartHandler()
        {
            _icartModel.RemoveAllItems();
            // After all items are removed, the default cart is loaded so the view shows the cart
            // now in use.
            _icartModel.LoadDefault();

            PostJallavikPageInit();
        }

        void ICartViewToPresenter.PageLoadHandler()
        {
        }

        void ICartViewToPresenter.RemoveCouponHandler(string couponCode)
        {
            _icartModel.RemoveCoupon(couponCode);

            PostJallavikPageInit();
        }

        void ICartViewToPresenter.RemoveItemHandler(long itemId)
        {
            _icartModel.RemoveItem(itemId);

            PostJallavikPageInit();
        }

        void ICartViewToPresenter.RenameCartHandler(string cartName)
        {
            _icartModel.Rename(cartName);

            PostJallavikPageInit();
        }

        void ICartViewToPresenter.SelectCartHandler(long cartId)
        {
            // Ignores non-positive ids and the cart already loaded, so selecting the current cart
            // neither reloads it nor refreshes the view.
            if (cartId > 0 && cartId != _icartModel.Id)
            {
                _icartModel.Load(cartId);

                PostJallavikPageInit();
            }
        }

        void ICartViewToPresenter.UpdateSubtotalHandler()
        {
            long productCode = 0;
            int quantity = 0;

            // Reads rows by index until a quantity fails to parse as an int. Rows whose product
            // code does not parse are skipped. Example: quantities "2", "0", "" update rows 0 and
            // 1 and stop at row 2.
            for (int i = 0; int.TryParse(_userControlManager.CartUIControl.GetProductQuantity(i), out quantity); i++)
            {
                if (long.TryParse(this._userControlManager.CartUIControl.GetProductCode(i), out productCode))
                {
                    _icartModel.Update(productCode, quantity);
                }
            }
            // Reloads the cart after all updates so the view receives the recalculated items and
            // subtotal.
            _icartModel.LoadDefault();

            PostJallavikPageInit();
        }

        string ICartViewToPresenter.GetResourceString(string key, string defaultText)
        {
            // Falls back to defaultText when the key is empty or the control has no message for
            // it.
            if (string.IsNullOrEmpty(key))
                return defaultText;

            string message = _iCartControl.GetMessage(key);
            if (string.IsNullOrEmpty(message))
                return defaultText;

            return message;
        }
        #endregion

        #region protected methods

        /// <summary>
        /// Called before jallavikPageInit().
        /// </summary>
        protected void PreJallavikPageInit()
        {
            if (_userControlManager.CartUIControl == null)
                return;

            _userControlManager.CartUIControl.SetApplicationImagePath(_iCartControl.AppImgPath);
            _userControlManager.CartUIControl.SetBasePath(_iCartControl.BasePath);
            _userControlManager.CartUIControl.SetCheckoutUrl(CorrectPath(_iCartControl.TemplateCheckout));
            _userControlManager.CartUIControl.SetLanguageId(_iCartControl.LanguageID);
            _userControlManager.CartUIControl.SetShoppingUrl(CorrectPath(_iCartControl.TemplateShopping));
            _userControlManager.CartUIControl.SetProductUrl(CorrectPath(_iCartControl.TemplateProduct));
            _userControlManager.CartUIControl.SetControlClientId(_iCartControl.ClientID);

            ClearAdvisoryMessage();
        }

        /// <summary>
        /// Prefixes a relative path with the base path.
        /// </summary>
        /// <param name="inPath">The path to correct.</param>
        /// <returns>The corrected path.</returns>
        protected string CorrectPath(string inPath)
        {
            string outPath = inPath;

            // inPath must have at least one character. With base path "/shop/", "checkout.aspx"
            // becomes "/shop/checkout.aspx" while "/cart.aspx" is unchanged. No separator is
            // inserted, so the base path supplies any trailing slash.
            if (inPath.Substring(0, 1) != "/")
            {
                outPath = _iCartControl.BasePath + inPath;
            }
            return outPath;
        }


        /// <summary>
        /// Called after jallavikPageInit. 
        /// </summary>
        protected void PostJallavikPageInit()
        {
            if (_userControlManager.CartUIControl == null)
                return; ;
            _userControlManager.CartUIControl.SetName(_icartModel.Name);
            _userControlManager.CartUIControl.SetId(_icartModel.Id);

            // Items, subtotal and coupons are pushed only for a non-empty cart; an empty cart just
            // gets SetEmpty.
            if (_icartModel.IsEmpty)
            {
                _userControlManager.CartUIControl.SetEmpty();

            }
            else
            {
                _userControlManager.CartUIControl.SetNotEmpty();
                _userControlManager.CartUIControl.SetItems(_icartModel.Items);
                _userControlManager.CartUIControl.SetSubTotal(_icartModel.Subtotal);
                _userControlManager.CartUIControl.SetCoupons(_icartModel.Coupons);
            }            

            // Saved carts are shown only for a known user (UserId above zero).
            if (_icartModel.UserId > 0)
            {
                _userControlManager.CartUIControl.SetSavedCarts(_icartModel.SavedCarts);
            }
        }

        /// <summary>
        /// Clears the current advisory message.
        /// </summary>
        protected void ClearAdvisoryMessage()
        {
            _userControlManager.CartUIControl.SetAdvisoryMessage(string.Empty);
        }

        /// <summary>
        /// Display the advisory message if applicable.
        /// </summary>
        /// <returns>True if the advisory message was handled qith (not null).</returns>
        protected bool UpdateAdvisoryMessage()
        {
            ClearAdvisoryMessage();

            // With no publisher or a cleared flag, the message stays empty and false is returned.
            if (_iPublishEvent == null)
            {
                return false;
            }
            if (!_iPublishEvent.PublishEventFlag)
            {
                return false;
            }

            // An error takes precedence over a warning. True is returned whenever the flag is set,
            // even if both texts are empty.
            if (_iPublishEvent.LastPublishedError.Length > 0)
            {
                _userControlManager.CartUIControl.SetAdvisoryMessage(_iPublishEvent.LastPublishedError);
            }
            else if (_iPublishEvent.LastPublishedWarning.Length > 0)
            {
                _userControlManager.CartUIControl.SetAdvisoryMessage(_iPublishEvent.LastPublishedWarning);
            }
           
            return true;
        }

        #endregion protected methods

        #region event handlers
        public void AjaxCallbackEventHandler(string eventArgs)
        {
        }
        #endregion
    }
}
