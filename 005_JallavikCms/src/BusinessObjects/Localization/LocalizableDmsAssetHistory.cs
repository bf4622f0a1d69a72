/*
 * Wraps one history entry of a DMS asset so the localization code can read it. The base is always
 * built with the DmsAsset type and id -1, and the id passed in is kept as historyId. Data loads
 * and caches the content for that history id under this object's language, and uses the base data
 * when historyId is -1. Id and LocalizationState both read from that loaded content.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Localization;

namespace Jallavik.Cms.BusinessObjects.Localization
{
    internal class LocalizableDmsAssetHistory : LocalizableDmsAsset
    {
        private ContentData contentData = null;
        private LocalizationState locState = LocalizationState.NotLocalized;
        private long historyId = -1;

        /// <summary>
        /// The translatableType argument is not passed on; the base always gets DmsAsset and id -1,
        /// and id is kept only as the history id.
        /// </summary>
        public LocalizableDmsAssetHistory(EkRequestInformation reqInfo, LocalizableCmsObjectType translatableType, long id, int languageId)
            : base(reqInfo, LocalizableCmsObjectType.DmsAsset, -1, languageId)
        {
            this.historyId = id;
        }

        protected override ContentData Data
        {
            get
            {
                if (this.historyId > -1)
                {
                    if (this.contentData == null)
                    {
                        LocalizationCommon.UsingLanguage(requestInfo, LanguageId,
                            delegate()
                            {
                                // If the load throws, the error is swallowed and contentData stays
                                // null, so Data returns null and the next read tries the load
                                // again.
                                try
                                {
                                    this.contentData = LocalizableContentHistory.GetContentByHistoryId(this.historyId, this.contentApi);
                                }
                                catch
                                {
                                }
                                return;
                            });
                    }
                    return contentData;
                }

                return base.Data;
            }
        }

        public override long Id
        {
            get
            {
                if (this.historyId > -1 && Data != null)
                {
                    return Data.Id;
                }

                return base.Id;
            }
        }

        public override LocalizationState LocalizationState
        {
            get
            {
                // NotLocalized also marks "not yet computed", so if the lookup itself returns
                // NotLocalized it runs again on every read.
                if (this.locState == LocalizationState.NotLocalized)
                {
                    locState = locObj.GetContentLocalizationState(LocalizableCmsObjectType.DmsAssetHistory, historyId, Data);
                }

                return this.locState;
            }
        }
    }
}
