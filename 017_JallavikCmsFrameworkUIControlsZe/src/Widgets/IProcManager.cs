/*
 * Contract that collects ITreeDataProcessor instances and runs them over a tree node collection,
 * passing a context and flat data.
 */
using Jallavik.Cms.Framework.UI.Tree;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    public interface IProcManager<T> where T : class, ITreeNode, new()
    {
        void AddProcessor(ITreeDataProcessor processor);

        TreeNodeCollection Process(TreeNodeCollection data, TreeDataContext context, object flatData);
    }
}
