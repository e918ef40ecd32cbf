using System.ComponentModel;
using System.Drawing.Design;
using System.Globalization;
using System.Threading;
using System.Resources;
using System;
using System.ComponentModel.Design;
using System.Drawing;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using Telerik.RadInputUtils;
using Telerik.WebControls.Design;
using Telerik.WebControls.Design.DatePickerAttributes;

namespace Telerik.WebControls
{
	/// <summary>
	/// Represents a date input.
	/// </summary>
	[DescriptionAttribute("Telerik RadDateInput"),
	ValidationPropertyAttribute("ValidationDate"),
	ToolboxBitmap(typeof(RadDateInput), "Telerik.WebControls.RadDateInput.bmp"),
	ToolboxData("<{0}:RadDateInput Runat=server></{0}:RadDateInput>"),
	Designer(typeof(DatePickerDesigner))
	]
	public class RadDateInput : RadMaskedInputControl
	{
		private string _datePartPositionInfo = string.Empty;
		private string _displayDatePartPositionInfo = string.Empty;

		/// <summary>
		/// Creates a new instance of the <b>RadDateInput</b> control.
		/// </summary>
		public RadDateInput() : base()
		{
			RebuildMaskParts();
		}

		/// <summary>
		/// Gets or sets the date format.
		/// </summary>
		[DescriptionAttribute("Date format used by RadDateInput."),
		CategoryAttribute("Behavior"),
		BindableAttribute(true),
		DefaultValueAttribute("d"),
		Editor(typeof(DateFormatPropertyEditor), typeof(UITypeEditor)),
		NotifyParentProperty(true)
		]
		public string DateFormat
		{
			get
			{
				if (ViewState["DateFormat"] == null)
					return "d";
				else
					return (string)ViewState["DateFormat"];
			}
			set
			{
				ViewState["DateFormat"] = value;
				RebuildMaskParts();
			}
		}

		/// <summary>
		/// Gets or sets the display date format.
		/// </summary>
		public string DisplayDateFormat
		{
			get
			{
				if (ViewState["DisplayDateFormat"] == null)
					return null;
				else
					return (string)ViewState["DisplayDateFormat"];
			}
			set
			{
				ViewState["DisplayDateFormat"] = value;
				RebuildDisplayMaskParts();
			}
		}

		/// <summary>
		/// Gets or sets the rad calendar ID.
		/// </summary>
		[
			CategoryAttribute("Behavior"),
			DescriptionAttribute("RadCalendar server ID"),
			DefaultValueAttribute(""),
			DatePickerBrowsable(false),
			Editor(typeof(RadCalendarIDPropertyEditor), typeof(UITypeEditor))
		]
		public string RadCalendarID
		{
			get
			{
				if (ViewState["RadCalendarID"] == null)
					return "";
				else
					return (string)ViewState["RadCalendarID"];
			}
			set
			{
				ViewState["RadCalendarID"] = value;
			}
		}

		/// <summary>
		/// Gets or sets the selected date.
		/// </summary>
		[
			CategoryAttribute("Behavior"),
			BindableAttribute(true),
			DescriptionAttribute("The currently selected date."),
			DatePickerBrowsable(false)
		]
		public DateTime SelectedDate
		{
			get
			{
				string selectedFormat = DateFormatParser.MapShortCuts(this.DateFormat, DateTimeFormatInfo.GetInstance(this.Culture));
				DateTime selected = System.DateTime.ParseExact(TextWithLiterals, selectedFormat, Culture);

				if (selected < MinDate)
				{
					SelectedDate = MinDate;
					return MinDate;
				}
				return selected;
			}
			set
			{
				this.Text = value.ToString(DateFormat, Culture);
				DateTimeCopy = value;
			}
		}

		/// <summary>
		/// Gets or sets the selected date, boxed in an object.
		/// </summary>
		[
			DescriptionAttribute("The currently selected date, boxed in object"),
			DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
			Browsable(false),
			DatePickerBrowsable(false)
		]
		public object DbSelectedDate
		{
			get
			{
				if (IsEmpty)
					return null;
				else
					return SelectedDate;
			}
			set
			{
				if (value == null || value is System.DBNull)
					SelectedDate = MinDate;
				else if (value is string)
					SelectedDate = DateTime.Parse((string) value, Culture);
				else
					SelectedDate = (DateTime) value;
			}
		}

