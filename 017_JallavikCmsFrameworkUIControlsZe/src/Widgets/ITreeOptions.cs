using System;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// Provides strong-typed access to the additional options that 
    /// can be passed in when creating a TreeControl via a javascript call.
    /// </summary>
    public interface ITreeOptions
    {
        /// <summary>
        /// Data passed in with the options.
        /// </summary>
        string Data { get; set; }
        /// <summary>
        /// UniqueID of the tree control that these options belong to.
        /// </summary>
        string ControlUniqueId { get; set; }

        /// <summary>
        /// Indicates whether the tree should notify it's TreeTemplate that it should command. 
        /// This is used within the context of the tree widget.
        /// </summary>
        bool AutoPostBackOnSelectionChanged { get; set; }

        /// <summary>
        /// Provides a means to specifying a javascript callback before 
        /// initiating the query to the underlying data-store to populate the tree's content. 
        /// </summary>
        String BeforeAjax { get; set; }
    }//eon
}//ens
