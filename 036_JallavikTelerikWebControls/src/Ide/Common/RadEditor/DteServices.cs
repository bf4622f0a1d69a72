using System;
using System.Web.UI.Design;
using EnvDTE;

namespace Jallavik.Telerik.WebControls.Ide.Common.RadEditor
{
	/// <summary>
	/// Reaches Visual Studio's automation model (DTE) through a designer's service provider, to
	/// find the web project the editor is designed in.
	/// </summary>
	internal class DteServices
	{
		private IServiceProvider _provider;

		public DteServices(IServiceProvider provider)
		{
			_provider = provider;
		}

		/// <summary>
		/// The designed component's site serves the DTE where it has one; else the provider.
		/// </summary>
		public DteServices(ControlDesigner designer, IServiceProvider provider)
		{
			_provider = (designer.Component != null && designer.Component.Site != null) ? designer.Component.Site : provider;
		}

		/// <summary>
		/// The first project selected in Solution Explorer, or null outside Visual Studio.
		/// </summary>
		private Project GetActiveProject()
		{
			DTE dte = _provider == null ? null : _provider.GetService(typeof(DTE)) as DTE;
			if (dte == null)
			{
				return null;
			}
			object[] projects = dte.ActiveSolutionProjects as object[];
			return (projects == null || projects.Length == 0) ? null : projects[0] as Project;
		}

		/// <summary>
		/// The active project's folder (its FullPath property), or an empty string.
		/// </summary>
		public string GetActiveProjectFullPath()
		{
			object fullPath = GetProjectPropertyByName("FullPath");
			return fullPath == null ? String.Empty : (GetProjectPropertyValue(fullPath) as string ?? String.Empty);
		}

		public Properties GetActiveProjectProperties()
		{
			Project project = GetActiveProject();
			return project == null ? null : project.Properties;
		}

		/// <summary>
		/// The active project's property of that name, or null.
		/// </summary>
		public object GetProjectPropertyByName(string name)
		{
			Properties properties = GetActiveProjectProperties();
			if (properties == null)
			{
				return null;
			}
			foreach (Property property in properties)
			{
				if (property.Name == name)
				{
					return property;
				}
			}
			return null;
		}

		public object GetProjectPropertyValue(object property)
		{
			return ((Property)property).Value;
		}
	}
}
