/*
 * Runs one cart callback request. It parses the query-string style event arguments, passes them
 * down a fixed chain of opcode handlers, and stores the text gathered by its ResponseManager in
 * the control's Callbackresult. It is also the ICallbackEventManager given to every handler,
 * passing rendering, client ID, markup and settings through to the cart control and queuing
 * response payloads. A handler can call Retrigger to swap in a new opcode, which makes Handle run
 * the whole chain again within the same request.
 */
using System;
using System.Collections.Specialized;
using System.Web;

namespace Jallavik.Cms.Controls.Commerce.CartControl
{
    /// <summary>
    /// CallbackEventManager. This will handle the actions which adjust the UI.
    /// </summary>
    class CallbackEventManager : ICallbackEventManager
    {
        private ICartControl _iCartControl;
        private ICartModel _icartModel;
        protected Jallavik.Cms.Controls.Commerce.Cart.ResponseManager _responseManager;
        private bool _repeat;
        private NameValueCollection _callbackData;

        protected CallbackEventManager()
        {
        }

        /// <summary>
        /// Constructor for CallbackEventManager.
        /// </summary>
        /// <param name="iCartControl">InstancceICartControl.</param>
        /// <param name="icartModel">Mock, used for unit test development.</param>
        public CallbackEventManager(ICartControl iCartControl, ICartModel icartModel)
        {
            _iCartControl = iCartControl;
            // Without an injected model, a CartModel is built on the control cast to
            // IPublishEvent, so the control passed in must implement that interface.
            _icartModel = icartModel ?? new CartModel((IPublishEvent)_iCartControl);
            // If Handle throws before storing a result, Callbackresult keeps this empty value.
            _iCartControl.Callbackresult = string.Empty;
            _responseManager = new Jallavik.Cms.Controls.Commerce.Cart.ResponseManager();
        }

        #region ICallbackManager Members

        void ICallbackEventManager.BuildOutput(OutputMode mode)
        {
            BuildOutput(mode);
        }

        protected void BuildOutput(OutputMode mode)
        {
            _iCartControl.BuildOutput(mode);
        }

        string ICallbackEventManager.ClientID
        {
            get { return ClientID; }
        }

        protected string ClientID
        {
            get
            {
                return _iCartControl.ClientID;
            }
        }

        string ICallbackEventManager.Markup
        {
            get { return Markup; }
        }

        protected string Markup
        {
            get
            {
                return _iCartControl.Text;
            }
        }

        void ICallbackEventManager.AddMarkup(string targetSelector, string markup)
        {
            AddMarkup(targetSelector, markup);
        }

        protected void AddMarkup(string targetSelector, string markup)
        {
            _responseManager.AddMarkup(targetSelector, markup);
        }

        void ICallbackEventManager.AddJson(string json)
        {
            AddJson(json);
        }

        protected void AddJson(string json)
        {
            _responseManager.AddJson(json);
        }

        bool ICallbackEventManager.EnableCoupons
        {
            get { return EnableCoupons; }
        }

        protected bool EnableCoupons
        {
            get
            {
                return _iCartControl.EnableCoupons;
            }
        }

        bool ICallbackEventManager.EnableImages
        {
            get { return EnableImages; }
        }

        protected bool EnableImages
        {
            get { return _iCartControl.EnableImages; }
        }

        void ICallbackEventManager.Retrigger(string opcode)
        {
            Retrigger(opcode);
        }

        protected void Retrigger(string opcode)
        {
            // Replaces every request value with only the new opcode, so the next pass sees no
            // __code, __cartid or other fields from the first request.
            // Retrigger("refresh_saved_carts") leaves just __opcode=refresh_saved_carts.
            _callbackData = HttpUtility.ParseQueryString("__opcode=" + opcode);
            Repeat = true;
        }

        #endregion ICallbackManager Members

        #region protected members

        protected bool Repeat
        {
            get { return _repeat; }
            set { _repeat = value; }
        }

        #endregion protecte members
        #region public methods
        /// <summary>
        /// Entry point for the callback handler.
        /// </summary>
        /// <param name="eventArgs"></param>
        public void Handle(string eventArgs)
        {
            try
            {
                _callbackData = HttpUtility.ParseQueryString(eventArgs);
                // Each handler checks the opcode and passes the request to the next one in this
                // order when the opcode is not its own.
                BaseHandler chain = new ApplyCoupon(new CreateBasket(new DeleteSavedBasket(new RefreshSavedBaskets(new RemoveAllFromBasket(new RemoveBasketItem(new RemoveCoupon(new RenameBasket(new SelectBasket(new UpdateBasket())))))))));

                // A request without an opcode runs no handler but still stores the response, which
                // is then empty.
                if (!string.IsNullOrEmpty(_callbackData["__opcode"]))
                {
                    // Example: "apply_coupon" runs ApplyCoupon, which queues cart markup and
                    // retriggers "refresh_saved_carts". The second pass queues saved-cart markup,
                    // and because RefreshSavedBaskets does not retrigger, Repeat stays false and
                    // the loop ends.
                    do
                    {
                        // Reset before each pass, so the loop repeats only when a handler calls
                        // Retrigger during that pass.
                        Repeat = false;

                        chain.Handle(_callbackData, this, _icartModel);
                    }
                    while (Repeat);
                }
                _iCartControl.Callbackresult = _responseManager.Get();
            }
            catch (Exception ex)
            {
                // An exception from parsing, a handler or rendering is published as an error
                // instead of propagating, and Callbackresult is not updated.
                _iCartControl.GetIPublishEvent.PublishEvent("lbl an internal error occurred", true, ex, System.Diagnostics.EventLogEntryType.Error);
            }
        }
        #endregion
    }
}
