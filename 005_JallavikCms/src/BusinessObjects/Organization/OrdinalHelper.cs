using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Jallavik.Cms.Organization;

namespace Jallavik.Cms.BusinessObjects.Organization
{
    internal class OrdinalHelper
    {
        private List<IdOrdinal> _idOrdinals;

        /// <summary>
        /// Retreives a list of ids in proper ordering
        /// </summary>
        /// <param name="menuItemData">Menu item</param>
        /// <param name="siblings">List of objects</param>
        /// <param name="forUseWithSubMenuIdOnly">Change target for DragNDrop with the sub menu Id Only</param>
        /// <returns>string of IDs</returns>
        public string GetOrderedListOfIds(IMenuItemData menuItemData, IList<dynamic> siblings, long forUseWithSubMenuIdOnly = -1)
        {

            // We do not need to sort if there are not more then 1 items
            if (siblings == null || siblings.Count <= 1)
            {
                return null;
            }

            long requestIdToChange = menuItemData.Id;
            if (forUseWithSubMenuIdOnly > -1)
            {
                requestIdToChange = forUseWithSubMenuIdOnly;
            }

            _idOrdinals = ConvertDynamicToIdOrdinal(siblings);
            IdOrdinal requestedObject = FindIdOrdinalById(requestIdToChange);

            // if the ordinals has not been changed we can just get out of here
            if (!HasOrdinalChanged(menuItemData, requestedObject))
            {
                return null;
            }

            if (requestedObject != null)
            {
                var idsWithOutMenuId = FindListWithOutId(requestIdToChange);
                // If the requested ordinal is 0 or 1 (0 because the sub menus start with ordinal 1)
                if (menuItemData.Ordinal <= 1)
                {
                    var ids = new List<long> { menuItemData.Id };
                    ids.AddRange(idsWithOutMenuId);
                    return ConvertListToString(ids);
                }
                // if the requested ordinal is the highest ordinal
                // First we need to get the max ordinal
                long maxOrdinal =
                    _idOrdinals.OrderByDescending(o => o.Ordinal).FirstOrDefault().Ordinal;

                if (maxOrdinal != 0 && menuItemData.Ordinal >= maxOrdinal)
                {
                    var ids = new List<long>();
                    ids.AddRange(idsWithOutMenuId);
                    ids.Add(menuItemData.Id);
                    return ConvertListToString(ids);
                }
                else
                {
                    // We are not having a request to move to Top, Bottom or Zero (DisablePosition)
                    long ordinalInData = requestedObject.Ordinal;
                    IList<IdOrdinal> listToSort =
                        _idOrdinals.Where(o => o.Id != requestIdToChange).ToList();
                    // moving down the list
                    if (ordinalInData > menuItemData.Ordinal || ordinalInData == menuItemData.Ordinal)
                    {
                        return ConvertListToString(MovingDown(menuItemData, listToSort));
                    }
                    return ConvertListToString(MovingUp(menuItemData, listToSort));
                }
            }
            return null;
        }

        /// <summary>
        /// Builds a new List of IdOrdinals
        /// </summary>
        /// <param name="siblings">List as dynamic</param>
        /// <returns>List of converted siblings</returns>
        private static List<IdOrdinal> ConvertDynamicToIdOrdinal(IEnumerable<dynamic> siblings)
        {
            var siblingList = new List<dynamic>(siblings);
            var idOrdinals = new List<IdOrdinal>();
            siblingList.ForEach(a =>
                {
                    var dict = a as IDictionary<string, object>;
                    // Items will not come back as strongly typed objects so we need to make sure they are converted first
                    object objId;
                    dict.TryGetValue("Id", out objId);
                    long id;
                    long.TryParse(objId.ToString(), out id);
                    object objOrdinal;
                    dict.TryGetValue("Ordinal", out objOrdinal);
                    int ordinal;
                    int.TryParse(objOrdinal.ToString(), out ordinal);
                    idOrdinals.Add(new IdOrdinal { Id = id, Ordinal = ordinal });
                });
            return idOrdinals;
        }

