/*
 * Implements IReplacementCharacterManager as an internal client, visible only inside this
 * assembly. It forwards replacement-character operations to ReplacementCharacterManagerService.svc
 * through the base ServiceInstance. Add and Update each come as a single-item form and a list
 * form, and defaults can be fetched or restored per configuration. Each member makes one direct
 * call on ServiceInstance and returns its result.
 */
using System.Collections.Generic;
using System.ServiceModel;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Settings.UrlAliasing;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using Microsoft.Practices.Unity;

namespace Jallavik.Cms.Framework.Services.Settings.UrlAliasing
{
    internal class ReplacementCharacterManagerServiceClient : ServiceClient<IReplacementCharacterManager>,
        IReplacementCharacterManager, ICmsObject
    {
        #region

        #region Construction

        /// <summary>
        /// Unity uses this constructor; no authentication token is passed.
        /// </summary>
        [InjectionConstructor]
        public ReplacementCharacterManagerServiceClient() : base("ReplacementCharacterManagerService.svc")
        {
        }

        public ReplacementCharacterManagerServiceClient(string authenticationToken)
            : base("ReplacementCharacterManagerService.svc", authenticationToken)
        {
        }

        #endregion

        #region Public Functions

        public ReplacementCharacter Add(ReplacementCharacter character)
        {
            return ServiceInstance.Add(character);
        }

        /// <summary>
        /// The list form sends the whole character map in one call and returns the service's list.
        /// </summary>
        public List<ReplacementCharacter> Add(List<ReplacementCharacter> characterMap)
        {
            return ServiceInstance.Add(characterMap);
        }

        public ReplacementCharacter Update(ReplacementCharacter character)
        {
            return ServiceInstance.Update(character);
        }

        /// <summary>
        /// Like Add, Update accepts either one character or a list, each sent in one call.
        /// </summary>
        public List<ReplacementCharacter> Update(List<ReplacementCharacter> characterMap)
        {
            return ServiceInstance.Update(characterMap);
        }

        public void Delete(long CharacterId)
        {
            ServiceInstance.Delete(CharacterId);
        }

        /// <summary>
        /// Takes a ConfigId and returns the list the service gives back after restoring defaults.
        /// </summary>
        public List<ReplacementCharacter> RestoreDefaults(long ConfigId)
        {
            return ServiceInstance.RestoreDefaults(ConfigId);
        }

        /// <summary>
        /// The two getDefault overloads differ only in whether a configId is sent.
        /// </summary>
        public List<ReplacementCharacter> getDefault(long configId)
        {
            return ServiceInstance.getDefault(configId);
        }

        public List<ReplacementCharacter> getDefault()
        {
            return ServiceInstance.getDefault();
        }

        public ReplacementCharacter GetItem(long CharacterId)
        {
            return ServiceInstance.GetItem(CharacterId);
        }

        /// <summary>
        /// Lists the characters for one configId.
        /// </summary>
        public List<ReplacementCharacter> GetList(long configId)
        {
            return ServiceInstance.GetList(configId);
        }

        /// <summary>
        /// Routes ICmsObject's property to the base RequestInformation.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get => base.RequestInformation;
            set => base.RequestInformation = value;
        }

        #endregion

        #endregion
    }
}
