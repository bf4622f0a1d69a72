using Jallavik.Cms.Controls;
using Jallavik.Cms.Controls.Commerce.CartControl;
using static Jallavik.Cms.Controls.Cart;

namespace Jallavik.Cms.Controls.Commerce.CartControl
{
    /// <summary>
    /// Defines events associated with each presenter
    /// </summary>
    internal class CartPresenterXml : BasePresenter
    {
        #region Data
        ICartControl _iCartControl;
        ICartModel _icartModel;
        #endregion Data

        #region Construction

        /// <summary>
        /// Presenter constructor
        /// </summary>
        /// <param name="iCartControl"></param>
        public CartPresenterXml(ICartControl iCartControl) : this(iCartControl, null)
        { }

        public CartPresenterXml(ICartControl iCartControl, ICartModel icartModel)
        {
            // wire up to view events
            this._iCartControl = iCartControl;
            // The control itself is cast to IPublishEvent, so a control without that interface
            // throws here when no model is supplied.
            this._icartModel = icartModel ?? new CartModel((IPublishEvent)this._iCartControl);
            // Every ajax callback goes to a new CallbackEventManager sharing this presenter's
            // model.
            this._iCartControl.HookAjaxCallbackEvent(new AjaxCallbackEventHandler(this.AjaxCallbackEventHandler));
        }
        #endregion Construction

        #region Event handlers

        /// <summary>
        /// handles the ajax callback event.
        /// </summary>
        /// <param name="eventArgs">querystring to be parsed</param>
        public void AjaxCallbackEventHandler(string eventArgs)
        {
            (new CallbackEventManager(this._iCartControl, this._icartModel)).Handle(eventArgs);
        }

        #endregion event handlers
    }
}
