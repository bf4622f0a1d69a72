namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    using System;
    using System.Web.UI;

    /// <summary>
    /// Holds the values of a menu command for event handlers
    /// </summary>
    [
        Serializable
    ]
    public class MenuItemEventArgs : EventArgs
    {
        private readonly string _commandName;
        private readonly object _argument;

        /// <summary>
        /// Copy constructor; the argument object is shared, not cloned.
        /// </summary>
        public MenuItemEventArgs( MenuItemEventArgs e )
            : this( e.CommandName, e.CommandArgument )
        {

        }

        public MenuItemEventArgs( string commandName, object argument )
        {
            // Both values are fixed at construction; null is accepted for either.
            _commandName = commandName;
            _argument = argument;
        }

        /// <summary>
        /// The command name from the event source
        /// </summary>
        public string CommandName
        {
            get { return _commandName; }
        }

        /// <summary>
        /// The command argument from the event source
        /// </summary>
        public object CommandArgument
        {
            get { return _argument; }
        }
    }
}
