/*
 * Validates a payment card held as instance state: a card number or magnetic-stripe track text,
 * plus expiry month and year, is set through the setters, then Validate runs the checks and stores
 * results for the getters. Validate parses any track text first, strips separators from the
 * number, matches it against CardTypeTable by prefix and length, then runs the expiry and Luhn
 * checks. The static helpers can be called alone and report failure by throwing LibraryException
 * with a numeric code.
 */
namespace nsoftware.core {
	using System;
	using System.Security.Cryptography;

	internal class CreditCardValidator {
		/// <summary>
		/// Returns the index of the CardTypeTable entry whose prefix and allowed length both fit
		/// the number, or -1; numbers under 13 characters never match. A null prefix ends an
		/// entry's prefix list, and -1 ends its list of at most four lengths. Among several matches
		/// the highest Priority wins, and on equal Priority the later entry wins because the test
		/// is &gt;=.
		/// </summary>
		private static int FindCardTypeIndex(string number) {
			int length = number.Length;

			if (length < 13)
				return -1;

			int found = -1;

			for (int entry = 0; entry < CardTypeTable.Entries.Length; entry++) {
				CardTypeInfo info = CardTypeTable.Entries[entry];

				for (int prefixIndex = 0; prefixIndex < info.Prefixes.Length; prefixIndex++) {
					string prefix = info.Prefixes[prefixIndex];

					if (prefix == null)
						break;

					if (!number.StartsWith(prefix))
						continue;

					for (int lengthIndex = 0; lengthIndex < 4; lengthIndex++) {
						int cardLength = info.Lengths[lengthIndex];

						if (cardLength == -1)
							break;

						if (cardLength == length) {
							if ((found == -1) || (info.Priority >= CardTypeTable.Entries[found].Priority))
								found = entry;
						}
					}
				}
			}

			return found;
		}
		/// <summary>
		/// Drops spaces and dashes and throws 703 on any other non-digit, so "4111-1111 1111"
		/// becomes "411111111111"; empty input gives an empty result.
		/// </summary>
		public static string NormalizeCardNumber(string number) {
			string digits = "";

			for (int index = 0; index < number.Length; index++) {
				char ch = number[index];

				if ((ch == ' ') || (ch == '-'))
					continue;

				if ((ch < '0') || (ch > '9'))
					throw new LibraryException(703, "Invalid CardNumber format.");

				digits = digits + ch;
			}

			return digits;
		}
		/// <summary>
		/// Returns 0 when nothing matches, which Validate treats as an unknown type.
		/// </summary>
		public static int DetectCardType(string number) {
			int index = FindCardTypeIndex(number);

			if (index == -1)
				return 0;

			return CardTypeTable.Entries[index].Type;
		}
		/// <summary>
		/// Same lookup, but also passes the entry's Name, or the fixed unknown-type text, to
		/// description.a; Validate then stores description.f() as the type description.
		/// </summary>
		public static int DetectCardType(string number, ibp41fr description) {
			int index = FindCardTypeIndex(number);

			if (index == -1) {
				description.a("Unknown Card Type.");
				return 0;
			} else {
				description.a(CardTypeTable.Entries[index].Name);
				return CardTypeTable.Entries[index].Type;
			}
		}
		/// <summary>
		/// Walks from the rightmost digit, doubling every second one; a doubled value of 10 or more
		/// adds 1 plus its value mod 10. For "59": 9 adds 9, then 5 doubles to 10 and adds 1 + 0,
		/// so the sum 10 passes. A sum not divisible by 10 throws 504; an empty string sums to 0
		/// and passes.
		/// </summary>
		public static void CheckLuhnDigit(string number) {
			int sum = 0;
			bool doubleDigit = false;

			for (int index = number.Length - 1; index >= 0; index--) {
				// Subtracting 48 maps '0'..'9' to 0..9, so callers normalize the number first.
				int digit = number[index] - 48;

				if (doubleDigit) {
					digit = digit * 2;

					if (digit >= 10)
						sum += 1;
				}

				sum += digit % 10;
				doubleDigit = !doubleDigit;
			}

			if (sum % 10 != 0)
				throw new LibraryException(504, "Luhn digit check failed.");
		}
		/// <summary>
		/// Years 2000-2099 fold to two digits and are compared with the current local year mod 100.
		/// A card stays valid through its expiry month: in month 5 of the current year, month 5
		/// passes and month 4 throws 506. A month or year out of range throws 505.
		/// </summary>
		public static void CheckExpirationDate(int month, int year) {
			if ((year >= 2000) && (year <= 2099))
				year -= 2000;

			if ((year < 0) || (year > 99))
				throw new LibraryException(505, "Card expiration year is invalid.");

			if ((month < 1) || (month > 12))
				throw new LibraryException(505, "Card expiration month is invalid.");

			DateTime now = DateTime.Now;
			int currentMonth = now.Month;
			int currentYear = now.Year % 100;

			if (currentYear > year)
				throw new LibraryException(506, "Card Expired.");

			if ((currentYear == year) && (month < currentMonth))
				throw new LibraryException(506, "Card Expired.");
		}
		public string GetCardNumber() {
			return cardNumber;
		}
		public int GetExpMonth() {
			return expMonth;
		}
		public int GetExpYear() {
			return expYear;
		}
		public string GetTrackData() {
			return trackData;
		}
		public string GetCardTypeDescription() {
			return cardTypeDescription;
		}
		public int GetCardType() {
			return cardType;
		}
		public bool GetDigitCheckPassed() {
			return digitCheckPassed;
		}
		public bool GetDateCheckPassed() {
			return dateCheckPassed;
		}
		public int GetTrackType() {
			return trackType;
		}
		public string GetCardholderName() {
			return cardholderName;
		}
		public void SetCardNumber(string number) {
			cardType = 0;
			cardTypeDescription = "";
			digitCheckPassed = false;
			dateCheckPassed = false;
			cardNumber = number;
			trackType = 0;
			trackData = "";
			cardholderName = "";
		}
		public void SetExpMonth(int month) {
			if ((month < 1) || (month > 12))
				throw new LibraryException(505, "Card expiration month is invalid.");

			expMonth = month;
		}
		/// <summary>
		/// Accepts 0-99 or 2000-2099 and stores the value unchanged; CheckExpirationDate folds it
		/// later.
		/// </summary>
		public void SetExpYear(int year) {
			if (((year < 0) || (year > 99)) && ((year < 2000) || (year > 2099)))
				throw new LibraryException(505, "Card expiration year is invalid.");

			expYear = year;
		}
		/// <summary>
		/// Expiry resets to month 1, year 0, because ParseTrackData supplies both from the track.
		/// </summary>
		public void SetTrackData(string data) {
			cardType = 0;
			cardTypeDescription = "";
			digitCheckPassed = false;
			dateCheckPassed = false;
			cardNumber = "";
			trackType = 0;
			SetExpMonth(1);
			SetExpYear(0);
			cardholderName = "";
			trackData = data;
		}
		public void Reset() {
			cardType = 0;
			cardTypeDescription = "";
			digitCheckPassed = false;
			dateCheckPassed = false;
			cardNumber = "";
			expMonth = 1;
			expYear = 0;
			trackData = "";
			trackType = 0;
			cardholderName = "";
		}
		public void Validate() {
			cardType = 0;
			cardTypeDescription = "";
			digitCheckPassed = false;
			dateCheckPassed = false;
			trackType = 0;
			cardholderName = "";

			// Track data overwrites cardNumber and expiry before normalization.
			if (trackData.Length > 0)
				ParseTrackData();

			cardNumber = NormalizeCardNumber(cardNumber);
			ibp41fr description = new ibp41fr();
			cardType = DetectCardType(cardNumber, description);
			cardTypeDescription = description.f();

			// Each flag is set true so its catch can clear it; both checks run before anything
			// throws, so both flags are set, and failures report Luhn (504), then expiry (506),
			// then type (704).
			try {
				dateCheckPassed = true;
				CheckExpirationDate(GetExpMonth(), GetExpYear());
			} catch (LibraryException) {
				dateCheckPassed = false;
			}

			try {
				digitCheckPassed = true;
				CheckLuhnDigit(cardNumber);
			} catch (LibraryException) {
				digitCheckPassed = false;
			}

			if (!digitCheckPassed)
				throw new LibraryException(504, "Digit check failed.");

			if (!dateCheckPassed)
				throw new LibraryException(506, "Card is expired.");

			if (cardType == 0)
				throw new LibraryException(704, "Unknown credit card type.");
		}
		/// <summary>
		/// The first character of the trimmed text picks the layout: '%' or 'B' is Track 1, a digit
		/// or ';' is Track 2, anything else throws 705.
		/// </summary>
		public void ParseTrackData() {
			trackData = trackData.Trim();
			int start, end;

			if (trackData.Length == 0)
				return;

			switch (trackData[0]) {
				case '%':
				case 'B': {
					if (trackData.IndexOf(';') != -1)
						trackData = TextUtil.a(trackData, 0, trackData.IndexOf(';'));

					try {
						// The number starts after "%B" or the single leading character and ends at
						// the first '^'; the name lies between the first and second '^'; the next
						// four characters are year then month.
						start = trackData[1] == 'B' ? 2 : 1;
						end = trackData.IndexOf('^');
						cardNumber = TextUtil.a(trackData, start, end);
						start = end + 1;
						end = trackData.IndexOf('^', start);
						cardholderName = TextUtil.a(trackData, start, end).Trim();
						start = end + 1;
						SetExpYear(int.Parse(TextUtil.a(trackData, start, start + 2)));
						SetExpMonth(int.Parse(TextUtil.a(trackData, start + 2, start + 4)));
						trackType = 1;
					} catch (LibraryException) {
						throw;
					} catch (Exception) {
						throw new LibraryException(705, "Corrupt Track1 data.");
					}

					break;
				}
				case '0':
				case '1':
				case '2':
				case '3':
				case '4':
				case '5':
				case '6':
				case '7':
				case '8':
				case '9':
				case ';': {
					try {
						// Track 2: optional leading ';', number up to the first '=', then
						// two-digit year and month.
						start = trackData[0] == ';' ? 1 : 0;
						end = trackData.IndexOf('=');
						cardNumber = TextUtil.a(trackData, start, end);
						start = end + 1;
						SetExpYear(int.Parse(TextUtil.a(trackData, start, start + 2)));
						SetExpMonth(int.Parse(TextUtil.a(trackData, start + 2, start + 4)));
						trackType = 2;
					} catch (LibraryException) {
						throw;
					} catch (Exception) {
						throw new LibraryException(705, "Corrupt Track2 data.");
					}

					break;
				}
				default: {
					throw new LibraryException(705, "Unknown track data format.");
				}
			}
		}
		private string cardNumber = "";
		private int expMonth = 1;
		private int expYear = 0;
		private string trackData = "";
		private int cardType = 0;
		private string cardTypeDescription = "";
		private bool digitCheckPassed = false;
		private bool dateCheckPassed = false;
		private int trackType = 0;
		private string cardholderName = "";
	}
}
