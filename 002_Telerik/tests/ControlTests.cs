/*
 * Tests that build the controls directly, with no request or page, covering the mask parser, how
 * text spreads over mask parts and reads back, dates per culture, date clamping and conversion,
 * post-back loading, and path and version strings.
 */
using System;
using System.Globalization;
using Telerik.RadInputUtils;
using Xunit;

namespace Telerik.WebControls.Tests
{
	/// <summary>
	/// The rules that the controls rest on, outside a request.
	/// </summary>
	public class ControlTests
	{
		[Fact]
		public void MaskTurnsIntoPartsAndBack()
		{
			RadMaskedTextBox box = new RadMaskedTextBox();
			// In C# this string is <1..12>/<Mr|Mrs>\#LA-#, which gives eight parts: the range,
			// '/', the options, an escaped '#' literal, L, A, '-' and #. The escaped literal must
			// be written back as \#.
			box.Mask = "<1..12>/<Mr|Mrs>\\#LA-#";
			Assert.Equal(8, box.MaskParts.Count);
			Assert.IsType<NumericRangeMaskPart>(box.MaskParts[0]);
			Assert.IsType<EnumerationMaskPart>(box.MaskParts[2]);
			Assert.IsType<LiteralMaskPart>(box.MaskParts[3]);
			Assert.Equal("<1..12>/<Mr|Mrs>\\#LA-#", box.Mask);
		}

		[Fact]
		public void TextLandsTheSameWithOrWithoutLiterals()
		{
			RadMaskedTextBox box = new RadMaskedTextBox { Mask = "(###) ###-####" };
			// Literal parts take their own characters when those come next, so this text and the
			// bare digits below fill the same ten digit parts.
			box.Text = "(555) 123-4567";
			Assert.Equal("5551234567", box.Text);
			box.Text = "5551234567";
			Assert.Equal("(555) 123-4567", box.TextWithLiterals);
			Assert.Equal("(555) 123-4567", box.ValidationText);

			box.Text = "555";
			Assert.Equal("555_______", box.TextWithPrompt);
			Assert.Equal("(555) ___-____", box.TextWithPromptAndLiterals);
			// A posted text with prompt characters leaves those positions empty.
			box.TextWithLiterals = "(55_) 1__-____";
			// Each '_' is the prompt, so its position is skipped and left empty: 5, 5, empty, then
			// 1 and six empty digits, which read back as 551.
			Assert.Equal("551", box.Text);
			box.Text = "";
			Assert.Equal("", box.ValidationText);
		}

		[Fact]
		public void NumbersAreKeptInRangeAndOptionsMatchWhateverTheCase()
		{
			RadMaskedTextBox box = new RadMaskedTextBox { Mask = "<1..12>-<Mr|Mrs>-L" };
			box.Text = "15-mrs-7";
			// Traced: the range part is two characters long, so it reads 15 and clamps it to 12;
			// 'mrs' matches both options ignoring case, and the longer Mrs wins in its own casing;
			// L rejects 7 and stays empty but still moves past it.
			Assert.Equal("12-Mrs-", box.TextWithLiterals);
			Assert.Equal("12Mrs_", box.TextWithPrompt);
		}

		[Theory]
		[InlineData("en-US", "f")]
		[InlineData("de-DE", "D")]
		[InlineData("de-DE", "dd. MMM yyyy 'um' HH:mm:ss")]
		[InlineData("fr-FR", "dddd d MMMM yy h:mm tt")]
		public void DateRoundTripsThroughTheMask(string culture, string format)
		{
			RadDateInput input = new RadDateInput { Culture = new CultureInfo(culture), DateFormat = format };
			DateTime date = new DateTime(2026, 3, 9, 14, 5, 7);
			input.SelectedDate = date;
			// The expected value goes through the same format, so whatever a format leaves out,
			// such as the time under D, is left out of it too.
			DateTime expected = DateTime.ParseExact(date.ToString(format, input.Culture), format, input.Culture);
			Assert.Equal(expected, input.SelectedDate);
		}

