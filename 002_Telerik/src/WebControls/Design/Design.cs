using System;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.Web.UI.Design;

// Design-time types that the controls' attributes name. The IDE's designer host loads them.
namespace Telerik.WebControls.Design
{
	/// <summary>Designer of RadDateInput.</summary>
	public class DatePickerDesigner : ControlDesigner
	{
	}

	/// <summary>Designer of RadMaskedTextBox.</summary>
	public class MaskedTextBoxDesigner : ControlDesigner
	{
	}

	/// <summary>Editor of RadDateInput.DateFormat.</summary>
	public class DateFormatPropertyEditor : UITypeEditor
	{
	}

	/// <summary>Editor of RadDateInput.RadCalendarID.</summary>
	public class RadCalendarIDPropertyEditor : UITypeEditor
	{
	}

	/// <summary>Editor of RadMaskedTextBox.Mask and DisplayMask.</summary>
	public class MaskPropertyEditor : UITypeEditor
	{
	}

	/// <summary>Editor of RadMaskedTextBox.MaskParts and DisplayMaskParts.</summary>
	public class MaskPartCollectionEditor : CollectionEditor
	{
		public MaskPartCollectionEditor(Type type) : base(type)
		{
		}
	}
}

namespace Telerik.WebControls.Design.DatePickerAttributes
{
	/// <summary>
	/// Tells whether a date input's property is shown among a date picker's properties.
	/// </summary>
	[AttributeUsage(AttributeTargets.Property)]
	public class DatePickerBrowsableAttribute : Attribute
	{
		public DatePickerBrowsableAttribute(bool browsable)
		{
			Browsable = browsable;
		}

		public bool Browsable { get; private set; }
	}
}
