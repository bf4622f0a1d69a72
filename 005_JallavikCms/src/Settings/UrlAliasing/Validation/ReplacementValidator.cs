/*
 * Checks replacement characters (a match character paired with its replacement) for create, read,
 * update and delete, either one at a time or as a whole map. Each public validate call reloads the
 * alias settings into the settings field before it dispatches on the mode, because the private
 * checks read the default replacement characters from that field. Every path first requires admin
 * permissions. Create rejects bad replacement characters and match characters that are already
 * defaults. Deleting a default is refused, and deleting a whole map always throws. A comparer
 * treats two entries as equal when their match character, replacement character and config id all
 * agree.
 */
namespace Jallavik.Cms.Settings.UrlAliasing.Validation
{
    using System.Collections.Generic;
    using System.Linq;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
    using Jallavik.Cms.Settings.UrlAliasing.Exceptions;

    internal class ReplacementValidator : CmsBusinessObject, IReplacementCharacterValidator
    {
        /// <summary>
        /// Set at the start of each public validate call and read by the private checks, so those
        /// checks depend on validate having run first.
        /// </summary>
        private AliasSettings settings;

        private ReplacementValidator()
            : base()
        {
        }
        public ReplacementValidator(EkRequestInformation requestInformation) : base(requestInformation) { }

        /// <summary>
        /// Returns the same character it was given, so its only effect is to throw when a check
        /// fails; a mode outside the four cases passes through with no check at all.
        /// </summary>
        public ReplacementCharacter validate(ReplacementCharacter character, EkEnumeration.CRUDMode mode)
        {
            var aliasSettings = ObjectFactory.GetAliasSettingsManager(this.RequestInformation);
            // Settings are loaded with no site id, so the defaults compared below are whatever
            // Get() returns without one.
            this.settings = aliasSettings.Get();

            switch (mode)
            {
                case EkEnumeration.CRUDMode.Create:
                    this.validateCreate(character);

                    break;
                case EkEnumeration.CRUDMode.Read:
                    this.validateRead(character);

                    break;
                case EkEnumeration.CRUDMode.Update:
                    this.validateUpdate(character);
                    break;
                case EkEnumeration.CRUDMode.Delete:
                    this.validateDelete(character);
                    break;                
                default:
                    break;
            }

            return character;
        }

        private void validateCreate(ReplacementCharacter character)
        {
            if (!Utilities.HasAdminPermissions(this.RequestInformation))
            {
                throw new NotAthorizedException();
            }

            // The format check looks at the replacement character, while the duplicate check below
            // looks at the match character.
            if (Utilities.IsInValidReplacementChar(character.ReplaceCharacter))
            {
                throw new DataFormatException("Replacement Character contains invalid characters");
            }

            // A match character found in the default replacement string counts as already
            // existing, so a new entry cannot redefine a default.
            if (this.settings.DefaultReplaceCharString.Contains(character.MatchCharacter))
            {
                throw new DuplicateDataException("Replacement character already exists");
            }
        }

        private void validateRead(ReplacementCharacter character)
        {
            if (!Utilities.HasAdminPermissions(this.RequestInformation))
            {
                throw new NotAthorizedException();
            }
        }

        private void validateUpdate(ReplacementCharacter character)
        {
            if (!Utilities.HasAdminPermissions(this.RequestInformation))
            {
                throw new NotAthorizedException();
            }
        }

        private void validateDelete(ReplacementCharacter character)
        {
            if (!Utilities.HasAdminPermissions(this.RequestInformation))
            {
                throw new NotAthorizedException();
            }

            // The same containment test as in create, used here to keep the defaults from being
            // removed one at a time.
            if (this.settings.DefaultReplaceCharString.Contains(character.MatchCharacter))
            {
                throw new OperationInvalidException("Default Replacement character can not be deleted");
            }
        }

        /// <summary>
        /// Same flow as the single-character overload: reload settings, dispatch on mode, and
        /// return the list unchanged unless a check throws.
        /// </summary>
        public List<ReplacementCharacter> validate(List<ReplacementCharacter> characterMap, EkEnumeration.CRUDMode mode)
        {
            var aliasSettings = ObjectFactory.GetAliasSettingsManager(this.RequestInformation);
            this.settings = aliasSettings.Get();

            switch (mode)
            {
                case EkEnumeration.CRUDMode.Create:
                    this.validateCreate(characterMap);

                    break;
                case EkEnumeration.CRUDMode.Read:
                    this.validateRead(characterMap);

                    break;
                case EkEnumeration.CRUDMode.Update:
                    this.validateUpdate(characterMap);
                    break;
                case EkEnumeration.CRUDMode.Delete:
                    this.validateDelete(characterMap);
                    break;
                default:
                    break;
            }

            return characterMap;
        }

        /// <summary>
        /// For a map, create only checks permissions; the entries themselves are not inspected
        /// here.
        /// </summary>
        private void validateCreate(List<ReplacementCharacter> characterMap)
        {
            if (!Utilities.HasAdminPermissions(this.RequestInformation))
            {
                throw new NotAthorizedException();
            }

        }

        private void validateRead(List<ReplacementCharacter> characterMap)
        {
            if (!Utilities.HasAdminPermissions(this.RequestInformation))
            {
                throw new NotAthorizedException();
            }

        }

        private void validateUpdate(List<ReplacementCharacter> characterMap)
        {
            if (!Utilities.HasAdminPermissions(this.RequestInformation))
            {
                throw new NotAthorizedException();
            }

            //check if we have the defaults.

            foreach (var character in this.settings.DefaultReplaceCharList)
            {
                // Every default must still be in the submitted map. For example, if the defaults
                // have match characters ' ' and '&' and the map only has ' ', the '&' lookup fails
                // and the update throws.
                if (!characterMap.Any(item => item.MatchCharacter == character.MatchCharacter))
                {
                    throw new OperationInvalidException("Default Replacement character can not be deleted");
                }
            }
        }

        private void validateDelete(List<ReplacementCharacter> characterMap)
        {
            if (!Utilities.HasAdminPermissions(this.RequestInformation))
            {
                throw new NotAthorizedException();
            }

            // This loop only decides which message is thrown: the more specific one when the map
            // holds a default.
            foreach (var character in characterMap)
            {
                if (this.settings.DefaultReplaceCharString.Contains(character.MatchCharacter))
                {
                    throw new OperationInvalidException("Default Replacement character can not be deleted");
                }
            }   
                     
            // When no default is in the map it still throws, so deleting a whole map never
            // succeeds.
            throw new OperationInvalidException("This character map can not be deleted.");
        }
    }

    /// <summary>
    /// Compares to replacement character map elements to see if they are equal.
    /// </summary>
    public class ReplacementCharacterComparer : IEqualityComparer<ReplacementCharacter>
    {
        /// <summary>
        /// Equality needs all three fields to match, so the same match character under a different
        /// config id counts as a different entry.
        /// </summary>
        public bool Equals(ReplacementCharacter x, ReplacementCharacter y)
        {
            return x.MatchCharacter == y.MatchCharacter
                && x.ConfigId == y.ConfigId
                && x.ReplaceCharacter == y.ReplaceCharacter;
        }

        public int GetHashCode(ReplacementCharacter obj)
        {
            // Built only from the three fields that Equals compares, so entries that are equal
            // under Equals always get the same hash code.
            return (obj.MatchCharacter + obj.ReplaceCharacter + obj.ConfigId).GetHashCode();
        }
    }

}
