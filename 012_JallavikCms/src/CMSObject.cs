/*
 * Declares objects holding named custom attributes: add one by name, fetch one by name, or get or
 * set the array.
 */
namespace Jallavik.Cms
{

	#region CMSObject	

	public interface CMSObject
	{

		#region Add Attribute

        void Add(string sName);
		CustomAttribute CustomAttribute(string sName);
		#endregion

		#region Properties

		CustomAttribute[] AttributeList
		{
			get;
			set;
		}

		#endregion

		#region Methods

        CustomAttributeList GetCustomAtrributes();
		#endregion

	}

	#endregion

}
