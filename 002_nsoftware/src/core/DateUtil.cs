/*
 * Parses date strings against a fixed list of en-US patterns and formats DateTime values with the
 * same culture, turning failures into LibraryException 202. Parse can also shift the parsed time
 * by one hour when its daylight-saving state differs from the current time's, depending on a
 * registry setting. An instance holds one DateTime, the current time by default, which Format and
 * ToString render.
 */
namespace nsoftware.core{using System;using Microsoft.Win32;using System.Globalization;

/** Date and Time functions */
internal class DateUtil {
	private DateTime time;

	public static string DateFormat = "MM/dd/yyyy HH:mm:ss";

	/// <summary>
	/// ParseExact accepts a string that fully matches any one of these patterns.
	/// </summary>
	public static string[] Formats = new string[] {
		"ddd, d MMM yy HH:mm:ss zzz",
		"ddd, d MMM yyyy HH:mm:ss zzz",
		"d MMM yy HH:mm:ss zzz",
		"d MMM yyyy HH:mm:ss zzz",
		"ddd, d MMM yy HH:mm:ss zz",
		"ddd, d MMM yyyy HH:mm:ss zz",
		"ddd, d MMM yy HH:mm:ss zzz",
		"ddd, d MMM yyyy HH:mm:ss zzz",
		"ddd, d MMM yy HH:mm:ss z",
		"ddd, d MMM yyyy HH:mm:ss z",
		"ddd, dd MMM yyyy HH:mm:ss 'GMT'",
		"dddd, MMMM dd, yyyy h:mm:ss tt",
		"dddd, MMMM dd yyyy h:mm tt",
		"R",
		"s",
		"U",
		"u",
		"G",
		"g",
		"F",
		"f",
		"yyMMddHHmmssZ",
		"yyyyMMddHHmmssZ",
		"yyMMddHHmmsszzzz",
		"yyyyMMddHHmmsszzzz",
		"dd-MMM-yyyy HH:mm:ss"
		};

	/// <summary>
	/// A fixed en-US culture without user overrides keeps month and day names the same on every
	/// machine.
	/// </summary>
	private static DateTimeFormatInfo formatProvider = new CultureInfo("en-US", false).DateTimeFormat;

	public static string FormatNow(string format) {
		return (new DateUtil().Format(format));
	}

	internal static DateTime Parse(string source) {
		DateTime dt;
		// UTCTime of a certificate (yyMMddHHmmssZ): years 50-99 are 19xx, 00-49 are 20xx (RFC 5280)
		if (source != null && source.Length == 13 && source.EndsWith("Z"))
			source = (string.CompareOrdinal(source, "50") < 0 ? "20" : "19") + source;
		try {
			// A string that matches no pattern throws here and ends in exception 202 below.
			dt = DateTime.ParseExact(source, Formats, formatProvider, DateTimeStyles.AllowWhiteSpaces);
			try {
				RegistryKey rk = Registry.LocalMachine.OpenSubKey("SYSTEM\\CurrentControlSet\\Control\\TimeZoneInformation");
				if (rk != null) {
					// A missing value counts as 0, so the shift runs unless the setting is exactly
					// 1.
					bool b = ((int)rk.GetValue("DisableAutoDaylightTimeSet", 0) == 1);
					if (!b && dt.Kind != DateTimeKind.Local) {
						TimeZone tz = TimeZone.CurrentTimeZone;
						// For example, a summer date parsed while it is now winter moves one hour
						// earlier, and the reverse moves one hour later.
						if (tz.IsDaylightSavingTime(dt) && !tz.IsDaylightSavingTime(DateTime.Now)) dt = dt.AddHours(-1);
						else if (!(tz.IsDaylightSavingTime(dt)) && tz.IsDaylightSavingTime(DateTime.Now)) dt = dt.AddHours(1);
					}
					rk.Close();
				}
			} catch {  }
			return dt;
		} catch (Exception) { }
		throw new LibraryException(202, "Date string is in an unknown format.");
	}

	public DateUtil() :
		this(DateTime.Now) { }

	public DateUtil(DateTime time) {
		this.time = time;
	}

	internal static string Format(DateTime time, string format) {
		try {
			// An invalid format string throws, which is reported as exception 202.
			return time.ToString(format, formatProvider);
		} catch (Exception) { }
		throw new LibraryException(202, "Could not understand date format string.");
	}

	public DateTime getTime() {
		return time;
	}

	public override string ToString() {
		return Format(DateFormat);
	}

	public string Format(string format) {
		return Format(getTime(), format);
	}

	// Names the certificate and its stores use.
	internal static DateTime a(string source) { return Parse(source); }
	public static string b(string format) { return FormatNow(format); }
	internal static string a(DateTime time, string format) { return Format(time, format); }
}
}
