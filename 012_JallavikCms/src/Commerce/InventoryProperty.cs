/*
 * Names the inventory fields, such as stock, units on order and reorder level, that criteria sort
 * or filter by.
 */
using System.Runtime.Serialization;

namespace Jallavik.Cms.Commerce
{
    public enum InventoryProperty
    {
        [EnumMember] EntryId,
        [EnumMember] EntryTitle,
        [EnumMember] EntryType,
        [EnumMember] UnitsInStock,
        [EnumMember] UnitsOnOrder,
        [EnumMember] ReorderLevel
    }
}
