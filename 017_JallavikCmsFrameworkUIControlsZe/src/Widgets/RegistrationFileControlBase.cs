using Jallavik.Cms.Interfaces.Context;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// Base class for all EkAssetRegistrationControls which
    /// mandate a particular file or folder path.
    /// </summary>
    public abstract class RegistrationFileControlBase : RegistrationControlBase
    {
        /// <summary>
        /// Constructor.
        /// </summary>
        public RegistrationFileControlBase()
            : base()
        {
            // Aggregation is on by default. It must be set to false explicitly for files to be
            // registered one at a time.
            Aggregate = true;
        }

        /// <summary>
        /// The path of the asset file or folder to place in the global UI File Area.
        /// </summary>
        public string Path 
        { 
            get; 
            set; 
        }

        /// <summary>
        /// Whether or not to aggregate all registered files / folders
        /// into a single file.
        /// </summary>
        public bool Aggregate 
        {
            get;
            set; 
        }
    }
}
