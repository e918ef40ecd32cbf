// Client objects of the inputs. The server's script creates one per control, sets its
// properties and calls the methods below; the text box and its hidden field post as they are.
function RadMaskedTextBox(id, skin)
{
	this.ID = id;
	this.Skin = skin;
	this.TextBox = document.getElementById(id);
	this.HiddenField = document.getElementById(id + "_Value");
}

function RadDateInput(id, skin)
{
	RadMaskedTextBox.call(this, id, skin);
}

RadDateInput.prototype.SetMinDate = function (date) { this.MinDate = new Date(date); };
RadDateInput.prototype.SetMaxDate = function (date) { this.MaxDate = new Date(date); };
RadDateInput.prototype.SetCalendar = function (calendarId) { this.CalendarID = calendarId; };
RadDateInput.prototype.InitializePartTypes = function (partTypes, displayPartTypes)
{
	this.PartTypes = partTypes;
	this.DisplayPartTypes = displayPartTypes;
};
