using Jallavik.Cms.Common;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using System;
using System.Collections.Generic;
using System.ServiceModel;

namespace Jallavik.Cms.Settings.UrlAliasing.Validation
{
    using ContractRoot = ICmsObject;
    /// <summary>
    /// The map overload sets its own Name and Action, so WCF exposes the two overloads as two
    /// operations.
    /// </summary>
    [ServiceContract]
    public interface IReplacementCharacterValidator : ContractRoot
    {
        /// <summary>
        /// Checks a single mapping and returns the version that should be stored.
        /// </summary>
        [OperationContract(Action = "validate")]
        ReplacementCharacter validate(ReplacementCharacter character, 
                                    Jallavik.Cms.Common.EkEnumeration.CRUDMode mode);

        /// <summary>
        /// Checks a whole map in a single call.
        /// </summary>
        [OperationContract(Name = "validateMap", Action = "validateMap")]
        List<ReplacementCharacter> validate(List<ReplacementCharacter> characterMap,
                                           Jallavik.Cms.Common.EkEnumeration.CRUDMode mode);
    }
}
