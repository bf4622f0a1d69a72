/*
 * Context menu contract that holds strategies, adds and removes them, and returns them as a
 * collection. It raises events while its collection is initializing and after it has changed.
 */
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    public interface IContextMenu
    {
        bool IsAssociated { get; set; }

        event EditorCollectionChangedHandler CollectionChangedEvent;
        event InitializingEditorCollectionHandler InitializingCollectionEvent;

        void Add(IContextMenuStrategy contextMenuStrategy);
        void Remove(IContextMenuStrategy contextMenuStrategy);

        ICollection<IContextMenuStrategy> RetrieveStrategies();
    }
}
