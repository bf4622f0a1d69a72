using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using Jallavik.Cms;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Settings.Mobile
{
	/// <summary>
    /// Allows management of the AdaptiveImageSetting options.
    /// This object is fed to the Device Framework to control server side caching of AdaptiveImages.
    /// </summary>
    [Serializable]
    public class AdaptiveImageSettingData : CmsData<AdaptiveImageSettingData>
    {
        /// <summary>
        /// Property for getting the save threshold size.
        /// </summary>
        public long ImageSizeThresholdKB { get; set; }

        /// <summary>
        /// Property for getting the save Level1 Cache Size
        /// </summary>
        public int Level1CacheSize { get; set; }

        /// <summary>
        /// Property for getting the save Level2 Cache Size.
        /// </summary>
        public int Level2CacheSize { get; set; }

        /// <summary>
        /// Property for getting the save Level2 Cache Item Threshold Size.
        /// </summary>
        public int Level2CacheItemThresholdKB { get; set; }

        /// <summary>
        /// Property for getting the save Enable L2 Caching Flag
        /// </summary>
        public bool EnableL2Caching { get; set; }

		/// <summary>
		/// Property for setting and clearing the Direct Access Query String
		/// </summary>
		public string DirectAccessQueryString { get; set; }

        /// <summary>
        /// List of folder paths to include when performing adaptive rewrite.
        /// </summary>
        public List<string> IncludePathList { get; set; }
        /// <summary>
        /// Hidden from IntelliSense but still public and settable.
        /// </summary>
        [EditorBrowsable (EditorBrowsableState.Never)]
        public string CacheFolder { get; set; }

    }
}
