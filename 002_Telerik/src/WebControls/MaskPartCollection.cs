using System;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Text;

namespace Telerik.WebControls
{
	/// <summary>
	/// The parts of an input mask, in the order they are shown. Mask syntax:
	/// <c>#</c> a digit; <c>L</c> a letter; <c>A</c> a letter or a digit;
	/// <c>&lt;1..12&gt;</c> a number from the first bound to the second;
	/// <c>&lt;Mr|Mrs|Ms&gt;</c> one of the options;
	/// <c>\c</c> the character c itself; any other character is a literal that stands for itself.
	/// </summary>
	public class MaskPartCollection : Collection<MaskPart>
	{
		/// <summary>
		/// Gets or sets the mask string that the parts make.
		/// </summary>
		public string Mask
		{
			get
			{
				StringBuilder mask = new StringBuilder();
				foreach (MaskPart part in this)
					mask.Append(part.MaskString);
				return mask.ToString();
			}
			set
			{
				Clear();
				string mask = value ?? string.Empty;
				for (int i = 0; i < mask.Length; i++)
				{
					char c = mask[i];
					int end = mask.IndexOf('>', i);
					if (c == '\\' && i + 1 < mask.Length)
						Add(new LiteralMaskPart(mask[++i].ToString()));
					else if (c == '#' || c == 'L' || c == 'A')
						Add(new CharMaskPart(c));
					else if (c == '<' && end > i)
					{
						string body = mask.Substring(i + 1, end - i - 1);
						string[] bounds = body.Split(new string[] { ".." }, StringSplitOptions.None);
						int lower, upper;
						if (bounds.Length == 2 && int.TryParse(bounds[0], out lower) && int.TryParse(bounds[1], out upper))
							Add(new NumericRangeMaskPart(lower, upper, 1));
						else
							Add(new EnumerationMaskPart(body.Split('|')));
						i = end;
					}
					else
						Add(new LiteralMaskPart(c.ToString()));
				}
			}
		}

		/// <summary>
		/// Spreads the characters of a text over the parts. A literal part takes its own text
		/// when that comes next, so text with or without literals lands the same. A prompt
		/// character leaves its position empty.
		/// </summary>
		internal void SetText(string text, string promptChar)
		{
			char prompt = string.IsNullOrEmpty(promptChar) ? '\0' : promptChar[0];
			int position = 0;
			foreach (MaskPart part in this)
				position = part.Take(text ?? string.Empty, position, prompt);
		}

		/// <summary>
		/// Gets the parts' text, with the literals or without, and with a prompt in each empty
		/// position when promptChar is not null.
		/// </summary>
		internal string GetText(bool withLiterals, string promptChar)
		{
			StringBuilder text = new StringBuilder();
			foreach (MaskPart part in this)
			{
				if (part is LiteralMaskPart)
				{
					if (withLiterals)
						text.Append(part.Value);
				}
				else if (part.Value.Length > 0)
					text.Append(part.Value);
				else if (!string.IsNullOrEmpty(promptChar))
					text.Append(promptChar[0], part.Length);
			}
			return text.ToString();
		}
	}

	/// <summary>
	/// One part of an input mask.
	/// </summary>
	public abstract class MaskPart
	{
		internal string Value = string.Empty;

		/// <summary>The part as written in a mask string.</summary>
		internal abstract string MaskString { get; }

		/// <summary>How many characters the part shows at most.</summary>
		internal abstract int Length { get; }

		/// <summary>
		/// Takes this part's value from text at position; returns the position after it.
		/// </summary>
		internal abstract int Take(string text, int position, char prompt);

		/// <summary>
		/// Skips up to Length prompt characters, leaving the part empty.
		/// </summary>
		internal int TakePrompt(string text, int position, char prompt)
		{
			Value = string.Empty;
			int end = position;
			while (end < text.Length && end - position < Length && text[end] == prompt)
				end++;
			return end;
		}
	}

	/// <summary>
	/// Literal text of a mask.
	/// </summary>
	public class LiteralMaskPart : MaskPart
	{
		internal LiteralMaskPart(string text)
		{
			Value = text;
		}

		internal override string MaskString
		{
			get
			{
				StringBuilder mask = new StringBuilder();
				foreach (char c in Value)
					mask.Append("#LA<\\".IndexOf(c) >= 0 ? "\\" + c : c.ToString());
				return mask.ToString();
			}
		}

		internal override int Length
		{
			get { return Value.Length; }
		}

		internal override int Take(string text, int position, char prompt)
		{
			return string.CompareOrdinal(text, position, Value, 0, Value.Length) == 0 ? position + Value.Length : position;
		}
	}

	/// <summary>
	/// A single character: a digit (#), a letter (L) or either (A).
	/// </summary>
	public class CharMaskPart : MaskPart
	{
		private readonly char _kind;

		internal CharMaskPart(char kind)
		{
			_kind = kind;
		}

		internal override string MaskString
		{
			get { return _kind.ToString(); }
		}

		internal override int Length
		{
			get { return 1; }
		}

		internal override int Take(string text, int position, char prompt)
		{
			if (position >= text.Length || text[position] == prompt)
				return TakePrompt(text, position, prompt);
			char c = text[position];
			bool accepted = _kind == '#' ? char.IsDigit(c) : _kind == 'L' ? char.IsLetter(c) : char.IsLetterOrDigit(c);
			Value = accepted ? c.ToString() : string.Empty;
			return position + 1;
		}
	}

	/// <summary>
	/// A whole number within bounds, written with at least the given count of digits.
	/// </summary>
	public class NumericRangeMaskPart : MaskPart
	{
		private readonly int _lower;
		private readonly int _upper;
		private readonly int _digits;

		internal NumericRangeMaskPart(int lower, int upper, int digits)
		{
			_lower = lower;
			_upper = upper;
			_digits = digits;
		}

		internal override string MaskString
		{
			get { return "<" + _lower + ".." + _upper + ">"; }
		}

		internal override int Length
		{
			get { return Math.Max(_digits, _upper.ToString(CultureInfo.InvariantCulture).Length); }
		}

		internal override int Take(string text, int position, char prompt)
		{
			int end = position;
			while (end < text.Length && end - position < Length && char.IsDigit(text[end]))
				end++;
			if (end == position)
				return TakePrompt(text, position, prompt);
			int number = Math.Min(_upper, Math.Max(_lower, int.Parse(text.Substring(position, end - position), CultureInfo.InvariantCulture)));
			Value = number.ToString(new string('0', _digits), CultureInfo.InvariantCulture);
			return end;
		}
	}

	/// <summary>
	/// One of a list of options.
	/// </summary>
	public class EnumerationMaskPart : MaskPart
	{
		private readonly string[] _options;

		internal EnumerationMaskPart(string[] options)
		{
			_options = options;
		}

		internal override string MaskString
		{
			get { return "<" + string.Join("|", _options) + ">"; }
		}

		internal override int Length
		{
			get
			{
				int length = 0;
				foreach (string option in _options)
					length = Math.Max(length, option.Length);
				return length;
			}
		}

		internal override int Take(string text, int position, char prompt)
		{
			string taken = null;
			foreach (string option in _options)
				if ((taken == null || option.Length > taken.Length) && string.Compare(text, position, option, 0, option.Length, StringComparison.CurrentCultureIgnoreCase) == 0 && position + option.Length <= text.Length)
					taken = option;
			if (taken == null)
				return TakePrompt(text, position, prompt);
			Value = taken;
			return position + taken.Length;
		}
	}
}
