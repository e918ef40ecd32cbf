/*
 * Decides which licensing notice, if any, a control renders. CheckLicenseKeys loads the license
 * XML file, validates it against an XSD embedded as a resource through the inherited
 * ValidateDocument, and then tries each license element for this control. For each one the key is
 * Base64-decoded, decrypted with the shared ControlHelper key and IV, split into fields, and
 * checked against company, host name or IP, and expiry. The best result found, with localhost
 * treated as allowed, selects one outcome: no message, a trial notice shown at random, an
 * invalid-key notice or an expired notice. FormatTrialMessage builds each notice as an HTML span.
 */
using System;
using System.Text;
using System.Web;
using System.Xml;
using System.Reflection;
using System.Resources;
using System.Globalization;
using System.Security.Cryptography;
using System.IO;

namespace Telerik.RadInputUtils
{
	internal class Licensing:XmlDocumentValidator
	{
		#region resources (keep it clean)
		private const string FullProductNameFormat					= "r.a.d.<strong>{0}</strong>"; 
		private const string LicenseMessageKeyNeeded				= "Copyright telerik &copy; 2002-2006. To remove this message, please, obtain a";
		private const string LicenseMessageKeyInvalid				= "You have not provided a valid license key or company, or you are trying to access the control by domain name, IP, or server name. Please, use http://localhost instead or obtain a";
		private const string LicenseMessageKeyExpired				= "Copyright © telerik <<a href=\"http://www.telerik.com/\">http://www.telerik.com/</a>> 2002-2006. The trial key for this telerik product has expired. Contact the web administrator to remove this message, or click here <<a href=\"http://www.telerik.com/support/knowledge-base/kb-article.aspx?b454K=iWH&b454T=D\">http://www.telerik.com/support/knowledge-base/kb-article.aspx?b454K=iWH&b454T=D</a>> to extend the trial key.";
		private const string LicenseMessageValidationFailed			= "Your license file is invalid.  Validation error: ";
		private const string LicenseFileSchemaResource				= "Telerik.WebControls.{0}Resources.SchemaLicense.xsd";
		#endregion

		/// <summary>
		/// The notices for a missing or invalid key end with a trial-key link; the expired notice
		/// passes false and gets no link.
		/// </summary>
		private string KeyNeededHtml
		{
			get
			{
				return this.FormatTrialMessage(LicenseMessageKeyNeeded, true);
			}
		}
		
		private string KeyInvalidHtml
		{
			get
			{
				return this.FormatTrialMessage(LicenseMessageKeyInvalid, true);
			}
		}
		
		private string KeyExpiredHtml
		{
			get
			{
				return this.FormatTrialMessage(LicenseMessageKeyExpired, false);
			}
		}

		private string ProductName
		{
			get{ return string.Format(FullProductNameFormat, _controlName ) ;}
		}
		
		/// <summary>
		/// Major.minor.build of this assembly, for example "2.1.3".
		/// </summary>
		private string ProductVersion
		{
			get{ return _controlVersion.MajorMinorBuild ;}
		}

		#region isntance members
		private string _licenseXsdResource	= string.Empty;
		private ControlVersion _controlVersion =new ControlVersion();
		/// <summary>
		/// Both constructors chain to the first one, which always replaces this placeholder with
		/// ControlHelper.ControlName.
		/// </summary>
		private string _controlName			= "PLEASE CHANGE THE PRODUCT NAME";

		private	string _licenseFile			= string.Empty;
		private string _serverName			= string.Empty;
		private string _serverIP			= string.Empty;
		private string _siteDomain			= string.Empty;
		private bool _isLocalhost			= false;
		#endregion

		/// <summary>
		/// Takes every request-dependent input as a plain value, so validation works on these
		/// values and not on the live request. The schema resource name is built from the
		/// capitalized title, giving "Telerik.WebControls.InputResources.SchemaLicense.xsd".
		/// </summary>
		internal Licensing(string licenseFile, string serverName, string serverIP, string siteDomain, bool isLocalhost)
		{
			_licenseFile	= licenseFile;
			_serverName		= serverName;
			_serverIP		= serverIP;
			_siteDomain		= siteDomain;
			
			_isLocalhost	= isLocalhost;

			_controlName		= ControlHelper.ControlName;
			_licenseXsdResource	= string.Format(LicenseFileSchemaResource, ControlHelper.ControlTitle);
		}

		/// <summary>
		/// The server name is lowercased here so it can be compared with the lowercased licensed
		/// server in ValidateLicense.
		/// </summary>
		internal Licensing(RadControl control):this(control.LicenseFileUrl, control.GetServerVariable("SERVER_NAME").ToLower(), control.GetServerVariable("LOCAL_ADDR"), control.SiteDomain, control.IsLocalhost)
		{
		}

