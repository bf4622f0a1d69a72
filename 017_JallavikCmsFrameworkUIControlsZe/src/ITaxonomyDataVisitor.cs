/*
 * Visitor contract with a single Visit method for TaxonomyData.
 */
using Jallavik.Cms;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
	public interface ITaxonomyDataVisitor
	{
		void Visit(TaxonomyData taxonomyData);
	}
}
