/*
 * Derives from UrlAliasingStrategy without overriding any member, so every hook keeps the base
 * class behaviour.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.ObjectStrategies.Interfaces.UrlAliasing;
using Jallavik.Cms.Settings.UrlAliasing;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;

namespace Jallavik.Cms.Settings.UrlAliasing.Strategies
{
    public class AliasDataStrategy : UrlAliasingStrategy
    {
    }
}
