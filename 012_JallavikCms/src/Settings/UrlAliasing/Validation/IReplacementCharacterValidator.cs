using Jallavik.Cms.Common;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using System;
using System.Collections.Generic;
using System.ServiceModel;

namespace Jallavik.Cms.Settings.UrlAliasing.Validation
{
    using ContractRoot = ICmsObject;
    /// <summary>
    /// Both overloads use the Action "validate" and set no Name, so WCF cannot expose them as two
    /// operations in this form.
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
        [OperationContract(Action = "validate")]
        List<ReplacementCharacter> validate(List<ReplacementCharacter> characterMap,
                                           Jallavik.Cms.Common.EkEnumeration.CRUDMode mode);
    }
}
