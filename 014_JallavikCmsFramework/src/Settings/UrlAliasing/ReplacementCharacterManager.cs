/*
 * Manages replacement character entries for URL aliasing by forwarding to an
 * IReplacementCharacterManager service, which is created from ObjectFactory with
 * RequestInformation on first use and then cached. Add and Update each come in a single-item form
 * and a list form, and lists are looked up by configuration id. Defaults are exposed in two ways:
 * RestoreDefaults with a config id, and getDefault with or without one. No exceptions are caught
 * here.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Settings.UrlAliasing;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using Jallavik.Cms.Common;
using static Jallavik.Cms.ObjectFactory;
using System.Web.Services;
using System.Web;

namespace Jallavik.Cms.Framework.Settings.UrlAliasing
{
    public class ReplacementCharacterManager : CmsApi<ReplacementCharacterManager>
    {
        /// <summary>
        /// Object instance for real work
        /// </summary>
        private IReplacementCharacterManager serviceInstance;

        #region Constructor and Factory methods

        /// <summary>
        /// Default Constructor
        /// </summary>
        public ReplacementCharacterManager()
        {
        }

        public ReplacementCharacterManager(ApiAccessMode mode)
            : base(mode)
        {
        }

        #endregion

        #region Properties

        /// <summary>
        /// A property despite its name; it creates the service once and reuses it.
        /// </summary>
        private IReplacementCharacterManager GetInstance
        {
            get
            {
                if (serviceInstance == null)
                {
                    serviceInstance = ObjectFactory.GetReplacementCharacterManager(this.RequestInformation);
                }

                return serviceInstance;
            }
        }

        #endregion

        #region Implementation of IReplacementCharacterManager

        public ReplacementCharacter Add(ReplacementCharacter character)
        {
            return GetInstance.Add(character);
        }

        /// <summary>
        /// The list overload hands the whole list to the service in one call and returns the
        /// service's list.
        /// </summary>
        public List<ReplacementCharacter> Add(List<ReplacementCharacter> characterMap)
        {
            return GetInstance.Add(characterMap);
        }

        public ReplacementCharacter Update(ReplacementCharacter character)
        {
            return GetInstance.Update(character);
        }

        public List<ReplacementCharacter> Update(List<ReplacementCharacter> characterMap)
        {
            return GetInstance.Update(characterMap);
        }

        public void Delete(long CharacterId)
        {
            GetInstance.Delete(CharacterId);
        }

        public List<ReplacementCharacter> RestoreDefaults(long ConfigId)
        {
            return GetInstance.RestoreDefaults(ConfigId);
        }

        /// <summary>
        /// Each getDefault overload maps to the service overload with the same parameters; the
        /// parameterless form does not route through this one.
        /// </summary>
        public List<ReplacementCharacter> getDefault(long configId)
        {
            return GetInstance.getDefault(configId);
        }

        public List<ReplacementCharacter> getDefault()
        {
            return GetInstance.getDefault();
        }

        public ReplacementCharacter GetItem(long CharacterId)
        {
            return GetInstance.GetItem(CharacterId);
        }

        public List<ReplacementCharacter> GetList(long configId)
        {
            return GetInstance.GetList(configId);
        }

        #endregion
    }
}
