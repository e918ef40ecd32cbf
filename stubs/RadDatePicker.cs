// Stand-in for the date picker control, which is not part of this repository: a composite control
// holding one RadDateInput, to which DbSelectedDate and MinDate pass. It has no popup calendar.
using System;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Telerik.WebControls
{
	public class RadDatePicker : WebControl, INamingContainer
	{
		private readonly RadDateInput _dateInput = new RadDateInput();

		protected override void CreateChildControls()
		{
			_dateInput.ID = "dateInput";
			Controls.Add(_dateInput);
		}

		public object DbSelectedDate
		{
			get { return _dateInput.DbSelectedDate; }
			set { _dateInput.DbSelectedDate = value; }
		}

		public DateTime MinDate
		{
			get { return _dateInput.MinDate; }
			set { _dateInput.MinDate = value; }
		}
	}
}
