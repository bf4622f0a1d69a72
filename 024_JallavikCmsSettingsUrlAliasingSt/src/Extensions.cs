// The strategies import this namespace (FolderAliasStrategy, GroupAliasStrategy, LibraryAliasStrategy,
// RegExAliasStrategy, TaxonomyAliasStrategy, TemplateAliasStrategy, UserAliasStrategy), yet every member
// they call is found elsewhere (ObjectFactory, the alias managers of Jallavik.Cms.Settings.UrlAliasing),
// so it is declared here with nothing in it.
namespace Jallavik.Cms.Settings.UrlAliasing.Extensions
{
}
