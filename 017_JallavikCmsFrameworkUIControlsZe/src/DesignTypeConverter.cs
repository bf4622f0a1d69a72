/*
 * Gives a design-time property a fixed drop-down of template names read from the "EditInContext"
 * entry of the UI configuration's Controls section. Subclasses supply ControlType and ModelType.
 * The base class builds the list itself and marks it exclusive, so only a listed name can be
 * chosen. SitePath builds a base URI from the executing assembly's code base.
 */
using System;
using System.ComponentModel;
using System.Reflection;
using Jallavik.Cms.Framework.UI.Configuration;
using System.Configuration;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    internal abstract class DesignTypeConverter : TypeConverter
    {
        /// <summary>
        /// Subclasses overwrite these fields inside their getters on each read.
        /// </summary>
        protected string m_ControlType = string.Empty;
        protected ControlTypes m_ModelType = new ControlTypes();
        /// <summary>
        /// Rebuilt on every SitePath read; it holds only the most recent result.
        /// </summary>
        protected Uri m_SitePath;

        #region "Public Public Access Properties"
        public enum ControlTypes
        {
            contextControl,
            eventControl,
            postControl,
            spatialControl
        }
        public abstract string ControlType
        { get; }
        public abstract ControlTypes ModelType
        { get; }
        #endregion
        #region "SitePath"
        public Uri SitePath
        {
            get
            {
                Assembly thisExe;
                thisExe = System.Reflection.Assembly.GetExecutingAssembly();
                string codeBase = thisExe.CodeBase;
                string moduleName = thisExe.ManifestModule.Name;
                m_SitePath = new Uri(codeBase.Replace("bin/" + moduleName, ""));
                return m_SitePath;
            }
        }
        #endregion
        #region "DropDown List Populator"
        public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            TemplateConfigurationCollection templateConfigurationCollection = null;
            // Any failure here, including a missing "EditInContext" entry, is rethrown as a
            // ConfigurationErrorsException that does not carry the original exception.
            try
            {
                templateConfigurationCollection = Jallavik.Cms.Framework.UI.Configuration.UiConfiguration.Configuration.Controls["EditInContext"].Templates;
            }
            catch
            {
                throw new ConfigurationErrorsException("ZenteTo:EditInContext Unable to load toolbar/plugin configuration.");
            }
            //load web.config values into string[] array;
            string[] uiTemplates = new string[templateConfigurationCollection.Count];
            // Copies the template names in collection order; an empty collection gives an empty
            // drop-down.
            for (int i = 0; i <= uiTemplates.Length - 1; i++)
            {
                uiTemplates[i] = templateConfigurationCollection[i].Name;
            }

            return new TypeConverter.StandardValuesCollection(uiTemplates);
        }
        public override bool GetStandardValuesSupported(ITypeDescriptorContext context)
        {
            return true;
        }
        /// <summary>
        /// Returning true limits the property to the listed names rather than also allowing free
        /// text.
        /// </summary>
        public override bool GetStandardValuesExclusive(ITypeDescriptorContext context)
        {
            return true;
        }
        #endregion

    }
}
