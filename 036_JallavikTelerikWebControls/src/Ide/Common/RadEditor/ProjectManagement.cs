/*
 * Wraps a DteServices instance so design-time code can reach the active project through the
 * Services property. Instances come only from GetProjectManagementInstance, which picks a
 * constructor by whether a designer is given. Two static helpers each build a short-lived
 * DteServices to read the project's full path or its BrowseURL property.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.Design;

namespace Jallavik.Telerik.WebControls.Ide.Common.RadEditor
{
	internal class ProjectManagement
	{
		private DteServices _Services;

		private ProjectManagement(IServiceProvider provider)
		{
			this._Services = new DteServices(provider);
		}

		private ProjectManagement(ControlDesigner designer, IServiceProvider provider)
		{
			this._Services = new DteServices(designer, provider);
		}

		/// <summary>
		/// Returns null whenever provider is null, whatever designer is, so callers must check the
		/// result.
		/// </summary>
		internal static ProjectManagement GetProjectManagementInstance(ControlDesigner designer, IServiceProvider provider)
		{
			if ((designer == null) && (provider != null))
			{				
				return new ProjectManagement(provider);
			}
			if ((designer != null) && (provider != null))
			{				
				return new ProjectManagement(designer, provider);
			}
			return null;
		}

		internal static string GetProjectFolder(IServiceProvider provider)
		{
			DteServices projectServices = new DteServices(provider);
			return projectServices.GetActiveProjectFullPath();				
		}

        /// <summary>
        /// Returns String.Empty when provider is null or no BrowseURL property is found; a
        /// non-string value becomes null through the as cast.
        /// </summary>
        internal static string GetProjectVirtualFolder(IServiceProvider provider)
        {
            if (provider != null)
            {
                DteServices projectServices = new DteServices(provider);
                // Called before the lookup by name, which uses the same DteServices instance.
                projectServices.GetActiveProjectProperties();

                object browseUrlProperty = null;

                browseUrlProperty = projectServices.GetProjectPropertyByName("BrowseURL");
                if (browseUrlProperty != null)
                {
                    return projectServices.GetProjectPropertyValue(browseUrlProperty) as string;
                }
            }

            return String.Empty;
        }

		public DteServices Services
		{
			get { return this._Services; }
		}

	}
}
