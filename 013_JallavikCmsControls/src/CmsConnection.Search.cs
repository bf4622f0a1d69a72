namespace Jallavik.Cms.Controls
{
    using System;
    using System.Collections.Specialized;
    using System.Text;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.RulesEngine;

    /// <summary>
    /// The members the search, index search, calendar, form and business-rule controls call: each
    /// hands on to ApplicationAPI (008), the APIs of 004 or the rules engine (020).
    /// </summary>
    public partial class CmsConnection
    {
        /// <summary>The search box: the public search form of 004's CustomFields, posting to the results page.</summary>
        public StringBuilder SearchBlock(string startingFolder, bool recursive, int textBoxSize, int maxCharacters, string buttonImageSrc,
            string buttonText, string fontFace, string fontColor, string fontSize, bool horizontal, int languageId, bool showExtendedSearch,
            bool enableAdvancedLink, bool enableContentBtn, bool enableContent, bool enableFormsBtn, bool enableForms,
            bool enableDMSAssetsBtn, bool enableDMSAssets, bool enableLibImagesBtn, bool enableLibImages, bool enableLibFilesBtn,
            bool enableLibFiles, bool enableLibHyperlinksBtn, bool enableLibHyperlinks, bool enableArchivedBtn, bool enableArchived,
            string targetFolderDescriptionList, bool enableContentFieldset, string contentFieldsetLegend, bool enableLibraryFieldset,
            string libraryFieldsetLegend, bool enableFolderFieldset, string folderFieldsetLegend, bool enableCallBack,
            bool removeTeaserHtml, int maxTeaserLength, bool showSearchOptions, string formName, string targetPage)
        {
            SearchAssetDispayRequest request = new SearchAssetDispayRequest();
            request.ButtonText = buttonText;
            request.ButtonImageSrc = buttonImageSrc;
            request.BeginFontInfo = string.Empty;
            request.EndFontInfo = string.Empty;
            request.StartingFolder = startingFolder;
            request.TextBoxSize = textBoxSize;
            request.TextBoxMaxChars = maxCharacters;
            request.DynamicIncludeAssetTypes = true;
            request.LangugeID = languageId > 0 ? languageId : api.ContentLanguage;
            request.Recursive = recursive;
            request.Horizontal = horizontal;
            request.FontFace = fontFace;
            request.FontColor = fontColor;
            request.FontSize = fontSize;
            request.TargetPage = targetPage;
            request.ShowSearchableProperties = showExtendedSearch;
            return CustomFields.WritePublicSearchEx(request, enableAdvancedLink, enableContentBtn, enableContent, enableFormsBtn, enableForms,
                enableDMSAssetsBtn, enableDMSAssets, enableLibImagesBtn, enableLibImages, enableLibFilesBtn, enableLibFiles,
                enableLibHyperlinksBtn, enableLibHyperlinks, enableArchivedBtn, enableArchived, targetFolderDescriptionList,
                enableContentFieldset, contentFieldsetLegend, enableLibraryFieldset, libraryFieldsetLegend, enableFolderFieldset,
                folderFieldsetLegend, enableCallBack, removeTeaserHtml, maxTeaserLength, formName);
        }

        /// <summary>The index search form of a smart form configuration (ApplicationAPI.ecmIndexSearch).</summary>
        public string IndexSearchBlock(long xmlConfigId, long folderId, bool recursive, string buttonText, string formName, bool showCategories,
            string labelSelect, string labelEqual, string labelLessThan, string labelGreaterThan, string labelBetween, string labelExactPhrase,
            string labelContains, string labelInputNumber, string labelInputDate, string labelOn, string labelBefore, string labelAfter,
            string labelDateBetween, string buttonImageSrc)
        {
            return api.ecmIndexSearch(xmlConfigId, folderId, recursive, formName, showCategories, buttonText, labelSelect, labelEqual,
                labelLessThan, labelGreaterThan, labelBetween, labelExactPhrase, labelContains, labelInputNumber, labelInputDate,
                labelOn, labelBefore, labelAfter, labelDateBetween, buttonImageSrc);
        }

        /// <summary>The values a smart form field (its XPath) holds in the folder's content, for the index search's lists.</summary>
        public string[] IndexGetDropDownList(long xmlConfigId, string xpath, long folderId, bool recursive)
        {
            return api.IndexGetDropDownList(xmlConfigId, xpath, folderId, recursive);
        }

        /// <summary>A calendar's events between two dates, as XML or rendered for the display named.</summary>
        public string ShowCalendar(long calendarId, int languageId, string displayType, DateTime startDate, DateTime endDate,
            long highlightEventId, long highlightEventTypeId, bool showXml)
        {
            if (languageId > 0)
            {
                api.ContentLanguage = languageId;
            }
            if (showXml)
            {
                return api.outputRawEventCalendarXML(calendarId, startDate, endDate, highlightEventId, highlightEventTypeId);
            }
            return api.OutputRenderedCalendarHTML(calendarId, displayType, startDate, endDate, highlightEventId, highlightEventTypeId);
        }

        /// <summary>A form's markup with its fields prefilled (ApplicationAPI.ecmFormBlock).</summary>
        public string ShowFormBlock(long formId, bool includeTags, int languageId, int postBack, bool isPoll, NameValueCollection formPostBackData,
            FormFieldDataItem[] items, FormFieldList fieldList)
        {
            if (languageId > 0)
            {
                api.ContentLanguage = languageId;
            }
            return api.ecmFormBlock(formId, includeTags, string.Empty, null, (EkEnumeration.DefaultOrBool)postBack, isPoll, formPostBackData, items, fieldList);
        }

        /// <summary>A form's fields in a language (-1: the current one).</summary>
        public FormFieldList GetFormFieldList(long formId, int languageId)
        {
            if (languageId > 0)
            {
                contentapi.ContentLanguage = languageId;
            }
            return contentapi.GetFormFieldList(formId);
        }

        /// <summary>A business rule set with its rules, by id.</summary>
        public RuleSet GetRulesetByID(long id)
        {
            return new RuleSet(api.RequestInformationRef, id);
        }

        /// <summary>A business rule set with its rules, by its identifier.</summary>
        public RuleSet GetRulesetByIdentifier(string identifier)
        {
            RuleSet ruleSet = new RuleSet(api.RequestInformationRef);
            ruleSet.LoadRuleSetbyString(identifier);
            return ruleSet;
        }

        /// <summary>The library entry of a content item (a search hit that is a library item).</summary>
        public LibraryData GetLibraryDataByContentID(long contentId)
        {
            return contentapi.GetLibraryItemByContentID(contentId);
        }
    }
}
