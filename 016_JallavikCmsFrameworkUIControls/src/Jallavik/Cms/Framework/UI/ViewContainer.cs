namespace Jallavik.Cms.Framework.UI
{
    using System.ComponentModel;
    using System.Security.Permissions;
    using System.Web;
    using System.Web.UI;

    /// <summary>
    /// Basic data item container used in the new framework UI repeaters
    /// </summary>
    [ToolboxItem(false)]
    public class ViewContainer : Control, IDataItemContainer, INamingContainer
    {
        private object _object;
        private int _index;

        /// <summary>
        /// Constructs a new container with the specified values.
        /// </summary>
        /// <param name="dataItem">The containing data item.</param>
        /// <param name="index">The index of the data item.</param>
        public ViewContainer(object dataItem, int index)
        {
            _object = dataItem;
            _index = index;
        }

        protected override void Render(HtmlTextWriter writer)
        {
            base.Render(writer);
        }

        #region IDataItemContainer member

        /// <summary>
        /// The containing data item.
        /// </summary>
        public object DataItem
        {
            get { return _object; }
        }

        /// <summary>
        /// The index of the containing data item.
        /// </summary>
        public int DataItemIndex
        {
            get { return _index; }
        }

        /// <summary>
        /// The displayed index of the containing data item.
        /// </summary>
        public int DisplayIndex
        {
            get { return _index; }
        }

        #endregion
    }
}
