/*
 * Visitor contract with a single Visit method for FolderData.
 */
using Jallavik.Cms;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
	public interface IFolderDataVisitor
	{
		void Visit(FolderData folderData);
	}
}
