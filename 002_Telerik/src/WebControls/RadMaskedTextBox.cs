using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.Drawing;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using Telerik.RadInputUtils;
using Telerik.WebControls.Design;

namespace Telerik.WebControls
{
	/// <summary>
	/// Enables end-users to input a specific pattern of characters and allows you to control the user input.
	/// </summary>
	[
	ToolboxData("<{0}:RadMaskedTextBox Runat=server></{0}:RadMaskedTextBox>"),
	ValidationProperty("ValidationText"),
	Description("Telerik RadMaskedTextBox"),
	ToolboxBitmap(typeof(RadMaskedTextBox), "Telerik.WebControls.RadMaskedTextBox.bmp"),
	Designer(typeof(Telerik.WebControls.Design.MaskedTextBoxDesigner))
	]
	public class RadMaskedTextBox : RadMaskedInputControl
	{
		/// <summary>
		/// Initializes a new instance of the RadMaskedTextBox class.
		/// </summary>
		public RadMaskedTextBox() : base() {}


		/// <summary>
		/// Gets or sets the Mask of the RadMaskedTextBox.
		/// </summary>
		[
		Category("Behavior"),
		Editor(typeof(MaskPropertyEditor), typeof(UITypeEditor)),
		DefaultValueAttribute("")
		]
		public string Mask
		{
			get
			{
				return MaskParts.Mask;
			}
			set
			{
				MaskParts.Mask = value;
			}
		}

		/// <summary>
		/// Gets or sets The Display Mask of the RadMaskedTextBox.
		/// </summary>
		[
		Category("Behavior"),
		Editor(typeof(MaskPropertyEditor), typeof(UITypeEditor)),
		DefaultValueAttribute(""),
		]
		public string DisplayMask
		{
			get
			{
				return DisplayMaskParts.Mask;
			}
			set
			{
				DisplayMaskParts.Mask = value;
			}
		}

		/// <summary>
		/// Gets or sets a value which represents the position of the formatted value.
		/// </summary>
		[
		Category("Behavior"),
		DefaultValue(DisplayFormatPosition.Left)
		]
		public DisplayFormatPosition DisplayFormatPosition
		{
			get
			{
				if (ViewState["DisplayFormatPosition"] == null)
					return DisplayFormatPosition.Left;
				else
					return (DisplayFormatPosition) ViewState["DisplayFormatPosition"];
			}
			set
			{
				ViewState["DisplayFormatPosition"] = value;
			}
		}

		/// <summary>
		/// Gets the text of the RadMaskedTextBox including the PromptChar in the place of each position in the mask.
		/// </summary>
		[
		Category("Behavior"),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
		Description("Text including prompt.")
		]
		public string TextWithPrompt
		{
			get
			{
				return base.TextWithPrompt;
			}
		}

		/// <summary>
		/// Gets or sets the Text of the RadMaskedTextBox including the mask.
		/// </summary>
		[
		Category("Behavior"),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
		Description("Text including literals.")
		]
		public string TextWithLiterals
		{
			get
			{
				return base.TextWithLiterals;
			}
			set
			{
				Text = value;
			}
		}

		/// <summary>
		/// Gets the string displayed in the input box including the prompt chars and literals.
		/// </summary>
		[
		Category("Behavior"),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
		Description("Text with prompt and literals")
		]
		public string TextWithPromptAndLiterals
		{
			get
			{
				return base.TextWithPromptAndLiterals;
			}
		}

		/// <summary>
		/// Gets the control text appropriate for performing a standard validation operation.
		/// </summary>
		[Browsable(false),
		EditorBrowsable(EditorBrowsableState.Never)]
		public string ValidationText
		{
			get
			{
				if (Text == String.Empty)
					return String.Empty;
				return TextWithLiterals;
			}
		}

		/// <summary>
		/// A collection of the mask parts of the input.
		/// Parts will be rendered in the same order they appear in the collection.
		/// </summary>
		[
			Category("Behavior"),
			DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
			Editor(typeof(MaskPartCollectionEditor), typeof(UITypeEditor))
		]
		public MaskPartCollection MaskParts
		{
			get
			{
				return _maskParts;
			}
		}

		/// <summary>
		/// A collection of the mask parts of the input.
		/// Parts will be rendered in the same order they appear in the collection.
		/// </summary>
		[
			Category("Behavior"),
			DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
			Editor(typeof(MaskPartCollectionEditor), typeof(UITypeEditor))
		]
		public MaskPartCollection DisplayMaskParts
		{
			get
			{
				return _displayMaskParts;
			}
		}