		/// <summary>
		/// Method used by the asp.net framework to add parsed subobjects to the control.
		/// Currently no-op for the date input control.
		/// </summary>
		/// <param name="obj">Object to be added.</param>
		protected override void AddParsedSubObject(object obj) {}

		/// <summary>
		/// Gets or sets the date time copy.
		/// </summary>
		private System.DateTime DateTimeCopy
		{
			get
			{
				if (ViewState["DateTimeCopy"] == null)
					return new DateTime();
				else
					return (System.DateTime)ViewState["DateTimeCopy"];
			}
			set
			{
				ViewState["DateTimeCopy"] = value;
			}
		}

		/// <summary>
		/// Reloads the mask parts.
		/// </summary>
		private void RebuildMaskParts()
		{
			DateFormatParser parser = new DateFormatParser(this.Culture);
			DatePartPositionInfo positions = new DatePartPositionInfo();
			parser.PopulateFromDateFormatInfo(_maskParts, positions, this.DateFormat);

			this.SelectedDate = DateTimeCopy;
			DatePartPositionInfo = positions.JSArrayDeclaration;
		}

		/// <summary>
		/// Reloads the display mask parts.
		/// </summary>
		private void RebuildDisplayMaskParts()
		{
			DateFormatParser parser = new DateFormatParser(this.Culture);
			DatePartPositionInfo positions = new DatePartPositionInfo();
			parser.PopulateFromDateFormatInfo(_displayMaskParts, positions, this.DisplayDateFormat);

			DisplayDatePartPositionInfo = positions.JSArrayDeclaration;
		}

		/// <summary>
		/// Gets or sets the date part position information.
		/// </summary>
		internal string DatePartPositionInfo
		{
			get
			{
				return _datePartPositionInfo;
			}
			set
			{
				_datePartPositionInfo = value;
			}
		}

		/// <summary>
		/// Gets or sets the display date part position information.
		/// </summary>
		internal string DisplayDatePartPositionInfo
		{
			get
			{
				return _displayDatePartPositionInfo;
			}
			set
			{
				_displayDatePartPositionInfo = value;
			}
		}

		/// <summary>
		/// Gets or sets the culture.
		/// </summary>
		[
			DescriptionAttribute("Culture used by RadDateInput to format the date."),
			CategoryAttribute("Behavior"),
			BindableAttribute(true),
			DatePickerBrowsable(false)
		]
		public CultureInfo Culture
		{
			get
			{
				if (ViewState["Culture"] == null)
					return Thread.CurrentThread.CurrentCulture;
				else
					return (CultureInfo)ViewState["Culture"];
			}
			set
			{
				ViewState["Culture"] = value;
				RebuildMaskParts();
			}
		}

		/// <summary>
		/// Gets or sets the client date changed.
		/// </summary>
		[
			CategoryAttribute("Client Events"),
			DefaultValueAttribute(""),
			DescriptionAttribute("Client date changed"),
			NotifyParentProperty(true)
		]
		public string OnClientDateChanged
		{
			get
			{
				if (ViewState["OnClientDateChanged"] == null)
					return String.Empty;
				else
					return (string)ViewState["OnClientDateChanged"];
			}

			set
			{
				ViewState["OnClientDateChanged"] = value;
			}
		}

		/// <summary>
		/// Gets or sets whether to allow empty date value.
		/// </summary>
		[
			CategoryAttribute("Behavior"),
			DescriptionAttribute("Enables the user to delete the date in RadDateInput."),
			DefaultValueAttribute(false),
			DatePickerBrowsable(false)
		]
		public bool AllowEmpty
		{
			get
			{
				if (ViewState["AllowEmpty"] == null)
					return false;
				else
					return (bool)ViewState["AllowEmpty"];
			}
			set
			{
				ViewState["AllowEmpty"] = value;
			}
		}

		/// <summary>
		/// Determines when MinDate/MaxDate constraints are applied.
		/// </summary>
		[
			CategoryAttribute("Behavior"),
			DefaultValueAttribute(DateRangeValidation.OnBlur),
			DescriptionAttribute("Determines when MinDate/MaxDate constraints are applied."),
			NotifyParentProperty(true)
		]
		public DateRangeValidation RangeValidation
		{
			get
			{
				if (ViewState["DateRangeValidation"] == null)
					return DateRangeValidation.OnBlur;
				else
					return (DateRangeValidation)ViewState["DateRangeValidation"];
			}
			set
			{
				ViewState["DateRangeValidation"] = value;
			}
		}
	
