using Jallavik.Cms.Common;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using System;
using System.Collections.Generic;
using System.ServiceModel;

namespace Jallavik.Cms.Settings.UrlAliasing
{
    using ContractRoot = ICmsObject;
    /// <summary>
    /// Service contract for character replacement maps. The list overloads use Names that contain a
    /// space, and that space is part of the wire name.
    /// </summary>
    [ServiceContract]
    public interface IReplacementCharacterManager : ContractRoot
    {
        /// <summary>Add a new character mapping. </summary>
        /// <param name="character">ReplacementCharacter.</param>
        [OperationContract(Action = "Add")]
        ReplacementCharacter Add(ReplacementCharacter character);
        /// <summary>Add a new character mapping. </summary>
        /// <param name="characterMap">List of ReplacementCharacter.</param>
        [OperationContract(Action = "AddCharacterMap", Name = "Add CharacterMap")]
        List<ReplacementCharacter> Add(List<ReplacementCharacter> characterMap);
        /// <summary>Update an existing character mapping.</summary>
        /// <param name="character">ReplacementCharacter.</param>
        [OperationContract(Action = "Update")]
        ReplacementCharacter Update(ReplacementCharacter character);
        /// <summary>Update an existing character mapping.</summary>
        /// <param name="characterMap">List of ReplacementCharacter.</param>
        [OperationContract(Action = "UpdateCharacterMap", Name = "Update CharacterMap")]
        List<ReplacementCharacter> Update(List<ReplacementCharacter> characterMap);
        /// <summary>Delete an existing character mapping.</summary>
        /// <param name="CharacterId">The id of the existing character mapping to delete.</param>
        [OperationContract(Action = "Delete")]
        void Delete(Int64 CharacterId);

        /// <summary>Restore character map to defaults.</summary>
        /// <param name="ConfigId">ReplacementCharacterConfig id.</param>   
        [OperationContract(Action = "RestoreDefaults")]
        List<ReplacementCharacter> RestoreDefaults(Int64 ConfigId);
        /// <summary>Retrieve the default character map.</summary>
        List<ReplacementCharacter> getDefault();
        /// <summary>
        /// Returns the defaults for one config. Neither getDefault overload is a WCF operation, so
        /// they are available only in-process.
        /// </summary>
        List<ReplacementCharacter> getDefault(Int64 configId);
        /// <summary>Retrieve an existing character mapping.</summary>
        [OperationContract(Action = "GetItem")]
        ReplacementCharacter GetItem(Int64 CharacterId);
        /// <summary>Retrieve a list of replacement characters.</summary>
        [OperationContract(Action = "GetList")]
        List<ReplacementCharacter> GetList(Int64 configId);
    }
}
