namespace Jallavik.Cms.Controls
{
    using Jallavik.Cms.Commerce;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Content;
    using Jallavik.Cms.Framework;
    using Jallavik.Cms.Framework.Content;
    using Jallavik.Cms.Framework.User;
    using Jallavik.Cms.Instrumentation;
    using Jallavik.Cms.PageBuilder;
    using Jallavik.Cms.User;
    using System;
    using System.Web;
    using System.Web.Script.Serialization;
    using System.Web.UI;

    /// <summary>
    /// Return data.
    /// </summary>
    public class PhaseChangeEventArgs : EventArgs
    {
        /// <summary>
        /// The phase the checkout is leaving when the event is raised.
        /// </summary>
        private Checkout.ControlPhase _currentPhase;
        /// <summary>
        /// The phase the checkout is moving to; both phases can be set, so a handler is able to
        /// change them before the event returns.
        /// </summary>
        private Checkout.ControlPhase _targetPhase;

        /// <summary>
        /// Initializes a new instance of the PhaseChangeEventArgs class.
        /// </summary>
        /// <param name="currentPhase">The phase where the control is currently in.</param>
        /// <param name="targetPhase">The phase where the control is moving towards.</param>
        public PhaseChangeEventArgs(Checkout.ControlPhase currentPhase, Checkout.ControlPhase targetPhase)
        {
            this._currentPhase = currentPhase;
            this._targetPhase = targetPhase;
        }

        /// <summary>
        /// Gets or sets _currentPhase.
        /// </summary>
        public Checkout.ControlPhase CurrentPhase
        {
            get { return this._currentPhase; }
            set { this._currentPhase = value; }
        }

        /// <summary>
        /// Gets or sets _targetPhase.
        /// </summary>
        public Checkout.ControlPhase TargetPhase
        {
            get { return this._targetPhase; }
            set { this._targetPhase = value; }
        }
    }
}
