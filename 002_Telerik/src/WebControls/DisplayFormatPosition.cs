namespace Telerik.WebControls
{
	/// <summary>
	/// Specifies a display text formatting.
	/// </summary>
	public enum DisplayFormatPosition
	{
		/// <summary>
		/// Format display text left.
		/// </summary>
		Left = 0,
		
		/// <summary>
		/// Format display text right.
		/// </summary>
		Right = 1
	}
}
