/*
 * Tests against pages served by the real host. One LocalhostHost, shared by every test in the
 * class through xUnit's class fixture, serves the Default, Cases and Calendar pages, while the
 * last test starts its own host on another address and server name. The tests read the rendered
 * HTML and script text, and post a form back with Host.PostBack.
 */
using System.Collections.Generic;
using System.Net.Http;
using System.Text.RegularExpressions;
using Xunit;

namespace Telerik.WebControls.Tests
{
	public class LocalhostHost : Host
	{
		public LocalhostHost() : base("127.0.0.1", "localhost")
		{
		}
	}

	/// <summary>
	/// The controls on pages served by the real host.
	/// </summary>
	public class ServedTests : IClassFixture<LocalhostHost>
	{
		private readonly string _url;

		public ServedTests(LocalhostHost host)
		{
			_url = host.Url;
		}

		[Fact]
		public void ExamplePageRendersBothControlsAndShowsWhatWasPosted()
		{
			string page = Host.Get(_url + "Default.aspx");
			Assert.Contains("name=\"Picked\" value=\"01/01/1980\"", page);
			Assert.Contains("name=\"Phone\" value=\"(___) ___-____\"", page);
			// The script file is written once a request, whatever the count of controls.
			Assert.Single(Regex.Matches(page, "src=\"/Shared/RadControls/Input/Scripts/1_0_0/RadInput.js\""));
			Assert.Contains("window[\"Picked\"] = new RadDateInput(\"Picked\", \"\");", page);
			// [2,3,1] is Month, Day and FullYear, the part types of an MM/dd/yyyy date.
			Assert.Contains("window[\"Picked\"].InitializePartTypes([2,3,1],[]);", page);
			Assert.Contains("window[\"Phone\"] = new RadMaskedTextBox(\"Phone\", \"\");", page);

			string posted = Host.PostBack(_url + "Default.aspx", page, new Dictionary<string, string>
			{
				{ "Picked", "12/24/2026" }, { "Phone", "5551234567" }, { "Send", "Send" }
			});
			// The digits alone fill the phone mask, so the page shows them with literals while the
			// hidden field keeps them without.
			Assert.Contains("Date: 2026-12-24; phone: (555) 123-4567", posted);
			Assert.Contains("name=\"Picked\" value=\"12/24/2026\"", posted);
			Assert.Contains("name=\"Phone_Value\" value=\"5551234567\"", posted);
		}

		[Fact]
		public void CasesPageRendersCultureClientPropertiesAndMessages()
		{
			string page = Host.Get(_url + "Cases.aspx");
			Assert.Contains("name=\"German\" value=\"Dienstag, 1. Januar 1980\"", page);
			// The hidden field is read back in the invariant culture, whatever the page's culture.
			Assert.Contains("name=\"German_Value\" value=\"1980-1-1 0:0:0\"", page);
			Assert.Contains("window[\"Events\"].DisplayFormatPosition = 1;", page);
			Assert.Contains("window[\"Events\"].OnClientValueChanged = 'changed';", page);
			Assert.Contains("window[\"Events\"].AllowEmptyEnumerations = true;", page);
			Assert.DoesNotContain("OnClientError", page);
			Assert.Contains("You have not copied the RadControls folder", page);
			Assert.DoesNotContain("name=\"NoScripts\"", page);
			// On localhost a license file that fails the schema is reported, and the control still works.
			Assert.Contains("name=\"BadLicense\"", page);
			Assert.Contains("Your license file is invalid.", page);
		}

		[Fact]
		public void CalendarIdThatNamesNoCalendarFailsThePage()
		{
			using (HttpClient client = new HttpClient())
			{
				HttpResponseMessage response = client.GetAsync(_url + "Calendar.aspx").Result;
				Assert.Equal(500, (int)response.StatusCode);
				Assert.Contains("Cannot find a RadCalendar instance with ID NoSuchCalendar", response.Content.ReadAsStringAsync().Result);
			}
		}

		[Fact]
		public void AwayFromLocalhostTheControlsShowTheInvalidKeyMessageInstead()
		{
			// A second host at another loopback address under another server name. The using block
			// stops it and removes its site when the test ends.
			using (Host host = new Host("127.0.0.2", "intranet.test"))
			{
				string page = Host.Get(host.Url + "Default.aspx");
				Assert.Contains("You have not provided a valid license key", page);
				Assert.DoesNotContain("name=\"Picked\"", page);
				Assert.DoesNotContain("name=\"Phone\"", page);
			}
		}
	}
}
