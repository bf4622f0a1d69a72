/*
 * Exports and imports translatable menu names and descriptions through an XLIFF skeleton. For
 * export, Data loads the menu rows for this object's language on first use, and
 * SerializeXliffSkeleton writes one group per menu with Title and Description subgroups. For
 * import, DeserializeXliffSkeleton replaces the cached rows with those parsed from the skeleton.
 * UpdateData then writes each row into the target language, but only for menus the current user is
 * permitted to access. UpdateData reads the field and not the loading Data property, so
 * DeserializeXliffSkeleton must run first.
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
    internal class LocalizableMenu : ILocalizable
    {
        private EkRequestInformation requestInfo;
        /// <summary>
        /// Filled either from the database on the first read of Data or by
        /// DeserializeXliffSkeleton, which throws away whatever was there.
        /// </summary>
        private MenusDataSet.MenuLocalizationTableDataTable data;

        public LocalizableMenu(EkRequestInformation reqInfo, Jallavik.Cms.Localization.LocalizableCmsObjectType translatableType, long id, int languageId)
        {
            this.requestInfo = reqInfo;
            Id = id;
            LanguageId = languageId;
        }

        private MenusDataSet.MenuLocalizationTableDataTable Data
        {
            get
            {
                if (null == this.data)
                {
                    data = GetMenuData(LanguageId);
                }
                return this.data;
            }
        }

        public long Id { get; private set; }

        public int LanguageId { get; private set; }

        /// <summary>
        /// "Menus" is returned only when Id is -1, the case where this object stands for all menus;
        /// any other id gives an empty title.
        /// </summary>
        public string Title
        {
            get
            {
                if (-1 != Id)
                {
                    return string.Empty;
                }
                return "Menus";
            }
        }

        public virtual object DataObject
        {
            get
            {
                return Data;
            }
        }

        /// <summary>
        /// Reading this property loads the data from the database if it is not cached yet.
        /// </summary>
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
                return Jallavik.Cms.LocalizationJobDataSet.LocalizationSkeletonRow.Types.MenuInfo;
            }
        }

        public string TypeAbbrev
        {
            get { return "menu"; }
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
            StringBuilder sb = new StringBuilder();
            try
            {
                // Enumerating Data triggers the database load on first use.
                foreach (MenusDataSet.MenuLocalizationTableRow menu in Data)
                {
                    StringBuilder sb2 = new StringBuilder();

                    // The null check on the column comes first, because reading a DBNull column
                    // through the typed property would throw; empty names are skipped as well.
                    if (!menu.IsMenuNameNull() && null != menu.MenuName && menu.MenuName.Length > 0)
                    {
                        sb2.Append("<xlf:group resname=\"Title\" maxwidth=\"75\" size-unit=\"char\"><skeleton>");
                        sb2.Append(XliffSkeleton.MakeTextSafe(menu.MenuName));
                        sb2.AppendLine("</skeleton></xlf:group>");
                    }

                    if (!menu.IsMenuDescriptionNull() && null != menu.MenuDescription && menu.MenuDescription.Length > 0)
                    {
                        sb2.Append("<xlf:group resname=\"Description\" maxwidth=\"255\" size-unit=\"char\"><skeleton>");
                        sb2.Append(XliffSkeleton.MakeTextSafe(menu.MenuDescription));
                        sb2.AppendLine("</skeleton></xlf:group>");
                    }

                    // A menu with neither a name nor a description gets no group at all. For
                    // example, menu 12 named "Main" with no description becomes an outer group
                    // resname="12" that holds only the Title subgroup.
                    if (sb2.Length > 0)
                    {
                        sb.Append("<xlf:group resname=\"");
                        sb.Append(menu.MenuID);
                        sb.AppendLine("\" tellara:required=\"false\">");
                        sb.Append(sb2);
                        sb.AppendLine("</xlf:group>");
                    }
                }
            }
            catch (Exception exc)
            {
                // Any failure goes to EkException.ThrowException; if that call returns, the text
                // built so far is returned.
                EkException.ThrowException(exc);
            }
            return sb.ToString();
        }



        public LocalizableCmsObjectType LocalizableType
        {
            get
            {
                return Jallavik.Cms.Localization.LocalizableCmsObjectType.Menu;
            }
        }

        public DateTime DateModified
        {
            get { return DateTime.MaxValue; } // forces the menu to always be redeserialized
        }

        public void DeserializeXliffSkeleton(XliffSkeleton skeleton)
        {
            // Starts from a fresh table, so any source rows loaded earlier are dropped before the
            // skeleton is parsed.
            data = new MenusDataSet.MenuLocalizationTableDataTable();

            MenusDataSet.MenuLocalizationTableDataTable dt = data;
            long id = 0;
            string name = null;
            string desc = null;
            XPathNodeIterator xni = null;
            int count = 0;

            try
            {
                // Selects the outer per-menu groups. The Title and Description subgroups are then
                // read relative to each one.
                xni = skeleton.Select(skeleton.XliffBody, "xlf:group[@resname]");

                if (null != xni)
                {
                    count = xni.Count;

                    for (int i = 0; i < count; i++)
                    {
                        xni.MoveNext();
                        // The resname is read as the menu id, with 0 as the fallback value.
                        id = skeleton.GetValueAsLong(xni.Current, "@resname", 0);
                        name = skeleton.GetValueAsString(xni.Current, "xlf:group[@resname='Title']/skeleton", string.Empty);
                        desc = skeleton.GetValueAsString(xni.Current, "xlf:group[@resname='Description']/skeleton", string.Empty);

                        // A missing Title or Description subgroup is stored as an empty string, so
                        // UpdateData writes an empty value for that field.
                        dt.AddMenuLocalizationTableRow(id, name, desc);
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
            // Uses the field directly, so only rows placed there by DeserializeXliffSkeleton, or
            // loaded earlier by Data, are written.
            MenusDataSet.MenuLocalizationTableDataTable dt = data;
            try
            {
                MenusDataSetTableAdapters.MenuLocalizationTableAdapter menuContentTA = new MenusDataSetTableAdapters.MenuLocalizationTableAdapter(requestInfo.ConnectionStringSettings);
                long userId = requestInfo.UserId;
                string firstName = string.Empty;
                string lastName = string.Empty;
                // The user's names are fetched once and passed with every menu update below.
                LocalizationCommon.GetUserName(requestInfo, out lastName, out firstName);
                MenusDataSet.MenuLocalizationTableDataTable permittedMenuTable = null;
                // The permitted menus are fetched once for this user, and every deserialized row
                // is checked against this table.
                permittedMenuTable = menuContentTA.GetMenusPermitted(userId, requestInfo.UniqueId);

                foreach (MenusDataSet.MenuLocalizationTableRow row in dt)
                {
                    try
                    {
                        // Rows for menus the user may not access are skipped without notice. An
                        // IndexOutOfRangeException skips only the current row; any other error
                        // ends the loop through the outer catch.
                        if (null != permittedMenuTable.FindByMenuID(row.MenuID))
                        {
                            menuContentTA.UpdateTranslatedMenu(row.MenuID, row.MenuName, row.MenuDescription,
                                sourceLanguageId, LanguageId, firstName, lastName, userId);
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
        /// The same language is passed as both the source language and the content language of the
        /// query.
        /// </summary>
        private MenusDataSet.MenuLocalizationTableDataTable GetMenuData(int sourceLanguageId)
        {
            int contentLanguage = sourceLanguageId;
            MenusDataSetTableAdapters.MenuLocalizationTableAdapter menuLocalTA = new MenusDataSetTableAdapters.MenuLocalizationTableAdapter(requestInfo.ConnectionStringSettings);

            return menuLocalTA.GetDataForTranslation(sourceLanguageId, contentLanguage, requestInfo.UserId, requestInfo.UniqueId);
        }
    }
}