        /// <summary>
        /// This builds the string we pass back
        /// </summary>
        private static string ConvertListToString(IEnumerable<long> ids)
        {
            var builder = new StringBuilder();
            try
            {
                foreach (var identifier in ids)
                {
                    builder.Append(identifier);
                    builder.Append(",");
                }
                if (builder.Length > 1)
                {
                    builder.Replace(",", string.Empty, builder.Length - 1, 1);
                }
            }
            catch (ArgumentOutOfRangeException)
            {
            }
            return builder.ToString();
        }

        /// <summary>
        /// Retrieves a single IdOrdinal by ID
        /// </summary>
        /// <param name="requestedId">the id to be found</param>
        /// <returns>the requested object</returns>
        private IdOrdinal FindIdOrdinalById(long requestedId)
        {
            return _idOrdinals.SingleOrDefault(o => o.Id == requestedId);
        }

        /// <summary>
        /// Builds an IEnumarable of ids without an object
        /// </summary>
        /// <param name="requestedId">the object we don't want</param>
        /// <returns>an IEnumarable of ids without an object</returns>
        private IEnumerable<long> FindListWithOutId(long requestedId)
        {
            return _idOrdinals.Where(o => o.Id != requestedId).Select(currentObject => currentObject.Id);
        }

        /// <summary>
        /// Verifies that something has changed
        /// </summary>
        /// <param name="currentMenuItem">the object to compare with</param>
        /// <param name="requestedObject">the object to compare</param>
        /// <returns>if the object has changed</returns>
        private bool HasOrdinalChanged(IMenuItemData currentMenuItem, IdOrdinal requestedObject)
        {
            // If the ordinal we are dealing with is found, or is in the list
            if (_idOrdinals.Any(i => i.Ordinal == currentMenuItem.Ordinal) ||
                _idOrdinals.Where(i => i.Ordinal < currentMenuItem.Ordinal).Any())
            {
                return true;
            }
            return ((requestedObject != null) && (currentMenuItem.Ordinal != requestedObject.Ordinal));
        }

        /// <summary>
        /// Moves the objects on the list down
        /// </summary>
        /// <param name="menuItem">menu item this applies to</param>
        /// <param name="objects">the objects being sorted</param>
        /// <returns>an Enumerable of objects</returns>
        private static IEnumerable<long> MovingDown(IMenuItemData menuItem, IEnumerable<IdOrdinal> objects)
        {
            var ids = new List<long>();
            var addedMenuItem = false;
            foreach (IdOrdinal idOrdinal in objects)
            {
                if (!addedMenuItem && menuItem.Ordinal == idOrdinal.Ordinal)
                {
                    ids.Add(menuItem.Id);
                    addedMenuItem = true;
                }
                else if (!addedMenuItem && menuItem.Ordinal < idOrdinal.Ordinal)
                {
                    ids.Add(menuItem.Id);
                    addedMenuItem = true;
                }
                ids.Add(idOrdinal.Id);
            }
            if (!addedMenuItem)
            {
                ids.Add(menuItem.Id);
            }
            return ids;
        }

        /// <summary>
        /// Moves the objects on the list up
        /// </summary>
        /// <param name="menuItem">menu item this applies to</param>
        /// <param name="objects">the objects being sorted</param>
        /// <returns>an Enumerable of objects</returns>
        private static IEnumerable<long> MovingUp(IMenuItemData menuItem, IList<IdOrdinal> objects)
        {
            var ids = new List<long>();
            var addedMenuItem = false;
            for (int i = objects.Count - 1; i > -1; i--)
            {
                IdOrdinal idOrdinal = objects[i];
                if (!addedMenuItem && menuItem.Ordinal == idOrdinal.Ordinal)
                {
                    ids.Add(menuItem.Id);
                    addedMenuItem = true;
                }
                else if (!addedMenuItem && menuItem.Ordinal > idOrdinal.Ordinal)
                {
                    ids.Add(menuItem.Id);
                    addedMenuItem = true;
                }
                ids.Add(idOrdinal.Id);
            }
            if (!addedMenuItem)
            {
                ids.Add(menuItem.Id);
            }
            ids.Reverse();
            return ids;
        }
    }

    internal class IdOrdinal
    {
        public long Id { get; set; }
        public int Ordinal { get; set; }
    }
}