		/// <summary>
		/// Produces a white-background span holding the product name, the version, the message and,
		/// when notExpired is true, a link whose host is _siteDomain.
		/// </summary>
		private string FormatTrialMessage(string message, bool notExpired)
		{
			StringBuilder formatedMessage = new StringBuilder();
			
			formatedMessage.Append("<span style=\"font:normal 8pt MS Sans Serif;");
			formatedMessage.Append("color:black;background-color:white\">");
			formatedMessage.Append(this.ProductName);
			formatedMessage.Append(" ");
			formatedMessage.Append(this.ProductVersion);
			formatedMessage.Append(". ");
			formatedMessage.Append(message);
			formatedMessage.Append(" ");

			//display the trial key link only if the trial key hasn't expired
			if (notExpired)
			{
				// The link opens the faq page in a new window and returns false, so the "#" href
				// never navigates.
				formatedMessage.AppendFormat("<a href=\"#\" onclick=\"window.open('http://{0}/faq'); return false\">30-day trial key</a>", _siteDomain);					
			}

			formatedMessage.Append("</span>");
			
			return formatedMessage.ToString();
		}

		//this is not part of the API - lets leave it internal
		internal string CheckLicenseKeys()
		{
			string messageToDisplay = string.Empty;

			// The result starts as invalid. Only a matching license can raise it to LicenseOk, and
			// only an expired match can set LicenseExpired.
			ValidationResult intermediateResult = Licensing.ValidationResult.LicenseInvalid;
			string suffix = string.Empty;

			// With no license file set, the file steps are skipped and the result stays invalid,
			// so only the localhost rule below can allow the control.
			if (_licenseFile != string.Empty)
			{
				XmlDocument xmlLicDoc			= new XmlDocument();
				XmlTextReader xsdLicDoc			= null;

				try
				{
					// A null resolver stops the loader from fetching external DTDs or entities
					// that the file refers to.
					xmlLicDoc.XmlResolver = null;
					// MapPath needs a live HttpContext; _licenseFile is the already resolved
					// LicenseFileUrl.
					xmlLicDoc.Load(HttpContext.Current.Server.MapPath(_licenseFile));
					
					System.IO.Stream schemaStream=Assembly.GetExecutingAssembly().GetManifestResourceStream(_licenseXsdResource);

					//this should never happen, but if it does throw
					if (schemaStream == null)
						throw new System.Exception("There is no SchemaLicense.xsd resource in the product");

					xsdLicDoc = new XmlTextReader(schemaStream);

					//this should always be true for telerik license files, because they are consistent.
					if (ValidateDocument(xmlLicDoc, xsdLicDoc))				
					{
						// Only license elements whose control attribute equals "input" are
						// checked.
						foreach (XmlNode licNode in xmlLicDoc.SelectNodes("//license[@control = '" + _controlName + "']"))
						{
							ValidationResult licenseResult = ValidateLicense(licNode.Attributes["company"].Value, licNode.Attributes["licenseKey"].Value, _serverName, _serverIP);
		
							// The first OK license ends the loop. An expired license is
							// remembered, and a later invalid one never overwrites it, so expired
							// ranks above invalid whatever the element order.
							if (licenseResult == Licensing.ValidationResult.LicenseOk)
							{
								intermediateResult = Licensing.ValidationResult.LicenseOk;
								break;
							}
							else
							{
								if (licenseResult == Licensing.ValidationResult.LicenseExpired)
								intermediateResult = licenseResult;
							}
						}
					}
					else
					{
						// A schema failure returns at once with the validator's last message and
						// no link, so the localhost allowance below is never reached.
						return FormatTrialMessage(Licensing.LicenseMessageValidationFailed + LastValidationMessage, false);
					}
					xsdLicDoc.Close();
				}
				catch(XmlException)
				{
					//the license file could not be parsed - proceed as if no valid key was found
				}
				catch(System.IO.FileNotFoundException e)
				{
					return FormatTrialMessage(e.Message, false);
				}
			}

			// On localhost a missing, invalid or expired key still counts as OK, but the need-key
			// notice is kept as a possible message.
			if ((intermediateResult == Licensing.ValidationResult.LicenseExpired) || (intermediateResult == Licensing.ValidationResult.LicenseInvalid))
			{
				if (_isLocalhost)
				{
					intermediateResult = Licensing.ValidationResult.LicenseOk;
					suffix = this.KeyNeededHtml;   //pressent "need key" trial notification for localhost
				}
			}

			// When a real license matched, suffix is empty and an empty string is returned, which
			// RadControl.CheckLicenseKeys reads as success.
			if (intermediateResult == Licensing.ValidationResult.LicenseOk)
			{
				//display the trial notification randomly (10%) when running on localhost without a valid key
				if (suffix.Length > 0)
				{
					int rnd = 0;
					// The draw is stored in HttpContext.Items, so every control in one request
					// makes the same show-or-hide choice.
					if (HttpContext.Current.Items.Contains("RadControlRandomNumber"))
					{
						rnd = (int)HttpContext.Current.Items["RadControlRandomNumber"];
					}
					else
					{
						Random random = new Random(DateTime.Now.Millisecond);
						// Next(10) returns 0 to 9, so comparing with 4 shows the notice on about
						// one request in ten.
						rnd = random.Next(10);
						HttpContext.Current.Items.Add("RadControlRandomNumber", rnd);
					}

					if (rnd == 4)	//10%
					{
						messageToDisplay = suffix;
					}
				}
			}
			else
			{
				//if the be here but Validation was successful, we have invalid licenses
				if (intermediateResult == Licensing.ValidationResult.LicenseInvalid)
				{
					messageToDisplay = this.KeyInvalidHtml;	
				}
				else //else we have expired licenses
				{
					messageToDisplay = this.KeyExpiredHtml;		
				}
			}

			return messageToDisplay;
		}

