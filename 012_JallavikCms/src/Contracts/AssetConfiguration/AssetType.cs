namespace Jallavik.Cms.Contracts.AssetConfiguration
{
}
