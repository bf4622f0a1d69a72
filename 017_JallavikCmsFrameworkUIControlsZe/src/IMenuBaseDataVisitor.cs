/*
 * Visitor contract over menu data with seven Visit overloads, one per menu data type; the overload
 * called is chosen by the argument's compile-time type.
 */
using Jallavik.Cms.Organization;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
	public interface IMenuBaseDataVisitor
	{
		void Visit(MenuBaseData menuBaseData);
		void Visit(MenuData menuData);
		void Visit(MenuItemData menuItemData);
		void Visit(SubMenuData subMenuData);
		void Visit(LinkMenuItemData linkMenuItemData);
		void Visit(LibraryMenuItemData libraryMenuItemData);
		void Visit(ContentMenuItemData contentMenuItemData);
	}
}
