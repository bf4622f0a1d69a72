using Jallavik.Cms;
using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Commerce
{

	#region EntryGroupItemProperty Enum
	/// <summary>
	/// Represents the <see cref="EntryGroupItemProperty"/>.
	/// </summary>
	/// <remarks>
	/// <para>This <c>enum</c> defines a set of the features available for a
	/// <see cref="EntryGroupItemData"/> instance.</para>
	/// </remarks>
	public enum EntryGroupItemProperty
	{
		/// <summary>
		/// The ID of the item.
		/// </summary>
		[EnumMember]
		Id
		/// <summary>
		/// The groupId of the item.
		/// </summary>
		, [EnumMember]
		GroupId
		/// <summary>
		/// The entryId of the item.
		/// </summary>
		, [EnumMember]
		EntryId
	}
	#endregion
	
	#region EntryGroupProperty Enum
	/// <summary>
	/// Represents the <see cref="EntryGroupProperty"/>.
	/// </summary>
	/// <remarks>
	/// <para>This <c>enum</c> defines a set of the features available for a
	/// <see cref="EntryGroup"/> instance.</para>
	/// </remarks>
	public enum EntryGroupProperty
    {
		/// <summary>
		/// The ID of the item.
		/// </summary>
		[EnumMember]
        Id
		/// <summary>
		/// The name of the item.
		/// </summary>
		, [EnumMember]
        Name
		/// <summary>
		/// The description of the item.
		/// </summary>
		, [EnumMember]
        Description
		/// <summary>
		/// The entryId of the item.
		/// </summary>
		, [EnumMember]
        EntryId
		/// <summary>
		/// The type of the item.
		/// </summary>
		, [EnumMember]
        Type
		/// <summary>
		/// The names the commerce data layer (Jallavik.Cms.Commerce) uses: the aliases name the members above, the others are columns of its own.
		/// </summary>
		, GroupTypeId = Type
    }
	#endregion
}
