/*
 * Tree data processor that holds another ITreeDataProcessor as InnerProcessor, so processors can
 * form a chain over the same node collection.
 */
using Jallavik.Cms.Framework.UI.Tree;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    public interface ITreeDataProcessor
    {
        ITreeDataProcessor InnerProcessor { get; set; }

        TreeNodeCollection Process(TreeNodeCollection data, TreeDataContext context, object flatData);
    }
}
