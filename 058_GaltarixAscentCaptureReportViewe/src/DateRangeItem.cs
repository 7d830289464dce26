using System;
using System.Globalization;
using System.Linq;

namespace Galtarix.AscentCapture.ReportViewer
{
	/// <summary>
	/// A date range for a report: a preset (its start and end worked out from today when it is
	/// made, the end the last second of the period) or custom dates. Its text, the one the date
	/// range list shows, is the resource DateRangeDesc&lt;number of the type&gt;.
	/// </summary>
	public class DateRangeItem
	{
		public enum DateRangeEnum
		{
			Today,
			Yesterday,
			ThisWeek,
			LastWeek,
			ThisMonth,
			LastMonth,
			ThisYear,
			LastYear,
			CustomDate
		}

		public const DateRangeEnum Default = DateRangeEnum.ThisMonth;

		public static DateTime MinDate
		{
			get { return new DateTime(2000, 1, 1); }
		}

		public static DateTime MaxDate
		{
			get { return new DateTime(2999, 12, 31, 23, 59, 59); }
		}

		/// <summary>Each range type, the presets from today.</summary>
		public static DateRangeItem[] PossibleValues
		{
			get { return Enum.GetValues(typeof(DateRangeEnum)).Cast<DateRangeEnum>().Select(e => new DateRangeItem(e)).ToArray(); }
		}

		public DateRangeItem(DateRangeEnum eType)
		{
			Type = eType;
			DateTime dtmToday = DateTime.Today;
			DateTime dtmWeek = dtmToday.AddDays(-(((int)dtmToday.DayOfWeek - (int)CultureInfo.CurrentCulture.DateTimeFormat.FirstDayOfWeek + 7) % 7));
			DateTime dtmMonth = new DateTime(dtmToday.Year, dtmToday.Month, 1);
			DateTime dtmYear = new DateTime(dtmToday.Year, 1, 1);
			switch (eType)
			{
				case DateRangeEnum.Yesterday:
					SetPeriod(dtmToday.AddDays(-1), dtmToday);
					break;
				case DateRangeEnum.ThisWeek:
					SetPeriod(dtmWeek, dtmWeek.AddDays(7));
					break;
				case DateRangeEnum.LastWeek:
					SetPeriod(dtmWeek.AddDays(-7), dtmWeek);
					break;
				case DateRangeEnum.ThisMonth:
					SetPeriod(dtmMonth, dtmMonth.AddMonths(1));
					break;
				case DateRangeEnum.LastMonth:
					SetPeriod(dtmMonth.AddMonths(-1), dtmMonth);
					break;
				case DateRangeEnum.ThisYear:
					SetPeriod(dtmYear, dtmYear.AddYears(1));
					break;
				case DateRangeEnum.LastYear:
					SetPeriod(dtmYear.AddYears(-1), dtmYear);
					break;
				default:
					// Today; a custom range starts as today too.
					SetPeriod(dtmToday, dtmToday.AddDays(1));
					break;
			}
		}

		public DateRangeItem(DateRangeEnum eType, DateTime dtmStart, DateTime dtmEnd)
		{
			Type = eType;
			Start = dtmStart;
			End = dtmEnd;
		}

		private void SetPeriod(DateTime dtmStart, DateTime dtmNext)
		{
			Start = dtmStart;
			End = dtmNext.AddSeconds(-1);
		}

		public DateRangeEnum Type { get; private set; }
		public DateTime Start { get; private set; }
		public DateTime End { get; private set; }

		public override string ToString()
		{
			return ReportViewerRes.GetDateRangeDescription(Type);
		}
	}
}