		[Fact]
		public void DatePartTypesFollowTheFormat()
		{
			RadDateInput input = new RadDateInput { Culture = new CultureInfo("de-DE"), DateFormat = "d" };
			// de-DE's short date pattern dd.MM.yyyy gives Day, Month and FullYear, written as 3,
			// 2, 1; h:mm tt gives Hour12, Minute and AMPM, written as 5, 8, 7.
			Assert.Equal("[3,2,1]", input.DatePartPositionInfo);
			input.DisplayDateFormat = "h:mm tt";
			Assert.Equal("[5,8,7]", input.DisplayDatePartPositionInfo);
		}

		[Fact]
		public void DatesBeforeMinDateAreRaisedAndDbSelectedDateTakesEveryKind()
		{
			RadDateInput input = new RadDateInput { Culture = CultureInfo.InvariantCulture };
			Assert.Equal(new DateTime(1980, 1, 1), input.SelectedDate);
			input.SelectedDate = new DateTime(1970, 6, 1);
			Assert.Equal(input.MinDate, input.SelectedDate);

			input.DbSelectedDate = "2020-05-06";
			Assert.Equal(new DateTime(2020, 5, 6), input.DbSelectedDate);
			input.DbSelectedDate = new DateTime(2021, 7, 8);
			Assert.Equal(new DateTime(2021, 7, 8), input.SelectedDate);
			input.Culture = new CultureInfo("de-DE");
			input.DbSelectedDate = "24.12.2020";
			Assert.Equal(new DateTime(2020, 12, 24), input.SelectedDate);
			input.DbSelectedDate = DBNull.Value;
			Assert.Equal(input.MinDate, input.DbSelectedDate);
			Assert.False(input.IsEmpty);
			Assert.Equal("01/01/1980", input.ValidationDate);
		}

		[Fact]
		public void AllowEmptyMakesMinDateEmpty()
		{
			RadDateInput input = new RadDateInput { Culture = CultureInfo.InvariantCulture, AllowEmpty = true };
			input.DbSelectedDate = null;
			Assert.True(input.IsEmpty);
			Assert.Null(input.DbSelectedDate);
			Assert.Equal(string.Empty, input.ValidationDate);
			input.DbSelectedDate = new DateTime(2001, 2, 3);
			Assert.False(input.IsEmpty);
		}

		[Fact]
		public void PostedTextWinsThenTheHiddenFieldThenMinDate()
		{
			RadDateInput input = new RadDateInput { Culture = CultureInfo.InvariantCulture };
			// The posted text is tried first, then the hidden field's y-M-d H:m:s text. The result
			// tells whether the date changed, so posting the same date again returns false.
			Assert.True(input.LoadFromPostValue("03/04/2005", "2001-1-1 0:0:0"));
			Assert.Equal(new DateTime(2005, 3, 4), input.SelectedDate);
			Assert.True(input.LoadFromPostValue("not a date", "2001-2-3 4:5:6"));
			Assert.Equal(new DateTime(2001, 2, 3), input.SelectedDate);
			Assert.False(input.LoadFromPostValue("02/03/2001", "2001-2-3 0:0:0"));
			Assert.False(input.LoadFromPostValue("not a date", "nor this"));
			Assert.Equal(new DateTime(2001, 2, 3), input.SelectedDate);
			Assert.True(input.LoadFromPostValue("02/03/2001", ""));
			Assert.Equal(input.MinDate, input.SelectedDate);
		}

		[Fact]
		public void RadControlsDirAndVersionFormats()
		{
			RadMaskedTextBox box = new RadMaskedTextBox();
			Assert.Equal("~/RadControls/", box.RadControlsDir);
			box.RadControlsDir = "~/Controls";
			Assert.Equal("~/Controls/", box.RadControlsDir);
			Assert.Equal("1_0_0", RadControl.Version.MajorMinorBuildAsUrl);
			Assert.Equal("1.0", RadControl.Version.MajorMinor);
			Assert.Equal("1.0.0.0", RadControl.Version.ToString());
		}
	}
}
