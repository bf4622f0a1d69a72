using System;
using System.Linq;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// Chooses the manager from the request kind: a callback postback, a full postback, or the
    /// first render.
    /// </summary>
    public static class TreeManagerFactory<T> where T : class, Cms.Framework.UI.Tree.ITreeNode, new()
    {
        /// <summary>
        /// The TreeManager retrieves, parses and distributes TreeData from the underlying data source
        /// ex. content, data, translation, etc. It also parses and distributes the request for more
        /// TreeData from client side requests.
        ///
        /// The TreeManager is responsible also for managing the distribution of sub-requests. These
        /// sub-requests may include a combination of getmore operations, expand/collapse, select, create.
        ///
        /// For example, a single user action may result in a .more, a .select and an .expand operation.
        /// </summary>
        /// <param name="iGenericTreeControl"></param>
        /// <returns></returns>
        public static TreeManager<T> GetManager(IGenericTreeControl<T> iGenericTreeControl)
        {
            if (iGenericTreeControl == null)
            {
                // The text is passed as the parameter name, because this overload takes only
                // paramName.
                throw new ArgumentNullException("IGenericTreeControl is required by TreeManager!");
            }
            // IsCallback is checked only inside the postback branch, so a callback that is not
            // also a postback gets the base manager.
            if (iGenericTreeControl.IsPostBack)
            {
                if (iGenericTreeControl.IsCallback)
                {
                    return new CallbackTreeManager<T>(iGenericTreeControl);
                }
                else
                {
                    return new PostbackTreeManager<T>(iGenericTreeControl);
                }
            }
            else
            {
                return new TreeManager<T>(iGenericTreeControl);
            }
        }
    }
}
