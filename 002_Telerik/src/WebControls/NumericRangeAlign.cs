namespace Telerik.WebControls
{
	/// <summary>
	/// Specifies a numeric range alignment.
	/// </summary>
	public enum NumericRangeAlign
	{
		/// <summary>
		/// Minimum value will be aligned to the left edge of the control.
		/// </summary>
		Left = 0,

		/// <summary>
		/// Maximum value will be aligned to the right edge of the control.
		/// </summary>
		Right = 1
	}
}