		/// <summary>
		/// Gets the validation date.
		/// </summary>
		[Browsable(false),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string ValidationDate
		{
			get
			{
				if (IsEmpty)
					return string.Empty;
				else
					return this.SelectedDate.ToString("d");
			}
		}

		/// <summary>
		/// Gets or sets the empty message (follows base implementation with just the ability to design the message)
		/// </summary>
		[
			CategoryAttribute("Behavior"),
			DefaultValueAttribute(""),
			DescriptionAttribute("Specifies the the empty date message."),
			NotifyParentProperty(true)
		]
		public override string EmptyMessage
		{
			get
			{
				return base.EmptyMessage;
			}
			set
			{
				base.EmptyMessage = value;
			}
		}

		/// <summary>
		/// Gets or sets the text.
		/// </summary>
		[
			Browsable(false),
			DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
			EditorBrowsable(EditorBrowsableState.Never)
		]
		public override string Text
		{
			get
			{
				return base.Text;
			}
			set
			{
				base.Text = value;

				DateTimeCopy = SelectedDate;
			}
		}

		/// <summary>
		/// Gets or sets the minimum date.
		/// </summary>
		[
			CategoryAttribute("Behavior"),
			BindableAttribute(true),
			DescriptionAttribute("The smallest date allowed by RadDateInput."),
			DefaultValueAttribute(typeof(DateTime), "1/1/1980"),
			DatePickerBrowsable(false)
		]
		public DateTime MinDate
		{
			get
			{
				if (ViewState["MinDate"] == null)
					return new DateTime(1980, 1, 1);
				else
					return (DateTime)ViewState["MinDate"];
			}
			set
			{
				ViewState["MinDate"] = value;
			}
		}
		

		/// <summary>
		/// Gets or sets the maximum date.
		/// </summary>
		[
			CategoryAttribute("Behavior"),
			BindableAttribute(true),
			DescriptionAttribute("The largest date allowed by RadDateInput."),
			DefaultValueAttribute(typeof(DateTime), "12/31/2099"),
			DatePickerBrowsable(false)
		]
		public DateTime MaxDate
		{
			get
			{
				if (ViewState["MaxDate"] == null)
					return new DateTime(2099, 12, 31);
				else
					return (DateTime)ViewState["MaxDate"];
			}
			set
			{
				ViewState["MaxDate"] = value;
			}
		}
		

		/// <summary>
		/// Gets the Empty status.
		/// </summary>
		[
			Browsable(false),
			DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
		]
		public bool IsEmpty
		{
			// if allowEmpty is false, we always consider the control to be non-empty
			// if the date is equal to the lower bound of the control, we say that the
			// control is empty.
			get
			{
				if (AllowEmpty == false)
					return false;
				return (SelectedDate == MinDate);
			}
		}

		/// <summary>
		/// Initialize DateInput client object
		/// </summary>
		internal override void InitializeClientObject(ClientObjectRenderer renderer)
		{
			renderer.BooleanProperty("AllowEmptyEnumerations", this.AllowEmptyEnumerations, false);
			renderer.BooleanProperty("AllowEmpty", AllowEmpty, false);
			renderer.BooleanProperty("RangeValidation", RangeValidation == DateRangeValidation.OnBlur, false);
			renderer.StringProperty("OnClientDateChanged", OnClientDateChanged, string.Empty);
			renderer.InvokeMethod("SetMinDate", String.Format("'{0}'", MinDate.ToString("MM/dd/yyyy HH:mm:ss", CultureInfo.InvariantCulture)));
			renderer.InvokeMethod("SetMaxDate", String.Format("'{0}'", MaxDate.ToString("MM/dd/yyyy HH:mm:ss", CultureInfo.InvariantCulture)));


			string displayInfo = (DisplayDatePartPositionInfo.Length == 0) ? "[]" : DisplayDatePartPositionInfo;
			renderer.InvokeMethod("InitializePartTypes", DatePartPositionInfo + "," + displayInfo);

			// If this control has a RadCalendarID assigned to it, let's make sure we can find the control specified
			// and renderer the clientobject.SetCalendar() method.
			if ((RadCalendarID != String.Empty) && (RadCalendarID != null) && !this.DesignMode)
			{
				Control calendar = NamingContainer.FindControl(RadCalendarID);
				if ((calendar == null) || (calendar.GetType().FullName.IndexOf("RadCalendar") < 0))
				{
					throw new HttpException("Cannot find a RadCalendar instance with ID " + RadCalendarID);
				}

				renderer.InvokeMethod("SetCalendar", String.Format("'{0}'", calendar.ClientID));
			}
		}

		/// <summary>
		/// Method called by the runtime to indicate that we need to try to parse the updated value from the
		/// hidden field instead of the value of the input box.
		/// </summary>
		/// <param name="postValue">Value of the input.</param>
		/// <param name="hiddenPostValue">Value of the hidden form field.This is non-null when the form was submitted
		/// by directly pressing a submit button or by link buttons.</param>
		/// <returns>A value indicating whether the value in the control was modified by the postback update or not.</returns>
		internal override bool LoadFromPostValue(string postValue, string hiddenPostValue)
		{
			DateTime parsed = DateTime.MinValue;

			if (hiddenPostValue == null || hiddenPostValue == string.Empty)
			{
				parsed = MinDate;
			}
			else
			{
				if (DisplayDateFormat != string.Empty)
				{
					try
					{
						parsed = DateTime.ParseExact(postValue, DisplayDateFormat, Culture);
					}
					catch
					{
					}
				}

				if (parsed == DateTime.MinValue)
				{
					try
					{
						parsed = DateTime.ParseExact(postValue, this.DateFormat, Culture);
					}
					catch
					{
					}
				}

				if (parsed == DateTime.MinValue)
				{
					try
					{
						parsed = DateTime.ParseExact(hiddenPostValue, HiddenFieldDateFormat,
							CultureInfo.InvariantCulture);
					}
					catch
					{
					}
				}
			}

			RebuildMaskParts();
			
			if (parsed == DateTime.MinValue || this.SelectedDate.Equals(parsed))
				return false;

			SelectedDate = parsed;
			return true;
		}

		/// <summary>
		/// Gets the hidden field date format.
		/// </summary>
		internal string HiddenFieldDateFormat
		{
			get
			{
				return "yyyy-M-d H:m:s";
			}
		}

		/// <summary>
		/// Returns the string that instantiates this control on the client
		/// </summary>
		/// <param name="writer">Output writer</param>
		internal override void CreateClientObject(HtmlTextWriter writer)
		{
			writer.Write("window[\"{0}\"] = new RadDateInput(\"{0}\", \"{1}\");", ClientID,
				RuntimeSkin);
		}

		/// <summary>
		/// Loads the previously saved state of the DateInput. Called after LoadControlState()
		/// </summary>
		/// <param name="savedState">Object containing view state.</param>
		protected override void LoadViewState(object savedState)
		{
			base.LoadViewState(savedState);
			RebuildMaskParts();
		}

		/// <summary>
		/// Gets or sets the prompt char.
		/// </summary>
		[
			CategoryAttribute("Behavior"),
			DefaultValueAttribute(' '),
			DescriptionAttribute("Gets or sets the prompt char."),
			BindableAttribute(true),
			NotifyParentProperty(true)
		]
		public override string PromptChar
		{
			get
			{
				if (ViewState["PromptChar"] == null)
					return " ";
				else
					return (string) ViewState["PromptChar"];
			}
			set
			{
				ViewState["PromptChar"] = value;
			}
		}

		/// <summary>
		/// Gets the initial hidden field value.
		/// </summary>
		protected override string InitialHiddenFieldValue
		{
			get
			{
				return this.SelectedDate.ToString(HiddenFieldDateFormat, CultureInfo.InvariantCulture);
			}
		}
	}

	/// <summary>
	/// Enum describing datepart literal types.Icludes standard .NET datetime formatting patterns and extensions.
	/// Implies a new format string for accessing the calendar day name.
	/// </summary>
	internal enum DateMaskPartType : short
	{
		Year = 0,
		FullYear = 1,
		Month = 2,
		Day = 3,
		DayOfWeek = 4,
		Hour12 = 5,
		Hour24 = 6,
		AMPM = 7,
		Minute = 8,
		Second = 9
	}

	/// <summary>
	/// Indicates when the min/max constraints of the RadDateInput are applied.
	/// </summary>
	public enum DateRangeValidation
	{
		/// <summary>
		/// Min/Max constraints are validated immediately. Bad values are replaced on the client.
		/// </summary>
		Immediate = 0,
	
		/// <summary>
		/// The contstraints are validated on the server.
		/// </summary>
		OnBlur
	}
}
