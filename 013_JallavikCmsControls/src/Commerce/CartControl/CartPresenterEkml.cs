using static Jallavik.Cms.Controls.Cart;
using System;
using System.Web;

namespace Jallavik.Cms.Controls.Commerce.CartControl
{
    /// <summary>
    /// Generate the EKML for the control.
    /// </summary>
    class CartPresenterEkml : BasePresenter
    {
        private ICartControl _iCartControl;
        private ICartModel _icartModel;

        /// <summary>
        /// Constructor for CartControlPresenterEkml
        /// </summary>
        /// <param name="iCartControl">ICartControl instance.</param>
        public CartPresenterEkml(ICartControl iCartControl)
            : this(iCartControl, null)
        {
        }

        /// <summary>
        /// Constructor for CartControlPresenterEkml
        /// </summary>
        /// <param name="iCartControl">ICartControl instance.</param>
        /// <param name="icartModel">Mock, used for unit testing.</param>
        public CartPresenterEkml(ICartControl iCartControl, ICartModel icartModel)
        {
            _iCartControl = iCartControl;
            // This constructor always throws after hooking the callback, so no working instance is
            // ever produced.
            _icartModel = icartModel ?? new CartModel((IPublishEvent)_iCartControl);

            // hook these up
            _iCartControl.HookAjaxCallbackEvent(AjaxCallbackEventHandler);

            // Reached on every construction; the callback above stays hooked to a handler that
            // also throws.
            throw new Exception("Cart Control: EKML NOT CURRENTLY SUPPORTED");
        }

        public void AjaxCallbackEventHandler(string eventArgs)
        {
            throw new Exception("Cart Control: EKML NOT CURRENTLY SUPPORTED");
        }
    }
}
