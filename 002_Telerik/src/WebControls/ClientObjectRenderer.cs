/*
 * Writes JavaScript statements aimed at window[clientID] into the writer: a property assignment
 * only when the value differs from its default, or a method call with an argument list the caller
 * builds. Only their semicolons separate the statements, so the caller must already be inside a
 * script block.
 */
using System;
using System.Web.UI;

namespace Telerik.WebControls
{
	/// <summary>
	/// Writes the statements that set up a control's client object, window[clientID]:
	/// a property only when it differs from its default, and method calls.
	/// </summary>
	internal class ClientObjectRenderer
	{
		private readonly HtmlTextWriter _writer;
		private readonly string _clientObject;

		internal ClientObjectRenderer(HtmlTextWriter writer, string clientID)
		{
			_writer = writer;
			_clientObject = "window[\"" + clientID + "\"]";
		}

		internal void BooleanProperty(string name, bool value, bool defaultValue)
		{
			if (value != defaultValue)
				Property(name, value ? "true" : "false");
		}

		internal void StringProperty(string name, string value, string defaultValue)
		{
			// Backslashes are doubled first so the escapes added after them are not doubled again;
			// '</' is split so a value holding </script> cannot close the block.
			if (value != defaultValue)
				Property(name, "'" + (value ?? string.Empty).Replace("\\", "\\\\").Replace("'", "\\'").Replace("\r", "\\r").Replace("\n", "\\n").Replace("</", "<\\/") + "'");
		}

		internal void EnumProperty(string name, Enum value, Enum defaultValue)
		{
			if (!value.Equals(defaultValue))
				Property(name, Convert.ToInt32(value).ToString());
		}

		internal void InvokeMethod(string name, string args)
		{
			_writer.Write("{0}.{1}({2});", _clientObject, name, args);
		}

		private void Property(string name, string jsValue)
		{
			_writer.Write("{0}.{1} = {2};", _clientObject, name, jsValue);
		}
	}
}
