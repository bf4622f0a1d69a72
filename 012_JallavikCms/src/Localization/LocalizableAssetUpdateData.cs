/*
 * Adds a Status string to the fields inherited from AssetUpdateData.
 */
using System;

namespace Jallavik.Cms.Localization
{
    [Serializable]
    public class LocalizableAssetUpdateData : AssetUpdateData
    {
        #region Public Properties

        public string Status { get; set; }

        #endregion
    }
}
