/*
 * Extends a tree node with taxonomy data (id, name, paths, language, template inheritance, item
 * count) and with the fields of a single item, such as title, teaser, editor, file and dates.
 */
using System;

namespace Jallavik.Cms.Framework.UI.Tree
{
	public interface ITaxonomyTreeNode : ITreeNode
	{
		long TaxonomyId { get; set; }
		string IdPath { get; set; }
		string Name { get; set; }
		string Image { get; set; }
		string CategoryUrl { get; set; }
		bool Visible { get; set; }
		string TaxonomyType { get; set; }
		int LanguageId { get; set; }
		string LanguageName { get; set; }
		string Description { get; set; }
		/// <summary>
		/// Level and Path redeclare ITreeNode members with the same types, so one public property
		/// in an implementation satisfies both interfaces.
		/// </summary>
		int Level { get; set; }
		string Path { get; set; }
		string TaxonomyPath { get; set; }
		/// <summary>
		/// DateTime is a value type, so an unset date reads as DateTime.MinValue rather than null,
		/// and callers must test for that.
		/// </summary>
		DateTime CreateDate { get; set; }
		int ItemCount { get; set; }
		long TemplateId { get; set; }
		string TemplateName { get; set; }
		bool TemplateInherited { get; set; }
		long TemplateInheritedFrom { get; set; }
        long FolderId { get; set; }
        string ContentType { get; set; }
        string Status { get; set; }
        string ContentSubType { get; set; }
        /// <summary>
        /// TaxonomyLanguageId and ItemLanguageId are separate from LanguageId, so the taxonomy and
        /// the item each have their own language value.
        /// </summary>
        int TaxonomyLanguageId { get; set; }
        long ItemId { get; set; }
        int ItemLanguageId { get; set; }
        string ItemType { get; set; }
        long AddedByUserId { get; set; }
        string Title { get; set; }
        string Teaser { get; set; }
        string QuickLink { get; set; }
        string AssetInfo { get; set; }
        string EditorLastName { get; set; }
        string FirstName { get; set; }
        string Thumbnail { get; set; }
        int ObjectType { get; set; }
        string FilePath { get; set; }
        DateTime DateModified { get; set; }
        DateTime DateCreated { get; set; }
        DateTime GoLiveDate { get; set; }
        DateTime EndDate { get; set; }
    }
}
