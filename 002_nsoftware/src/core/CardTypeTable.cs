/*
 * Builds, once in the static constructor, the fixed table that CreditCardValidator scans to name a
 * card from its leading digits and digit count. Each row pairs its prefixes with up to four
 * lengths. Several type codes span more than one row. Some prefixes appear in two rows; there the
 * higher priority wins, or the later row on a tie.
 */
namespace nsoftware.core {
	using System.Security.Cryptography;

	internal class CardTypeTable {
		public static CardTypeInfo[] Entries;
		static CardTypeTable() {
			CardTypeInfo[] entries = new CardTypeInfo[25];
			// Every Lengths array has exactly four slots, padded with -1, because
			// FindCardTypeIndex reads indexes 0 to 3 unconditionally; a shorter array would throw.
			entries[0] = new CardTypeInfo(1, "Visa", new string[1] {"4"}, new int[4] {13, 16, -1, -1}, 1);

			// Priority 2 beats plain Visa's 1, so a 16-digit 4917... number matches both rows and
			// ends as Visa Electron.
			entries[1] = new CardTypeInfo(8, "Visa Electron", new string[8] {"417500", "4917", "4913", "4844", "491880", "4508", "424519", "450875"}, new int[4] {16, -1, -1, -1}, 2);

			entries[2] = new CardTypeInfo(8, "Visa Electron", new string[2] {"424962", "424963"}, new int[4] {16, -1, -1, -1}, 2);

			entries[3] = new CardTypeInfo(14, "Visa Purchasing Card", new string[5] {"4715", "4484", "4485", "4486", "4716"}, new int[4] {13, 16, -1, -1}, 2);

			entries[4] = new CardTypeInfo(2, "MasterCard", new string[5] {"51", "52", "53", "54", "55"}, new int[4] {16, -1, -1, -1}, 0);

			entries[5] = new CardTypeInfo(15, "MasterCard Purchasing Card", new string[1] {"5568"}, new int[4] {16, -1, -1, -1}, 2);

			entries[6] = new CardTypeInfo(3, "American Express", new string[2] {"34", "37"}, new int[4] {15, -1, -1, -1}, 0);

			// Priority 1 makes Discover win 16-digit numbers starting 622 or 3528 over the China
			// Union Pay and JCB rows, which have priority 0; a 17 to 19 digit 622... number still
			// resolves to China Union Pay.
			entries[7] = new CardTypeInfo(4, "Discover", new string[6] {"6011", "65", "64", "6221", "3528", "622"}, new int[4] {16, -1, -1, -1}, 1);

			entries[8] = new CardTypeInfo(11, "Maestro", new string[3] {"5020", "5038", "6759"}, new int[4] {16, 18, 19, -1}, 0);

			entries[9] = new CardTypeInfo(10, "Switch", new string[4] {"4903", "4905", "4911", "4936"}, new int[4] {18, 19, -1, -1}, 0);

			// This row has the same type 10 as the row above, kept separate because these prefixes
			// also allow 16 digits.
			entries[10] = new CardTypeInfo(10, "Switch", new string[3] {"564182", "633110", "6333"}, new int[4] {16, 18, 19, -1}, 0);

			entries[11] = new CardTypeInfo(9, "Solo", new string[2] {"6334", "6767"}, new int[4] {16, 18, 19, -1}, 0);

			entries[12] = new CardTypeInfo(6, "Japan Credit Bureau (JCB)", new string[3] {"1800", "2131", "2100"}, new int[4] {15, -1, -1, -1}, 0);

			entries[13] = new CardTypeInfo(6, "Japan Credit Bureau (JCB)", new string[6] {"3337", "3158", "3112", "3096", "3088", "35"}, new int[4] {16, -1, -1, -1}, 0);

			entries[14] = new CardTypeInfo(7, "Bankcard", new string[6] {"5610", "560221", "560222", "560223", "560224", "560225"}, new int[4] {16, 17, 18, 19}, 0);

			entries[15] = new CardTypeInfo(5, "Diners Club Carte Blanche", new string[6] {"300", "301", "302", "303", "304", "305"}, new int[4] {14, -1, -1, -1}, 0);

			entries[16] = new CardTypeInfo(5, "Diners Club International", new string[1] {"36"}, new int[4] {14, -1, -1, -1}, 0);

			entries[17] = new CardTypeInfo(5, "Diners Club enRoute", new string[2] {"2014", "2019"}, new int[4] {15, -1, -1, -1}, 0);

			entries[18] = new CardTypeInfo(12, "China Union Pay", new string[1] {"622"}, new int[4] {16, 17, 18, 19}, 0);

			entries[19] = new CardTypeInfo(13, "Irish Laser Card", new string[1] {"6304"}, new int[4] {18, 19, -1, -1}, 0);

			entries[20] = new CardTypeInfo(13, "Irish Laser Card", new string[1] {"6709"}, new int[4] {16, -1, -1, -1}, 0);

			entries[21] = new CardTypeInfo(11, "Maestro International", new string[2] {"5033", "5868"}, new int[4] {12, 14, 18, -1}, 0);

			entries[22] = new CardTypeInfo(16, "Tempo Payment Card", new string[5] {"604663", "604763", "604886", "627145", "627284"}, new int[4] {16, -1, -1, -1}, 0);

			entries[23] = new CardTypeInfo(16, "Tempo Payment Card", new string[1] {"627857"}, new int[4] {19, -1, -1, -1}, 0);

			entries[24] = new CardTypeInfo(17, "FlexCache", new string[1] {"603571"}, new int[4] {19, -1, -1, -1}, 0);

			// Entries is assigned only after every row is built, and it is shared by all callers,
			// so editing a row changes detection everywhere.
			Entries = entries;
		}
	}
}
