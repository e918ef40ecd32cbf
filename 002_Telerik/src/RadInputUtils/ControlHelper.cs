/*
 * Holds shared constants for the input control: its lowercase name, a capitalized title built on
 * first use for folder and resource names, and the key and IV byte arrays that Licensing hands to
 * its license decryptor.
 */
namespace Telerik.RadInputUtils
{
	internal class ControlHelper
	{
		internal const string ControlName = "input";
		static string _controlUpper = string.Empty;

		internal static string ControlTitle
		{
			get 
			{ 
				// An empty string means the title has not been built yet; the first read turns
				// "input" into "Input" using invariant casing.
				if (_controlUpper == string.Empty)
					_controlUpper = ControlHelper.ControlName.Substring(0,1).ToUpper(System.Globalization.CultureInfo.InvariantCulture) + ControlHelper.ControlName.Substring(1);

				return _controlUpper; 
			}
		}

		/// <summary>
		/// Initializes a new instance of the ControlHelper class.
		/// </summary>
		private ControlHelper()
		{}

		/// <summary>
		/// Both arrays are 16 bytes, which is the key and block length the Rijndael decryptor in
		/// Licensing is given.
		/// </summary>
		internal static byte[] Key		= new byte[] {(byte)0,(byte)0,(byte)0,(byte)0,(byte)0,(byte)0,(byte)0,(byte)0,(byte)0,(byte)0,(byte)0,(byte)0,(byte)0,(byte)0,(byte)0,(byte)0};
		internal static byte[] Vector	= new byte[] {(byte)0,(byte)0,(byte)0,(byte)0,(byte)0,(byte)0,(byte)0,(byte)0,(byte)0,(byte)0,(byte)0,(byte)0,(byte)0,(byte)0,(byte)0,(byte)0};
	}
}
