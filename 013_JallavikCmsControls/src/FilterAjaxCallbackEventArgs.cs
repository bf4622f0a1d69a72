/*
 * Carries an Ajax callback argument string to FilterAjaxCallback handlers; FireFilterAjax returns
 * EventArgs after they run.
 */
using System;

namespace Jallavik.Cms.Controls
{
    public class FilterAjaxCallbackEventArgs : System.EventArgs
    {
        public FilterAjaxCallbackEventArgs(string eventArgs)
        {
            this._eventArgs = eventArgs;
        }

        private string _eventArgs;
        public string EventArgs 
        {
            get
            {
                return this._eventArgs;
            }

            // A handler that assigns here changes the string FireFilterAjax returns.
            set
            {
                this._eventArgs = value;
            }
        }
    }
}
