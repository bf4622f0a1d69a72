/*
 * Builds a chain of tree processors and runs it. The constructor seeds the chain with the given
 * default or a TreeBaseDataProcessor<T>, and Process hands the data to the most recently added
 * processor.
 */
using Jallavik.Cms.Framework.UI.Tree;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    public class ProcManager<T> : IProcManager<T> where T : class, ITreeNode, new()
    {
        private ITreeDataProcessor _topProcessor;

        public ProcManager(ITreeDataProcessor defaultProcessor = null)
        {
            AddProcessor(defaultProcessor ?? new TreeBaseDataProcessor<T>());
        }

        /// <summary>
        /// Each new processor wraps the current top, so the last one added runs its pre-step first
        /// and its post-step last.
        /// </summary>
        public virtual void AddProcessor(ITreeDataProcessor processor)
        {
            processor.InnerProcessor = _topProcessor;
            _topProcessor = processor;
        }

        public virtual TreeNodeCollection Process(TreeNodeCollection data, TreeDataContext context, object flatData = null)
        {
            if (_topProcessor != null)
            {
                return _topProcessor.Process(data, context, flatData);
            }

            return data;
        }
    }
}
