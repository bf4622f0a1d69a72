/*
 * Design-time type converters that offer the template names configured for the content view
 * template type as a fixed drop-down list in the property grid. Two abstract bases with identical
 * bodies, each with its own nested ControlTypes enum, read the list from UI configuration.
 * Concrete converters only return a control type name and a model type. ViewSelect_ContentView is
 * the one attached to ContentView.JallavikCustomTemplate. Because the configuration key is a
 * constant in each base, every subclass gets the same list, whatever ControlType and ModelType
 * return.
 */
using System;
using System.ComponentModel;
using System.Configuration;
using System.Reflection;
using System.Web.UI;
using Jallavik.Cms.Framework.UI.Configuration;
using Jallavik.Cms.Interfaces.Context;

namespace Jallavik.Cms.Framework.UI.Controls.Views
{
    /// <summary>
    /// Returns the same control type and model type as ViewSelect_ContentView, but derives from the
    /// other base and uses its enum.
    /// </summary>
    class ViewSelect_ContentListView : DesignTypeConverterCLV
    {
        public override string ControlType
        {
            get
            {
                // Each read stores the value in the protected field before returning it.
                m_ControlType = "ContentListSummary";
                return m_ControlType;
            }
        }
        public override ControlTypes ModelType
        {
            get
            {
                m_ModelType = ControlTypes.postControl;
                return m_ModelType;
            }
        }

    }

    abstract class DesignTypeConverterCLV : TypeConverter
    {
        /// <summary>
        /// Configuration key for the template list; it does not depend on ControlType or ModelType.
        /// </summary>
        private const string _ViewType = "ContentViewTemplate";
        protected ControlTypes m_ModelType;
        protected string m_ControlType = String.Empty;
        /// <summary>
        /// Last value computed by SitePath, overwritten on every read.
        /// </summary>
        protected Uri m_SitePath;

        public enum ControlTypes
        {
            contextControl,
            eventControl,
            postControl,
            spatialControl

        }
        public abstract string ControlType { get; }
        public abstract ControlTypes ModelType { get; }
        public Uri SitePath
        {
            get
            {
                Assembly assem = Assembly.GetExecutingAssembly();
                string dllPath = assem.CodeBase;
                string dllName = assem.ManifestModule.Name;
                m_SitePath = new Uri(dllPath.Replace(@"bin/" + dllName, @""));
                return m_SitePath;
            }
        }


        //*********************************************************        
        //
        // TypeConverter.GetStandardValues Method 
        //
        //*********************************************************
        public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
			TemplateConfigurationCollection templateNames = null;
			try
			{
                // Any failure here, such as a missing Controls entry that turns .Templates into a
                // null dereference, is replaced by a ConfigurationErrorsException, and the
                // original exception is dropped.
                templateNames = UiConfiguration.Configuration.Controls[_ViewType].Templates;
			}
			catch
			{
				throw new ConfigurationErrorsException("Unable to load configuration.");
			}

			// Copies the names in configuration order; with zero templates the list is empty.
			string[] sv = new string[templateNames.Count];
			for (int i = 0; i <= sv.Length - 1; i++)
			{
                sv[i] = templateNames[i].Name;
			}
			StandardValuesCollection svc = new StandardValuesCollection(sv);
			return svc;
        }

        //*********************************************************
        //
        // TypeConverter.GetStandardValuesSupported Method 
        //
        //*********************************************************
        public override bool GetStandardValuesSupported(ITypeDescriptorContext context)
        {
            // Returning true tells the designer to offer a drop-down of the values above.
            return true;
        }

        //*********************************************************
        //
        // TypeConverter.GetStandardValuesExclusive Method 
        //
        //*********************************************************
        public override bool GetStandardValuesExclusive(ITypeDescriptorContext context)
        {
            // Returning true limits the property to those values, so free text cannot be entered.
            return true;
        }
    }

    /// <summary>
    /// Same behaviour as DesignTypeConverterCLV, with its own ControlTypes enum.
    /// </summary>
    abstract class DesignTypeConverter : TypeConverter
    {
        private const string _ViewType = "ContentViewTemplate";
        protected ControlTypes m_ModelType;
        protected string m_ControlType = String.Empty;
        protected Uri m_SitePath;

        public enum ControlTypes
        {
            contextControl,
            eventControl,
            postControl,
            spatialControl

        }
        public abstract string ControlType { get; }
        public abstract ControlTypes ModelType { get; }
        public Uri SitePath
        {
            get
            {
                Assembly assem = Assembly.GetExecutingAssembly();
                string dllPath = assem.CodeBase;
                string dllName = assem.ManifestModule.Name;
                m_SitePath = new Uri(dllPath.Replace(@"bin/" + dllName, @""));
                return m_SitePath;
            }
        }


        //*********************************************************        
        //
        // TypeConverter.GetStandardValues Method 
        //
        //*********************************************************
        public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
			TemplateConfigurationCollection templateNames = null;
			try
			{
                templateNames = UiConfiguration.Configuration.Controls[_ViewType].Templates;
			}
			catch
			{
				throw new ConfigurationErrorsException("Unable to load configuration.");
			}

			string[] sv = new string[templateNames.Count];
			for (int i = 0; i <= sv.Length - 1; i++)
			{
                sv[i] = templateNames[i].Name;
			}
			StandardValuesCollection svc = new StandardValuesCollection(sv);
			return svc;
        }

        //*********************************************************
        //
        // TypeConverter.GetStandardValuesSupported Method 
        //
        //*********************************************************
        public override bool GetStandardValuesSupported(ITypeDescriptorContext context)
        {
            return true;
        }

        //*********************************************************
        //
        // TypeConverter.GetStandardValuesExclusive Method 
        //
        //*********************************************************
        public override bool GetStandardValuesExclusive(ITypeDescriptorContext context)
        {
            return true;
        }
    }

    /// <summary>
    /// Converter attached to ContentView.JallavikCustomTemplate.
    /// </summary>
    class ViewSelect_ContentView : DesignTypeConverter
    {
        /// <summary>
        /// Fixed control type name and model type for the content view; neither affects the
        /// template list.
        /// </summary>
        public override string ControlType
        {
            get
            {
                m_ControlType = "ContentListSummary";
                return m_ControlType;
            }
        }
        public override ControlTypes ModelType
        {
            get
            {
                m_ModelType = ControlTypes.postControl;
                return m_ModelType;
            }
        }

    }
}
