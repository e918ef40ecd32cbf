using System;
using System.Collections.Generic;
using System.Globalization;

namespace Telerik.WebControls
{
	/// <summary>
	/// Turns a date format into mask parts: numbers for d, M, y, h, H, m, s; the culture's names
	/// for MMM, MMMM, ddd, dddd and tt; literals for the rest.
	/// </summary>
	internal class DateFormatParser
	{
		private readonly DateTimeFormatInfo _info;

		internal DateFormatParser(CultureInfo culture)
		{
			_info = DateTimeFormatInfo.GetInstance(culture);
		}

		/// <summary>
		/// Maps a one-letter standard date format to the culture's pattern; any other format is
		/// returned as it is.
		/// </summary>
		internal static string MapShortCuts(string format, DateTimeFormatInfo info)
		{
			if (format == null || format.Length != 1)
				return format;
			switch (format[0])
			{
				case 'd': return info.ShortDatePattern;
				case 'D': return info.LongDatePattern;
				case 'f': return info.LongDatePattern + " " + info.ShortTimePattern;
				case 'F': return info.FullDateTimePattern;
				case 'g': return info.ShortDatePattern + " " + info.ShortTimePattern;
				case 'G': return info.ShortDatePattern + " " + info.LongTimePattern;
				case 'm': case 'M': return info.MonthDayPattern;
				case 'r': case 'R': return info.RFC1123Pattern;
				case 's': return info.SortableDateTimePattern;
				case 't': return info.ShortTimePattern;
				case 'T': return info.LongTimePattern;
				case 'u': return info.UniversalSortableDateTimePattern;
				case 'y': case 'Y': return info.YearMonthPattern;
				default: return format;
			}
		}

		/// <summary>
		/// Fills parts with the mask of a date format, and positions with the type of each date part.
		/// </summary>
		internal void PopulateFromDateFormatInfo(MaskPartCollection parts, DatePartPositionInfo positions, string format)
		{
			parts.Clear();
			string pattern = MapShortCuts(format, _info) ?? string.Empty;
			for (int i = 0; i < pattern.Length; i++)
			{
				char c = pattern[i];
				int count = 1;
				while (i + count < pattern.Length && pattern[i + count] == c)
					count++;

				switch (c)
				{
					case 'd':
						if (count <= 2)
							AddDatePart(parts, positions, new NumericRangeMaskPart(1, 31, count), DateMaskPartType.Day);
						else
							AddDatePart(parts, positions, new EnumerationMaskPart(count == 3 ? _info.AbbreviatedDayNames : _info.DayNames), DateMaskPartType.DayOfWeek);
						break;
					case 'M':
						if (count <= 2)
							AddDatePart(parts, positions, new NumericRangeMaskPart(1, 12, count), DateMaskPartType.Month);
						else
							AddDatePart(parts, positions, new EnumerationMaskPart(Array.FindAll(count == 3 ? _info.AbbreviatedMonthNames : _info.MonthNames, name => name.Length > 0)), DateMaskPartType.Month);
						break;
					case 'y':
						if (count <= 2)
							AddDatePart(parts, positions, new NumericRangeMaskPart(0, 99, count), DateMaskPartType.Year);
						else
							AddDatePart(parts, positions, new NumericRangeMaskPart(0, 9999, count), DateMaskPartType.FullYear);
						break;
					case 'h':
						AddDatePart(parts, positions, new NumericRangeMaskPart(1, 12, Math.Min(count, 2)), DateMaskPartType.Hour12);
						break;
					case 'H':
						AddDatePart(parts, positions, new NumericRangeMaskPart(0, 23, Math.Min(count, 2)), DateMaskPartType.Hour24);
						break;
					case 'm':
						AddDatePart(parts, positions, new NumericRangeMaskPart(0, 59, Math.Min(count, 2)), DateMaskPartType.Minute);
						break;
					case 's':
						AddDatePart(parts, positions, new NumericRangeMaskPart(0, 59, Math.Min(count, 2)), DateMaskPartType.Second);
						break;
					case 't':
						string am = _info.AMDesignator, pm = _info.PMDesignator;
						if (count == 1)
						{
							am = am.Length > 0 ? am.Substring(0, 1) : am;
							pm = pm.Length > 0 ? pm.Substring(0, 1) : pm;
						}
						AddDatePart(parts, positions, new EnumerationMaskPart(new string[] { am, pm }), DateMaskPartType.AMPM);
						break;
					case '\'':
					case '"':
						int end = pattern.IndexOf(c, i + 1);
						if (end < 0)
							end = pattern.Length;
						parts.Add(new LiteralMaskPart(pattern.Substring(i + 1, end - i - 1)));
						count = end - i + 1;
						break;
					case '\\':
						if (i + 1 < pattern.Length)
							parts.Add(new LiteralMaskPart(pattern[i + 1].ToString()));
						count = 2;
						break;
					case '%':
						count = 1;
						break;
					default:
						string literal = c == '/' ? _info.DateSeparator : c == ':' ? _info.TimeSeparator : c.ToString();
						for (int n = 0; n < count; n++)
							parts.Add(new LiteralMaskPart(literal));
						break;
				}
				i += count - 1;
			}
		}

		private static void AddDatePart(MaskPartCollection parts, DatePartPositionInfo positions, MaskPart part, DateMaskPartType type)
		{
			parts.Add(part);
			positions.Add(type);
		}
	}

	/// <summary>
	/// The types of the date parts of a mask, in their order.
	/// </summary>
	internal class DatePartPositionInfo
	{
		private readonly List<DateMaskPartType> _types = new List<DateMaskPartType>();

		internal void Add(DateMaskPartType type)
		{
			_types.Add(type);
		}

		/// <summary>
		/// The part types as a JavaScript array literal, such as [2,3,1].
		/// </summary>
		internal string JSArrayDeclaration
		{
			get { return "[" + string.Join(",", _types.ConvertAll(type => ((short)type).ToString()).ToArray()) + "]"; }
		}
	}
}