		/// <summary>
		/// The decrypted license holds fields separated by character 1: [0] an exact server name,
		/// [1] the company, [2] the expiry date or "forever", [3] the licensed server or IP, [4]
		/// the format marker "v2", and an optional [5] "s1" that turns on IP matching.
		/// </summary>
		private ValidationResult ValidateLicense(string companyName, string encodedLicense, string serverName, string serverIP)
		{
			string license;
			try
			{
				// Bad Base64 throws a FormatException that is caught below; a decryption failure
				// inside DecryptLicense comes back as an empty string instead.
				license = this.DecryptLicense(Convert.FromBase64String(encodedLicense));
			}
			catch (FormatException)
			{
				//the license has invalid characters that cannot be parsed
				return Licensing.ValidationResult.LicenseInvalid;
			}

			//if the license key is invalid (key length is zero) then linensing.decript... returns string.Empty and Spilt returns an array with one element even though it is empty !
			string [] license_parts = license.Split(Convert.ToChar(1));

			if (license_parts.Length >= 5 && license_parts[4] == "v2" && license_parts[1] == companyName) {
				// Localhost accepts any host. Otherwise the server name must equal field 3
				// (lowercased), be a subdomain of it (licensed "a.b" matches "x.a.b" but not
				// "xa.b"), equal field 0 exactly, or pass the IP rule.
				if (_isLocalhost || serverName.EndsWith("." + LicensedServer(license_parts)) || serverName == LicensedServer(license_parts) || serverName == license_parts[0] || MatchesLicenseIP(license_parts, serverIP)) {
					DateTime expirationDate;
					//now set the expiration date.
					try
					{
						// Format "d" with en-US is the month/day/year short date. Any other text
						// fails to parse and is accepted only if it is exactly "forever".
						expirationDate = DateTime.ParseExact(license_parts[2], "d", new CultureInfo("en-US", true));
					}
					catch (FormatException)
					{
						if (license_parts[2] == "forever") {
							return Licensing.ValidationResult.LicenseOk;
						} else {
							return Licensing.ValidationResult.LicenseInvalid;
						}
					}

					TimeSpan timeLeft = expirationDate - DateTime.Now;

					// TimeSpan.Days truncates toward zero, so a license with less than a full day
					// left, or already past, counts as expired.
					if (timeLeft.Days > 0) {
						return Licensing.ValidationResult.LicenseOk;
					} else {
						return Licensing.ValidationResult.LicenseExpired;
					}
				}
			}

			return Licensing.ValidationResult.LicenseInvalid;
		}

		private bool MatchesLicenseIP(string[] licenseParts, string serverIP)
		{
			// IP matching applies only when field 5 is "s1"; field 3 is then compared with
			// LOCAL_ADDR exactly as written.
			return (licenseParts.Length >= 6 && licenseParts[5] == "s1" && this.LicensedIP(licenseParts) == serverIP);
		}

		private string LicensedIP(string[] licenseParts)
		{
			return licenseParts[3];
		}

		private string LicensedServer(string[] licenseParts)
		{
			return licenseParts[3].ToLower();
		}

		/// <summary>
		/// Decrypts in CBC mode with the shared 16-byte key and IV. Closing the CryptoStream
		/// processes the final block and strips padding, so a bad padding or a length that is not a
		/// multiple of 16 throws there and gives an empty string. ToArray still works after a
		/// MemoryStream is closed, which is why the bytes are read after Close.
		/// </summary>
		private string DecryptLicense(byte[] licenseKey)
		{
			string license = string.Empty;

			RijndaelManaged rmEcnryption = new RijndaelManaged();
			rmEcnryption.Mode = CipherMode.CBC;

			MemoryStream memDecri = new MemoryStream() ;
			CryptoStream csDecryption = new CryptoStream(memDecri, rmEcnryption.CreateDecryptor(ControlHelper.Key, ControlHelper.Vector), CryptoStreamMode.Write);
			// Write the byte array to the crypto stream and flush it.
			csDecryption.Write(licenseKey, 0, licenseKey.Length);

			try
			{
				// close the crypto stream
				csDecryption.Close();

				// close the memory stream
				memDecri.Close();

				// output decrypted data
				license=System.Text.Encoding.ASCII.GetString(memDecri.ToArray());		
			}
			catch (Exception)
			{
				csDecryption = null;
				license = "";
			}

			return license;
		}

		/// <summary>
		/// The result of checking one license element and of the whole check.
		/// </summary>
		private enum ValidationResult : int
		{
			LicenseInvalid = -1,
			LicenseExpired = 0,
			LicenseOk = 1
		}
	}
}
