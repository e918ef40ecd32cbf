using System.ComponentModel;
using System.Web.UI.Design;

namespace Telerik.WebControls.Ide.Common.RadInput
{
	/// <summary>
	/// The web project's folders at design time, from the designer's IWebApplication service.
	/// </summary>
	public static class ProjectManagement
	{
		/// <summary>The project's physical folder, or null when the designer gives none.</summary>
		public static string GetProjectFolder(ISite site)
		{
			IProjectItem root = GetRoot(site);
			return root == null ? null : root.PhysicalPath;
		}

		/// <summary>The project's root as an app-relative URL, or an empty string when the designer gives none.</summary>
		public static string GetProjectVirtualFolder(ISite site)
		{
			IProjectItem root = GetRoot(site);
			return root == null ? string.Empty : root.AppRelativeUrl;
		}

		private static IProjectItem GetRoot(ISite site)
		{
			IWebApplication application = site == null ? null : (IWebApplication)site.GetService(typeof(IWebApplication));
			return application == null ? null : application.RootProjectItem;
		}
	}
}
