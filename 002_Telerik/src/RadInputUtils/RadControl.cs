/*
 * Provides the abstract base class for this library's web controls. It resolves where the shared
 * RadControls folder, the control's own folder and its versioned Scripts folder are, both at run
 * time and in a designer. Before rendering it checks that the scripts folder exists and that a
 * license is valid, and it writes script tags so each key is emitted only once per request.
 * Per-request state lives in HttpContext.Items: the table of registered keys here, plus the values
 * Licensing reads. Derived controls override the virtual properties to supply script lists and
 * scripts, and call CheckWorkingConditions to get HTML to show in place of the control.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Configuration;
using System.IO;
using System.Resources;
using System.Runtime.CompilerServices;
using System.Web;
using System.Web.UI;
using System.Web.UI.Design;
using System.Web.UI.WebControls;

using Telerik.WebControls.Ide.Common.RadInput;
using Telerik.WebControls.Ide.IntelliSense.RadInput;


#region DONTPUBLISH

namespace Telerik.WebControls.Ide.IntelliSense.RadInput
{
	/// <summary>
	/// Stores the namespace string passed on a control class, as RadControl below does.
	/// </summary>
	public class RadControlAutoIntelliSenseAttribute : RadDescriptorAttribute
	{
		public RadControlAutoIntelliSenseAttribute(string nsPrefix) : base() {
			NsPrefix = nsPrefix;
		}
		public string NsPrefix { get; private set; }
	}

	public class RadDescriptorAttribute : Attribute
	{
		public RadDescriptorAttribute() {}
	}
}
#endregion

namespace Telerik.RadInputUtils
{
	/// <summary>
	/// Tags the class with an IntelliSense namespace string, which is kept in NsPrefix.
	/// </summary>
	[RadControlAutoIntelliSense("http://schemas.telerik.com/Intellisense/RadInput")]
	public abstract class RadControl : System.Web.UI.WebControls.WebControl
	{
		#region Consts


		private const string DefaultRadControlsDir = "~/RadControls/";

		private const string MessageRadControlsNotPresent = "You have not copied the RadControls folder to the root folder of your web-application or you have applied an update incorrectly. To resolve the problem, review <a href='http://www.telerik.com/support/knowledge-base/kb-article.aspx?b454K=BhB&amp;b454T=YKj'>this link</a>.";

		private const string licenseFileSchemaResource = "Telerik.WebControls.{0}Resources.SchemaLicense.xsd";

		#endregion

		#region Static members

		/// <summary>
		/// Static, so every control shares one version read from this assembly.
		/// </summary>
		private static ControlVersion _version = new ControlVersion();

		#endregion

		#region Instance members

		/// <summary>
		/// Default host for the trial-key link; SiteDomain lets a per-request Context.Items value
		/// override it.
		/// </summary>
		private string _siteDomain = "www.telerik.com";
		private string _applicationPath = string.Empty;
		
		#endregion

		internal bool IsDesignMode
		{
			get
			{
				return DesignMode;
			}
		}

		#region Event and delegate definition

		public delegate void RadControlsDirChangedHandler(RadControl control);
		private RadControlsDirChangedHandler radControlsDirChanged;

		/// <summary>
		/// The Synchronized accessors lock while subscribers are added or removed. The event is
		/// raised each time RadControlsDir is assigned.
		/// </summary>
		protected event RadControlsDirChangedHandler RadControlsDirChanged
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add
			{
				radControlsDirChanged += value;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove
			{
				radControlsDirChanged -= value;
			}
		}

		#endregion

		#region Properties

		/// <summary>
		/// Gets/Sets a relative path to RadControls folder.
		/// If you keep this property empty and use RadControl in ASP.Net Web Form applications, it 
		/// will try to find "Telerik.WebControls.RadControlsDir" key in Web.Config file. If this key is  
		/// not defined RadControl assumes that RadControls folder is located in the root of web application.
		/// </summary>
		[Category("Behavior"), NotifyParentProperty(true), DefaultValue(DefaultRadControlsDir), 
		Description("Relative path to RadControls folder.")]
		public string RadControlsDir
		{
			get
			{
				// Lookup order is the ViewState value, then the app setting, then
				// "~/RadControls/". Only a value assigned through the setter is forced to end with
				// a slash.
				string radControlsDir = (string)ViewState["RadControlsDir"];

				if (radControlsDir == null)
				{
					if (ConfigurationSettings.AppSettings["Telerik.WebControls.RadControlsDir"] != null)
						radControlsDir = ConfigurationSettings.AppSettings["Telerik.WebControls.RadControlsDir"];
					else
						radControlsDir = DefaultRadControlsDir;
				}

				return radControlsDir;
			}
			set
			{
				ViewState["RadControlsDir"] = EndWithSlash(value);

				// Subscribers are notified after the value is stored, even when it equals the old
				// one.
				if (radControlsDirChanged != null)
					radControlsDirChanged(this);
			}
		}


		/// <summary>
		/// Returns the version of the assembly that holds the control
		/// </summary>
		[Browsable(true),
		Category("Misc"),
		Description("Gets component's current version"),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public static ControlVersion Version
		{
			get
			{
				return RadControl._version;
			}
		}

		[
		Browsable(false), 
		Description("This property provides the Application Path data. Could be used in user scenarios requiring " +
			" such type of data, like URI building or resources (navigation links and images). Appends the \"/\" character at the end "+
			"of the path automatically.")
		]
		internal string ApplicationPath
		{
			get
			{
				// Concatenating with "" makes a null cache count as empty. For example, an
				// application path of "/app" becomes "/app/", and "/" stays "/". Outside a request
				// the empty result is cached as empty, so the next read tries again.
				if ((_applicationPath + "") == string.Empty)	
				{
					if (HttpContext.Current != null)
						_applicationPath = EndWithSlash(HttpContext.Current.Request.ApplicationPath);
					else
						_applicationPath = string.Empty;
				}

				return _applicationPath;
			}
		}

		internal bool IsLocalhost
		{
			get
			{
				// Outside a request both server variables come back empty, so the result is false.
				return (GetServerVariable("SERVER_NAME").ToLower() == "localhost") || (GetServerVariable("LOCAL_ADDR") == "127.0.0.1");
			}
		}

		internal string SiteDomain
		{
			get
			{
				if (this.Context.Items["TelerikSiteDomain"] != null)
					return (string)this.Context.Items["TelerikSiteDomain"];

				return _siteDomain;
			}
			set { _siteDomain = value; }
		}

		#endregion

		#region Methods

		/// <summary>
		/// Gets a server variable by name.
		/// </summary>
		/// <param name="name">The name of the variable to retrieve</param>
		/// <returns>The value of the variable</returns>
		internal string GetServerVariable(string name)
		{
			if (HttpContext.Current != null)
				return HttpContext.Current.Request.ServerVariables[name];
			else
				return string.Empty;
		}

		/// <summary>
		/// Resolves an url according to the startup mode of the application (Design/Runtime).
		/// </summary>
		/// <param name="url">The url to resolve.</param>
		/// <returns>Resolved url.</returns>
		virtual internal string ResolveAbsoluteUrl(string url)
		{
			// In a designer, a path that exists on disk under the project folder is preferred;
			// otherwise "~/" becomes the project's virtual folder. At run time "~/RadControls/" in
			// application "/app" becomes "/app/RadControls/". Only a literal "~/" is replaced, so
			// other paths pass through unchanged.
			if (this.DesignMode)
			{
				string physicalPath = ResolvePhysicalLocation(url);

				if (Directory.Exists(physicalPath) || File.Exists(physicalPath))
					return physicalPath;

				return url.Replace("~/", EndWithSlash(ProjectManagement.GetProjectVirtualFolder(GetSite())));
			}

			return url.Replace("~/", this.ApplicationPath);
		}


		//several class properties are declared internal for the purpouses of unit testing
		#region several class properties are declared internal for the purpouses of unit testing

		internal string RadControlsUrl
		{
			get
			{
				return EndWithSlash(this.ResolveAbsoluteUrl(this.RadControlsDir));
			}
		}

		internal string ControlUrl
		{
			get
			{
				return this.RadControlsUrl + EndWithSlash(ControlHelper.ControlTitle);
			}
		}
	
		internal virtual string ScriptsUrl
		{
			get
			{
				// Example: with RadControlsDir "~/RadControls/", application "/app" and version
				// 2.1.3, this gives "/app/RadControls/Input/Scripts/2_1_3/".
				return this.ControlUrl + EndWithSlash("Scripts") + EndWithSlash(Version.ToString("$m_$n_$b"));
			}
		}
		
		#endregion

				
		/// <summary>
		/// Determines whether the RadControl is in DesignMode or not.
		/// </summary>
		internal bool DesignMode
		{
			get
			{
				// if the server process has died in design mode, the Context property is Nothing
				// DesignMode ignores the Context hence the need for this check
				if (this.Context == null)
					return true;
				
				// Otherwise the control is in design mode only when it is sited in a designer that
				// says so.
				return ((this.Site != null) && (this.Site.DesignMode == true));
			}
		}

		/// <summary>
		///  Returns the the full physical path, by resolving relative paths that include the tilde (~).
		///	 This method must be used only in DesignMode.
		/// </summary>
		/// <param name="path">The relative path to resolve.</param>
		/// <returns>Resolved path.</returns>
		internal string ResolvePhysicalLocation(string path)
		{
			// With no site, or when the project folder cannot be found, the path is returned
			// unchanged.
			System.ComponentModel.ISite site = this.GetSite();

			if (site == null)
				return path;
	
			string prjFolder = ProjectManagement.GetProjectFolder(site);

			if (prjFolder != null)
				return path.Replace("~/", EndWithSlash(prjFolder));

			return path;
		}

		internal ISite GetSite()
		{
			if (this.Site != null)
				return this.Site;

			Control parentControl;
			// Walks up the parents, so a control nested inside another control can still use the
			// nearest ancestor's designer site.
			for(parentControl = this.Parent; parentControl != null; parentControl = parentControl.Parent)
			{
				if (parentControl.Site != null)
					return parentControl.Site;
			}

			return null;
		}
	

		internal static string EndWithSlash(string path)
		{
			// Uses Path.DirectorySeparatorChar if the path already contains it, otherwise
			// Path.AltDirectorySeparatorChar. On Windows, "C:\x" becomes "C:\x\" and "/app"
			// becomes "/app/".
			string sep = (path.IndexOf(Path.DirectorySeparatorChar) >= 0) ? Path.DirectorySeparatorChar.ToString() : Path.AltDirectorySeparatorChar.ToString();

			if (!path.EndsWith(sep))
				path += sep;

			return path;
		}

		protected string FormatControlMessage(string message, string color, bool showVersion)
		{			
			string VersionInfo = string.Empty;

			if (showVersion) 
				VersionInfo = string.Format("r.a.d.<b>{0}</b> v{1:$m.$n.$b}: ", ControlHelper.ControlName, Version);

			return string.Format("<span style=\"font:normal 8pt MS Sans Serif;background-color:white;color:{0}\">{1}{2}</span>", color, VersionInfo, message);
		}
		
		private string FormatControlMessage(string message, string color)
		{
			return FormatControlMessage(message, color, true);
		}

		private string FormatControlMessage(string message)
		{
			return FormatControlMessage(message, "red", true);
		}
				
		/// <summary>
		/// Checks if the scripts folder exists.
		/// </summary>
		/// <returns>true if the scripts folder exists</returns>
		protected bool CheckIfScriptsFolderExists()
		{
			// Needs a live HttpContext for MapPath; the folder checked is the versioned
			// ScriptsUrl.
			return Directory.Exists(HttpContext.Current.Server.MapPath(this.ScriptsUrl));
		}

		internal bool AtlasPartialRendering
		{
			get
			{
				return IsInAtlasPartialRendering(this);
			}
		}

		internal static bool IsInAtlasPartialRendering(Control target)
		{
			// Only requests with the header delta=true count as partial updates. The nearest
			// ancestor whose type name contains the UpdatePanel type name decides the result.
			if (HttpContext.Current != null
				&& HttpContext.Current.Request != null
				&& HttpContext.Current.Request.Headers["delta"] == "true")
			{
				Control ctrl = target.Parent;
				while (ctrl != null)
				{
					if (ctrl.GetType().FullName.IndexOf("Microsoft.Web.UI.UpdatePanel") != -1)
					{
						return InsideUpdatingAtlasUpdatePanel(ctrl);
					}
					
					ctrl = ctrl.Parent;

				}
			}

			return false;
		}

		private static bool InsideUpdatingAtlasUpdatePanel(Control updatePanel)
		{
			try
			{
				// Binds by name to the panel's IsUpdating getter. If the member is missing or has
				// a different shape, an ArgumentException is thrown and the control is treated as
				// not updating.
				BooleanDelegate isUpdating = (BooleanDelegate)Delegate.CreateDelegate(typeof(BooleanDelegate), updatePanel, "get_IsUpdating");
				return isUpdating();
			}
			catch (ArgumentException)
			{
				//the Atlas control set has changed quite a bit! This is accepted approach by the Atlas team!
				//the visible solution will at least allow us not to break the wembControls
				return false;
			}
		}

		private delegate bool BooleanDelegate();

		protected virtual string InitScript
		{
			get
			{
				return string.Empty;
			}
		}
		protected virtual string LocalizationLanguage
		{
			get
			{
				return string.Empty;
			}
		}
		protected virtual string LocalizationScript
		{
			get
			{
				return string.Empty;
			}
		}

		protected virtual string[] JavaScriptFiles
		{
			get
			{
				return new string[0];
			}
		}

		protected virtual string[] ControlCssFiles
		{
			get
			{
				return new string[0];
			}
		}

		internal string GetPostBackEventReference(Control control, string argument)
		{
			return this.Page.GetPostBackEventReference(control, argument);
		}

		internal static string GetPostBackEventReference(Page page, Control control, string argument)
		{
			return page.GetPostBackEventReference(control, argument);
		}

		protected bool CheckWorkingConditions(WorkingConditionFlags workingConditionFlags, out string errorMessage)
		{
			errorMessage = string.Empty;

			// Design mode skips every check and reports success.
			if (this.DesignMode)
				return true;

			// Flags are tested bit by bit, so All (3) runs both checks. A missing scripts folder
			// returns at once with a red message.
			if ((workingConditionFlags & WorkingConditionFlags.ScriptsFolder) == WorkingConditionFlags.ScriptsFolder)
				if (!CheckIfScriptsFolderExists())
				{
					errorMessage = FormatControlMessage(MessageRadControlsNotPresent);
					return false;
				}

			if ((workingConditionFlags & WorkingConditionFlags.LicenseKey) == WorkingConditionFlags.LicenseKey)
				if (!CheckLicenseKeys(out errorMessage) && !this.IsLocalhost)
					return false;

			return true;
		}

		protected bool CheckWorkingConditions(out string errorMessage)
		{
			return CheckWorkingConditions(WorkingConditionFlags.All, out errorMessage);
		}

		#endregion

		#region Methods for client script registration

		private static Hashtable GetRegisterHashtable()
		{
			Hashtable registeredScripts = null;

			// One Hashtable per request is kept in HttpContext.Items. Outside a request each call
			// returns a new table, so nothing is remembered between calls.
			if ((HttpContext.Current != null) && HttpContext.Current.Items.Contains("RadControlsScripts"))
			{
				registeredScripts = (Hashtable)HttpContext.Current.Items["RadControlsScripts"];
			}
			else
			{
				registeredScripts = new Hashtable();
				
				if (HttpContext.Current != null)
					HttpContext.Current.Items["RadControlsScripts"] = registeredScripts;
			}

			return registeredScripts;
		}

		internal static bool IsClientScriptBlockRegistered(string scriptKey)
		{
			Hashtable registeredScripts = GetRegisterHashtable();
			return registeredScripts.Contains(scriptKey);
		}

		internal static void RegisterClientScriptBlock(string scriptKey)
		{
			Hashtable registeredScripts = GetRegisterHashtable();
			// Hashtable.Add throws on a duplicate key, which is why every caller checks
			// IsClientScriptBlockRegistered first.
			registeredScripts.Add(scriptKey, true);
		}

		internal static void RenderOnce(HtmlTextWriter output, string htmlKey, string htmlBlock)
		{
			if (!IsClientScriptBlockRegistered(htmlKey))
			{
				RegisterClientScriptBlock(htmlKey);
				output.Write(htmlBlock);
			}
		}

		internal static void RenderScriptOnce(HtmlTextWriter output, string scriptKey, string scriptBlock)
		{
			if (!IsClientScriptBlockRegistered(scriptKey))
			{
				RegisterClientScriptBlock(scriptKey);
				RenderScript(output, scriptBlock);
			}
		}

		internal static void RenderScript(HtmlTextWriter output, string scriptBlock)
		{
			output.WriteBeginTag("script");
			output.WriteAttribute("type", "text/javascript");
			output.Write(">");
			output.Write(scriptBlock);
			output.WriteEndTag("script");
		}

		internal virtual void RenderScriptFile(HtmlTextWriter output, string scriptKey, string name)
		{
			if (!IsClientScriptBlockRegistered(scriptKey))
			{
				RegisterClientScriptBlock(scriptKey);
				RenderScriptFile(output, name);
			}
		}

		internal virtual void RenderScriptFile(HtmlTextWriter output, string relativeFilePath)
		{
			output.WriteBeginTag("script");
			output.WriteAttribute("type", "text/javascript");
			// The src is ScriptsUrl followed by the relative file path, for example
			// ".../Scripts/2_1_3/" plus "x.js".
			output.WriteAttribute("src", string.Format("{0}{1}", this.ScriptsUrl, relativeFilePath));
			output.Write(">");
			output.WriteEndTag("script");
		}

		internal virtual void RenderScriptFiles(HtmlTextWriter output)
		{
			foreach (string s in this.JavaScriptFiles)
			{
				// Each file name is its own key, so a file listed by several controls on one page
				// is written once per request.
				if (!IsClientScriptBlockRegistered(s))
				{
					RegisterClientScriptBlock(s);
					RenderScriptFile(output, s);
				}
			}
		}

		internal virtual void RenderScriptFiles(HtmlTextWriter output, string scriptsKey, params string[] relativeFilePaths)
		{
			// The whole group is registered under scriptsKey; the individual files in it are not
			// registered.
			if (!IsClientScriptBlockRegistered(scriptsKey))
			{
				RegisterClientScriptBlock(scriptsKey);
				foreach (string s in relativeFilePaths)
				{
					RenderScriptFile(output, s);
				}
			}
		}

		#endregion

		#region Licensing properties and method

		/// <summary>
		/// Specifies the relative path to the XML file
		/// that contains valid company name(s) and license key(s)
		/// </summary>
		[
		Category("Licensing"),
		Description("Specifies the relative path to the XML file that contains valid company name(s) and license key(s)."),
		Browsable(true),
		Bindable(true),
		DefaultValue("~/RadControls/LicenseFile.xml")
		]
		public string LicenseFile
		{
			get
			{
				// The default follows RadControlsDir, for example "~/RadControls/LicenseFile.xml".
				// It depends on that directory ending in a slash.
				if (ViewState["LicenseFile"] == null)
					return this.RadControlsDir + "LicenseFile.xml"; //due to backwards compatibility
				else
					return (string)ViewState["LicenseFile"];
			}
			set
			{				
				ViewState["LicenseFile"] = value;
			}
		}


		internal string LicenseFileUrl
		{
			get
			{
				return ResolveAbsoluteUrl(this.LicenseFile);
			}
		}

		protected bool CheckLicenseKeys(out string errorMessage)
		{
			// A new Licensing object is built on each call, so the license file is loaded and
			// validated again every time.
			Licensing licensing =new Licensing(this);
			errorMessage =  licensing.CheckLicenseKeys();
			// An empty message means the license is OK and there is no notice to show.
			return (string.Empty == errorMessage);
		}
		#endregion

		/// <summary>
		/// Bit flags; All is ScriptsFolder | LicenseKey.
		/// </summary>
		protected enum WorkingConditionFlags : int
		{
			None = 0,
			ScriptsFolder = 1,
			LicenseKey = 2,
			All = 3
		}
	}
}