		/// <summary>
		/// Client-side event which fires when the enumeration changes as the result of user input.
		/// </summary>
		[
		Category("Client Events"),
		DefaultValueAttribute(""),
		Description("Client enumeration changed")
		]
		public string OnClientEnumerationChanged
		{
			get
			{
				if (ViewState["OnClientEnumerationChanged"] == null)
					return String.Empty;
				else
					return (string) ViewState["OnClientEnumerationChanged"];
			}

			set
			{
				ViewState["OnClientEnumerationChanged"] = value;
			}
		}

		/// <summary>
		/// Client-side event which fires when the caret is moved up.
		/// </summary>
		[
		Category("Client Events"),
		DefaultValueAttribute(""),
		Description("Client move up")
		]
		public string OnClientMoveUp
		{
			get
			{
				if (ViewState["OnClientMoveUp"] == null)
					return String.Empty;
				else
					return (string) ViewState["OnClientMoveUp"];
			}

			set
			{
				ViewState["OnClientMoveUp"] = value;
			}
		}

		/// <summary>
		/// Client-side event which fires when the caret is moved down.
		/// </summary>
		[
		Category("Client Events"),
		DefaultValueAttribute(""),
		Description("Client move down")
		]
		public string OnClientMoveDown
		{
			get
			{
				if (ViewState["OnClientMoveDown"] == null)
					return String.Empty;
				else
					return (string) ViewState["OnClientMoveDown"];
			}

			set
			{
				ViewState["OnClientMoveDown"] = value;
			}
		}

		/// <summary>
		/// Client-side event which fires when user input that does not match the mask is attempted, for example
		/// inputting a numeric value into a slot that expects a literal.
		/// </summary>
		[
		Category("Client Events"),
		DefaultValueAttribute(""),
		Description("Client error")
		]
		public string OnClientError
		{
			get
			{
				if (ViewState["OnClientError"] == null)
					return String.Empty;
				else
					return (string) ViewState["OnClientError"];
			}

			set
			{
				ViewState["OnClientError"] = value;
			}
		}

		/// <summary>
		/// Client-side event which fires when the value in the control changes, including via user input.
		/// </summary>
		[
		Category("Client Events"),
		DefaultValueAttribute(""),
		Description("Client value changed")
		]
		public string OnClientValueChanged
		{
			get
			{
				if (ViewState["OnClientValueChanged"] == null)
					return String.Empty;
				else
					return (string) ViewState["OnClientValueChanged"];
			}

			set
			{
				ViewState["OnClientValueChanged"] = value;
			}
		}

		/// <summary>
		/// Client-side event which fires when the RadToolTip of the control should be shown.
		/// This event is fired on mouseover of the RadMaskedTextBox.
		/// Returning false from this event will not cancel the default client-side behavior.
		/// </summary>
		[
		Category("Client Events"),
		DefaultValueAttribute(""),
		Description("Client show hint")
		]
		public string OnClientShowHint
		{
			get
			{
				if (ViewState["OnClientShowHint"] == null)
					return String.Empty;
				else
					return (string) ViewState["OnClientShowHint"];
			}

			set
			{
				ViewState["OnClientShowHint"] = value;
			}
		}


		/// <summary>
		/// Initialize this maskedTextBox client object
		/// </summary>
		internal override void InitializeClientObject(ClientObjectRenderer renderer)
		{
			renderer.EnumProperty("DisplayFormatPosition", this.DisplayFormatPosition,
				DisplayFormatPosition.Left);

			renderer.StringProperty("OnClientEnumerationChanged", OnClientEnumerationChanged,
				string.Empty);
			renderer.StringProperty("OnClientMoveUp", OnClientMoveUp, string.Empty);
			renderer.StringProperty("OnClientMoveDown", OnClientMoveDown, string.Empty);
			renderer.StringProperty("OnClientError", OnClientError, string.Empty);
			renderer.StringProperty("OnClientValueChanged", OnClientValueChanged, string.Empty);
			renderer.StringProperty("OnClientShowHint", OnClientShowHint,
				string.Empty);

			renderer.BooleanProperty("AllowEmptyEnumerations", AllowEmptyEnumerations, false);
		}

		/// <summary>
		/// Returns the string that instantiates this control on the client.
		/// </summary>
		/// <param name="writer">Output writer.</param>
		internal override void CreateClientObject(HtmlTextWriter writer)
		{
			writer.Write("window[\"{0}\"] = new RadMaskedTextBox(\"{0}\", \"{1}\");", ClientID,
				RuntimeSkin);
		}
	}
}
