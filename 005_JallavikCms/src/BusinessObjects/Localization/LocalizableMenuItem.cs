/*
 * Exports and imports translatable menu item titles and descriptions through an XLIFF skeleton.
 * For export, Data loads the items for this object's language, fills in some empty titles from
 * each item's full record, and writes one group per item tagged with its parent menu id. For
 * import, DeserializeXliffSkeleton rebuilds the rows from the skeleton. UpdateData then looks up
 * each item's menu in the database and checks the user's permission for it. If the parent menu has
 * no row in the target language, UpdateData creates one from the source texts, and only then
 * writes the item's translation. DeserializeXliffSkeleton must run before UpdateData, which reads
 * the field directly.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml.XPath;
using System.Data;
using System.Xml;
using Jallavik.Cms;
using Jallavik.Cms.Localization;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.BusinessObjects.Localization
{
    internal class LocalizableMenuItem : ILocalizable
    {
        private EkRequestInformation requestInfo;
        /// <summary>
        /// Holds either the rows loaded through Data or the rows parsed by
        /// DeserializeXliffSkeleton, whichever was set last.
        /// </summary>
        private MenusDataSet.MenuItemLocalizationTableDataTable data;

        public LocalizableMenuItem(EkRequestInformation reqInfo, Jallavik.Cms.Localization.LocalizableCmsObjectType translatableType, long id, int languageId)
        {
            this.requestInfo = reqInfo;
            Id = id;
            LanguageId = languageId;
        }

        private MenusDataSet.MenuItemLocalizationTableDataTable Data
        {
            get
            {
                if (null == this.data)
                {
                    data = GetMenuItemData(LanguageId);
                }
                return this.data;
            }
        }

        public long Id { get; private set; }

        public int LanguageId { get; private set; }

        public string Title
        {
            get
            {
                // "Menu Items" only when Id is -1; any other id gives an empty title.
                if (-1 != Id)
                {
                    return string.Empty;
                }
                return "Menu Items";
            }
        }

        public virtual object DataObject
        {
            get
            {
                return Data;
            }
        }

        public int ItemCount
        {
            get
            {
                if (null != Data)
                {
                    return Data.Count;
                }
                return 0;
            }
        }

        public Jallavik.Cms.LocalizationJobDataSet.LocalizationSkeletonRow.Types SkeletonType
        {
            get
            {
                return Jallavik.Cms.LocalizationJobDataSet.LocalizationSkeletonRow.Types.MenuItemInfo;
            }
        }

        public string TypeAbbrev
        {
            get { return "mnui"; }
        }

        public List<NameValueString> Properties
        {
            get { return null; }
        }

        public List<ReferenceFile> ReferenceFiles
        {
            get { return null; }
        }

        public List<NoteData> Notes
        {
            get { return null; }
        }

        public List<CountUnit> Counts
        {
            get { return null; }
        }

        public LocalizationState LocalizationState
        {
            get { return LocalizationState.Pending; }
        }

        public Jallavik.Cms.Localization.LocalizableItem LocalizableExportItem { get; set; }

        public bool NeedsTranslationToLanguage(int targetLanguageId)
        {
            // If the target language is the same language as the source, there's no need to translate it.
            return LanguageId != targetLanguageId;
        }

        public string SerializeXliffSkeleton(XliffSkeleton skeleton)
        {
            int count = 0;
            StringBuilder sb = new StringBuilder();
            try
            {
                // Enumerating Data loads and post-processes the items on first use; see
                // UpdateMenuItemTitle.
                foreach (MenusDataSet.MenuItemLocalizationTableRow menu in Data)
                {
                    // An IndexOutOfRangeException while writing one item skips only that item; it
                    // does not abort the export.
                    try
                    {
                        StringBuilder sb2 = new StringBuilder();

                        if (!menu.IsItemTitleNull() && null != menu.ItemTitle && menu.ItemTitle.Length > 0)
                        {
                            sb2.Append("<xlf:group resname=\"Title\" maxwidth=\"75\" size-unit=\"char\"><skeleton>");
                            sb2.Append(XliffSkeleton.MakeTextSafe(menu.ItemTitle));
                            sb2.AppendLine("</skeleton></xlf:group>");
                        }

                        if (!menu.IsItemDescriptionNull() && null != menu.ItemDescription && menu.ItemDescription.Length > 0)
                        {
                            sb2.Append("<xlf:group resname=\"Description\" maxwidth=\"255\" size-unit=\"char\"><skeleton>");
                            sb2.Append(XliffSkeleton.MakeTextSafe(menu.ItemDescription));
                            sb2.AppendLine("</skeleton></xlf:group>");
                        }

                        // Unlike menus, every item gets an outer group even when both texts are
                        // empty, and the group carries the parent menu id. For example, item 40 in
                        // menu 7 titled "Home" gives resname="40" tellara:menuid="7" around a
                        // Title subgroup.
                        sb.Append("<xlf:group resname=\"");
                        sb.Append(menu.id);
                        sb.AppendLine("\" tellara:menuid=\"" + menu.MenuID + "\">");
                        sb.Append(sb2);
                        sb.AppendLine("</xlf:group>");
                        ++count;
                    }
                    catch (IndexOutOfRangeException) { }

                }
            }
            catch (Exception exc)
            {
                EkException.ThrowException(exc);
            }
            return sb.ToString();
        }

        public LocalizableCmsObjectType LocalizableType
        {
            get
            {
                return Jallavik.Cms.Localization.LocalizableCmsObjectType.MenuItem;
            }
        }

        public DateTime DateModified
        {
            get { return DateTime.MaxValue; } // forces the menu item to always be redeserialized
        }

        public void DeserializeXliffSkeleton(XliffSkeleton skeleton)
        {
            // The previous rows are discarded; the table now holds only what the skeleton
            // contains.
            data = new MenusDataSet.MenuItemLocalizationTableDataTable();

            MenusDataSet.MenuItemLocalizationTableDataTable dt = data;
            long id = 0;
            long menuId = 0;
            string name = null;
            string desc = null;
            XPathNodeIterator xni = null;
            int count = 0;

            try
            {
                xni = skeleton.Select(skeleton.XliffBody, "xlf:group[@resname]");

                if (null != xni)
                {
                    count = xni.Count;

                    for (int i = 0; i < count; i++)
                    {
                        xni.MoveNext();
                        // The resname is read as the item id, falling back to 0.
                        id = skeleton.GetValueAsLong(xni.Current, "@resname", 0);
                        // Missing menuid reads as 0. UpdateData looks the parent menu up by item id
                        // and source language in any case.
                        menuId = skeleton.GetValueAsLong(xni.Current, "@tellara:menuid", 0);
                        name = skeleton.GetValueAsString(xni.Current, "xlf:group[@resname='Title']/skeleton", string.Empty);
                        desc = skeleton.GetValueAsString(xni.Current, "xlf:group[@resname='Description']/skeleton", string.Empty);

                        // Each row is stamped with this object's LanguageId, the language the
                        // translation will be written in.
                        dt.AddMenuItemLocalizationTableRow(name, desc, id, LanguageId, menuId);
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(ex);
            }
        }

        public void UpdateData(int sourceLanguageId)
        {
            MenusDataSet.MenuItemLocalizationTableDataTable dt = data;
            try
            {
                MenusDataSetTableAdapters.MenuLocalizationTableAdapter menuTA = new MenusDataSetTableAdapters.MenuLocalizationTableAdapter(requestInfo.ConnectionStringSettings);
                MenusDataSetTableAdapters.MenuItemLocalizationTableAdapter menuItemTA = new MenusDataSetTableAdapters.MenuItemLocalizationTableAdapter(requestInfo.ConnectionStringSettings);
                long userId = requestInfo.UserId;
                string firstName = string.Empty;
                string lastName = string.Empty;
                // The user's names are needed only when a parent menu has to be created, so they
                // are fetched lazily, at most once per call.
                bool bFirstTimeThru = false;
                MenusDataSet.MenuLocalizationTableDataTable permittedMenuTable = null;
                MenusDataSet.MenuLocalizationTableRow menuRow = null;
                // Starts at -1 so the first row always triggers a lookup. Later rows repeat the
                // lookup only when the menu id changes. For example, items in menus 7, 7, 9, 7
                // cause three lookups: 7, 9 and 7 again.
                long lastMenuId = -1;

                permittedMenuTable = menuTA.GetMenusPermitted(userId, requestInfo.UniqueId);
                MenusDataSet.MenuLocalizationTableDataTable menu = null;

                foreach (MenusDataSet.MenuItemLocalizationTableRow row in dt)
                {
                    try
                    {
                        // The item's own menu decides the permission, not the menu id the file names.
                        row.MenuID = System.Convert.ToInt64(menuItemTA.GetMenuID(row.id, sourceLanguageId));

                        // When the id matches the previous row, menuRow still holds that menu's
                        // lookup result, permitted or null.
                        if (row.MenuID != lastMenuId)
                        {
                            menuRow = permittedMenuTable.FindByMenuID(row.MenuID);
                            lastMenuId = row.MenuID;

                            // A null menuRow means the menu is not permitted. It stays null for
                            // the following items of the same menu, so those are skipped as well.
                            if (null != menuRow)
                            {
                                // If the menu data does not exist for the translated language, we create an entry to
                                // avoid a data integrity issue.
                                menu = menuTA.GetDataByID(row.MenuID, LanguageId);
                                // No row exists for the menu in the target language, so one is
                                // created before the item is written.
                                if (null == menu || 0 == menu.Count)
                                {
                                    // This name is used if the source language has no row for the
                                    // menu or its name is null; for example, menu 7 becomes
                                    // "Menu7".
                                    string menuName = string.Format("Menu{0}", row.MenuID);
                                    string menuDescription = string.Empty;
                                    menu = menuTA.GetDataByID(row.MenuID, sourceLanguageId);
                                    if (null != menu && 0 < menu.Count)
                                    {
                                        MenusDataSet.MenuLocalizationTableRow tempRow = menu[0];
                                        if (!tempRow.IsMenuNameNull())
                                        {
                                            menuName = tempRow.MenuName;
                                        }
                                        if (!tempRow.IsMenuDescriptionNull())
                                        {
                                            menuDescription = tempRow.MenuDescription;
                                        }
                                    }
                                    // The names are fetched once, and only when the first parent
                                    // menu is created.
                                    if (!bFirstTimeThru)
                                    {
                                        LocalizationCommon.GetUserName(requestInfo, out lastName, out firstName);
                                        bFirstTimeThru = true;
                                    }
                                    // The new target-language menu row receives the untranslated
                                    // source name and description.
                                    menuTA.UpdateTranslatedMenu(row.MenuID,
                                                                menuName,
                                                                menuDescription,
                                                                sourceLanguageId, LanguageId, firstName, lastName, userId);
                                }
                            }
                        }
                        // Whether the item is written depends on the permission of the menu it
                        // belongs to in the database.
                        if (null != menuRow)
                        {
                            menuItemTA.UpdateTranslatedMenuItem(row.id, row.ItemTitle, row.ItemDescription,
                                sourceLanguageId, LanguageId);
                        }
                    }
                    catch (IndexOutOfRangeException) { }
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(ex);
            }
        }

        /// <summary>
        /// The language is passed as the content language, so the items come in this object's
        /// language before their titles are completed.
        /// </summary>
        private MenusDataSet.MenuItemLocalizationTableDataTable GetMenuItemData(int sourceLanguageId)
        {
            MenusDataSetTableAdapters.MenuItemLocalizationTableAdapter menuItemLocalTA = new MenusDataSetTableAdapters.MenuItemLocalizationTableAdapter(requestInfo.ConnectionStringSettings);
            return UpdateMenuItemTitle(menuItemLocalTA.GetDataByContentLanguage(sourceLanguageId));
        }

        /// <summary>
        /// Fills in empty titles in place and returns the same table. Each row with an empty title
        /// costs one GetMenuItemByID call.
        /// </summary>
        private MenusDataSet.MenuItemLocalizationTableDataTable UpdateMenuItemTitle(MenusDataSet.MenuItemLocalizationTableDataTable menuItemDataTable)
        {
            Jallavik.Cms.Content.EkContent ekContent = new Jallavik.Cms.Content.EkContent(requestInfo);
            Microsoft.VisualBasic.Collection collMenuItem = new Microsoft.VisualBasic.Collection();
            DataTable dt = menuItemDataTable;

            // Matches titles equal to the empty string; in a DataTable filter, a comparison with a
            // DBNull value is never true, so null titles are not matched.
            foreach (DataRow drItem in dt.Select("ItemTitle = ''"))
            {
                collMenuItem = ekContent.GetMenuItemByID((long)drItem["MenuID"], (long)drItem["ID"], false);
                // Only items whose ItemType is 1 take their title from the full record. Others
                // keep the empty title, and SerializeXliffSkeleton then writes no Title subgroup
                // for them.
                if (Convert.ToInt16(collMenuItem["ItemType"]) == 1)
                {
                    drItem["ItemTitle"] = collMenuItem["ItemTitle"];
                }
            }
            // Marks the filled-in titles as unchanged, so the table does not hold them as pending
            // edits.
            dt.AcceptChanges();
            // dt is the same object that was passed in, so the cast back always succeeds.
            return (MenusDataSet.MenuItemLocalizationTableDataTable)dt;
        }
    }
}
