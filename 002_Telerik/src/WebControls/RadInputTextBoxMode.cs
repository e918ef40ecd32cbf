using System;

namespace Telerik.WebControls
{
	/// <summary>
	/// Specifies the editing mode of the input.
	/// </summary>
	public enum RadInputTextBoxMode
	{
		/// <summary>
		/// Single-line textbox.
		/// </summary>
		SingleLine = 0,

		/// <summary>
		/// Multi-line textbox.
		/// </summary>
		MultiLine = 1
	}
}
