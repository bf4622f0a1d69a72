/*
 * Declares empty parameter and entity data contracts for a scope update; neither derives from
 * QueryParameter.
 */
namespace Jallavik.FileSync.Common
{
    using System;
    using System.Runtime.Serialization;

    [Serializable]
    [DataContract]
    public class UpdateOtherScopesFromJallavikScopeParameter
    {
    }

    [Serializable]
    [DataContract]
    public class UpdateOtherScopesFromJallavikScopeEntity
    {
    }
}
