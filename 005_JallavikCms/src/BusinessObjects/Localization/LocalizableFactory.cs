/*
 * Turns a LocalizableCmsObjectType into the matching ILocalizable wrapper class, built from the
 * request info, object id and language id. The item-based overload takes the type and id from a
 * LocalizableItem and then attaches that item to the new object. L10nManager.GetListByState uses
 * that overload on each listed export item and filters the results by their localization state.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Localization;
using System;

namespace Jallavik.Cms.BusinessObjects.Localization
{
    /// <summary>
    /// Creates a concreate type of ILocalizale object
    /// </summary>
    static internal class LocalizableFactory
    {
        /// <summary>
        /// Creates a concreate object based on the type provided
        /// </summary>
        /// <param name="reqInfo">EkRequestInformation</param>
        /// <param name="translatableType">LocalizableCmsObjectType</param>
        /// <param name="id">long</param>
        /// <param name="languageId">int</param>
        /// <returns>ILocalizable</returns>
        public static ILocalizable Create(EkRequestInformation reqInfo, LocalizableCmsObjectType translatableType, long id, int languageId)
        {
            // Stays null only until one of the cases below assigns it; cases that do not assign it
            // throw instead, so a null is never returned.
            ILocalizable localizable = null;

            switch (translatableType)
            {
                case LocalizableCmsObjectType.Content:
                    localizable = new LocalizableContent(reqInfo, translatableType, id, languageId); break;

                case LocalizableCmsObjectType.DmsAsset:
                    localizable = new LocalizableDmsAsset(reqInfo, translatableType, id, languageId); break;

                case LocalizableCmsObjectType.ContentVersion:
                    localizable = new LocalizableContentHistory(reqInfo, translatableType, id, languageId); break;

                case LocalizableCmsObjectType.DmsAssetVersion:
                    localizable = new LocalizableDmsAssetHistory(reqInfo, translatableType, id, languageId); break;

                // SmartForm is a named type with no wrapper class, so it raises
                // NotSupportedException rather than the ArgumentOutOfRangeException that the
                // default case gives to unlisted values.
                case LocalizableCmsObjectType.SmartForm:
                    throw new NotSupportedException();

                case LocalizableCmsObjectType.Folder:
                    localizable = new LocalizableFolder(reqInfo, translatableType, id, languageId); break;

                case LocalizableCmsObjectType.Menu:
                    localizable = new LocalizableMenu(reqInfo, translatableType, id, languageId); break;

                case LocalizableCmsObjectType.MenuItem:
                    localizable = new LocalizableMenuItem(reqInfo, translatableType, id, languageId); break;

                case LocalizableCmsObjectType.Taxonomy:
                    localizable = new LocalizableTaxonomy(reqInfo, translatableType, id, languageId); break;

                case LocalizableCmsObjectType.Product:
                    localizable = new LocalizableProduct(reqInfo, translatableType, id, languageId); break;

                // Reached by any value with no case above, such as an integer cast to the enum
                // that matches no named member.
                default:
                    throw new ArgumentOutOfRangeException("TranslatableType", "Unknown LocalizableCmsObjectType");
            }

            return localizable;
        }

        /// <summary>
        /// Create a LocalizbleXXX concrete type instance based taht that provided in list
        /// </summary>
        /// <param name="reqInfo">EkRequestInformation</param>
        /// <param name="item">LocalizableItem</param>
        /// <param name="languageId">int</param>
        /// <returns>LocalizableXXX as ILocalizable</returns>
        public static ILocalizable Create(EkRequestInformation reqInfo, LocalizableItem item, int languageId)
        {
            // Any exception from the switch escapes here before the item is attached, which ends a
            // caller's loop, such as the one in GetListByState, partway through.
            ILocalizable result = Create(reqInfo, item.LocalizableType, item.Id, languageId);
            // Set only after construction, so the concrete constructors cannot read the export
            // item.
            result.LocalizableExportItem = item;
            return result; 
        }
    }
}
