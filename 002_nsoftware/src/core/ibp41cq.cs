/*
 * One object holds the fields of every record kind of a 94-character payment file. A file is
 * handled by calling each record's parser or builder on the same instance, in file order. Every
 * setter sends its value through the range check a(value, max, name) or the text check c. Parsing
 * a line is therefore just cutting it at fixed positions and passing each slice to its setter, and
 * building writes the getters' values at fixed widths. Merchant name, merchant number and bank
 * routing number are shared by the file header, batch header and batch control. The batch header's
 * standard entry class decides how later detail and addenda lines are laid out and checked.
 */
using System;
using System.Diagnostics;

namespace nsoftware.core {
	internal class ibp41cq : TimedComponent {
		private ibp41jb fieldFormatter = new ibp41jb();
		/// <summary>
		/// When true, a text check that fails inside c is passed to the virtual a(error) and the
		/// value is kept, instead of the error being thrown.
		/// </summary>
		private bool deferErrors=false;
		/// <summary>
		/// When true, u stores the merchant number exactly as given, with no trimming or checks.
		/// </summary>
		private bool acceptAnyMerchantNumber=false;
		/// <summary>
		/// When true, v stores the routing number exactly as given, with no trimming or checks.
		/// </summary>
		private bool acceptAnyRoutingNumber=false;
		private bool optionA=true;
		private bool optionB=true;
		internal string aca="";
		internal string acb="";
		internal string acc="";
		internal string acd="";
		internal string ace="";
		internal string acf="";
		internal string acg="";
		internal string ach="";
		/// <summary>
		/// The blocking factor starts at 10, and d(int) accepts no other value.
		/// </summary>
		internal int aci=10;
		private int serviceClass=0;
		private int standardEntryClass=0;
		private int batchNumber=0;
		private string discretionaryData="";
		private string transactionDescription="";
		private string transactionDate="";
		private string effectiveEntryDate="";
		private string originatorStatusCode="";
		private string settlementDate="";
		private int transactionType=0;
		private string recipientRoutingNumber="";
		private string recipientAccountNumber="";
		private long transactionAmount=0;
		private string recipientName="";
		private bool recurring=false;
		private int addendaCount=0;
		/// <summary>
		/// The limits have twelve digits, which matches the 12-character debit and credit total
		/// fields of the batch and file control records.
		/// </summary>
		static long maxDebitTotal=999999999999L;
		static long maxCreditTotal=999999999999L;
		protected internal string acz="";
		private string recipientId="";
		private string detailDiscretionaryData="";
		private int addendaType=0;
		private string paymentRelatedInfo="";
		private int addendaSequenceNumber=0;
		protected internal string adg="";
		private string returnCode="";
		private string originalTrace="";
		private string dateOfDeath="";
		private string originalRoutingNumber="";
		private int entryCount=0;
		private string entryHash="";
		private long debitTotal=0;
		private long creditTotal=0;
		private string messageAuthCode="";
		private int batchCount=0;
		static protected internal string az="999999999999999999999999999999999999999999999999999999999999999999999999999999999999999999999";
		private int blockCount=0;
		public ibp41cq(Object owner, Object context) : base (context) {
		}
		public bool a7() {
		return acceptAnyMerchantNumber;
		}
		public bool bi() {
		return acceptAnyRoutingNumber;
		}
		public bool aw() {
		return optionA;
		}
		public bool bq() {
		return optionB;
		}
		public void b(bool value) {
			acceptAnyMerchantNumber=value;
		}
		public void d(bool value) {
			acceptAnyRoutingNumber=value;
		}
		public void a(bool value) {
			optionA=value;
		}
		public string bt() {
		return aca;
		}
		public string ak() {
		return acb;
		}
		public string al() {
		return acc;
		}
		public string bn() {
		return acd;
		}
		public string bu() {
		return ace;
		}
		public string bs() {
		return acf;
		}
		public string by() {
		return acg;
		}
		public string ap() {
		return ach;
		}
		/// <summary>
		/// Without the flag, c trims the value, allows at most 9 characters and applies its kind-2
		/// numeric check. An empty or all-blank value is stored as "".
		/// </summary>
		public void v(string value) {
			if (acceptAnyRoutingNumber) aca = value;
			else aca=c(value, 9, 2, "Bank Routing Number");
		}
		public void u(string value) {
			if (acceptAnyMerchantNumber) acb = value;
			else acb=c(value, 10, 2, "Merchant Identification Number");
		}
		public void am(string value) {
			acc=c(value, 6, 2, "File Creation Date");
		}
		public void aj(string value) {
			acd=c(value, 4, 2, "File Creation Time");
		}
		/// <summary>
		/// Kind 3 requires one alphanumeric character with no lower-case letter.
		/// </summary>
		public void an(string value) {
			ace=c(value, 1, 3, "FileIdModifier");
		}
		public void ao(string value) {
			acf=c(value, 23, 0, "Bank Name");
		}
		public void w(string value) {
			acg=c(value, 23, 0, "Merchant (Company) Name");
		}
		public void y(string value) {
			ach=c(value, 8, 0, "Reference Code");
		}
		public void d(int value) {
			if (value != 10) throw new LibraryException(-1, "Invalid Blocking Factor (Must be 10).");
			aci=value;
		}
		/// <summary>
		/// Widths add up to 94: 1+2+1 for the fixed prefix, 9+10+6+4+1 for routing through
		/// modifier, 3+2+1 for "094", "10" and '1', then 23+23+8 for the names and reference code.
		/// </summary>
		public string bo() {
			ibp41fr record=new ibp41fr();
			record.a("1");
			record.d("01");
			record.a(' ');
			fieldFormatter.a(record, bt(), 9);
			fieldFormatter.a(record, ak(), 10);
			fieldFormatter.a(record, al(), 6);
			fieldFormatter.a(record, bn(), 4);
			fieldFormatter.a(record, bu(), 1);
			record.d("094");
			record.d("10");
			record.a('1');
			fieldFormatter.a(record, bs(), 23);
			fieldFormatter.a(record, by(), 23);
			fieldFormatter.a(record, ap(), 8);
			return record.f();
		}
		/// <summary>
		/// Fields are stored one by one as they are read. If a later check throws, the earlier
		/// fields keep their new values.
		/// </summary>
		public void r(string line) {
			int length;
			string field;
			int remaining;
			// Any length from 40 to 94 is accepted, because the bank name, merchant name and
			// reference code at the end are optional.
			if (line.Length > 94 || line.Length < 40) 
				throw new LibraryException(-1, "File Header Record invalid length.");
			length = line.Length;
			field = a(line, 0, 1);
			if (!field.Equals("1"))
				throw new LibraryException(-1, "This is not a File Header Record (Parsed record type: " + field + ".");
			field = a(line, 1, 2);
			if (!field.Equals("01"))
				throw new LibraryException(-1, "Unknown or invalid Priority Code.");
			// Position 3, where the builder writes a blank, is not read or checked.
			v(a(line, 4, 9));
			u(a(line, 13, 10));
			am(a(line, 23, 6));
			aj(a(line, 29, 4));
			an(a(line, 33, 1));
			field = a(line, 34, 3);
			if (!field.Equals("094"))
				throw new LibraryException(-1, "Invalid Record Size. Expecting '094' but received '" + field + "'.");
			// The two digits are parsed with int.Parse and then passed to d(int), which rejects
			// anything other than 10.
			d(b(line, 37, 2, "Blocking Factor"));
			field = a(line, 39, 1);
			if (!field.Equals("1"))
				throw new LibraryException(-1, "Invalid format code. Expecting '1', but received '" + field + "'.");
			remaining = 0;
			// Each trailing field is read only as far as the line goes. For a 50-character line,
			// remaining is 10, so 10 characters of bank name are read from position 40. The
			// merchant name and reference code are not touched and keep their previous values.
			if (length > 40) {
				remaining = length - 40;
				ao(a(line, 40, remaining < 23 ? remaining : 23));
			}
			if (length > 63) {
				remaining = length - 63;
				w(a(line, 63, remaining < 23 ? remaining : 23));
			}
			if (length > 86) {
				remaining = length - 86;
				y(a(line, 86, remaining < 8 ? remaining : 8));
			}
		}
		public string bd() {
			ibp41fr record=new ibp41fr();
			record.d("<FileHeaderRecord>");
			ibp41an.a(record, "BankRoutingNumber", bt());
			ibp41an.a(record, "MerchantNumber", ak());
			ibp41an.a(record, "FileCreationDate", al());
			ibp41an.a(record, "FileCreationTime", bn(), true);
			ibp41an.a(record, "FileIdModifier", bu());
			ibp41an.a(record, "BankName", bs(), true);
			ibp41an.a(record, "MerchantName", by(), true);
			ibp41an.a(record, "ReferenceCode", ap(), true);
			record.d("</FileHeaderRecord>");
			return record.f();
		}
		public int bm() {
		return serviceClass;
		}
		public string an() {
		return discretionaryData;
		}
		public int ab() {
		return standardEntryClass;
		}
		public string ax() {
		return transactionDescription;
		}
		public string ae() {
		return transactionDate;
		}
		public string ar() {
		return effectiveEntryDate;
		}
		public string z() {
		return originatorStatusCode;
		}
		public int bj() {
		return batchNumber;
		}
		public string b1() {
		return settlementDate;
		}
		/// <summary>
		/// Only service classes 200, 220 and 225 are accepted. Both builders that write the service
		/// class turn it back into its three-digit text.
		/// </summary>
		public void n(int value) {
			switch (value) {
				case 200:
				case 220:
				case 225:
					serviceClass=value;
					break;
				default:
					throw new LibraryException(-1, "Invalid or unsupported Service Class.");
			}
		}
		/// <summary>
		/// Only codes 0 to 9 can be stored, although j has names for codes up to 23.
		/// </summary>
		public void o(int value) {
			if (value < 0 || value >= 10) throw new LibraryException(-1, "Invalid or unsupported Standard Entry Class.");
			standardEntryClass=value;
		}
		public void k(int value) {
			// The upper limit 9999999 matches the 7-digit batch number field.
			batchNumber=a(value, 9999999, "Batch Number");
		}
		public void aa(string value) {
			discretionaryData=c(value, 20, 0, "Discretionary Data");
		}
		public void o(string value) {
			transactionDescription=c(value, 10, 0, "Transaction Description");
		}
		public void ar(string value) {
			transactionDate=c(value, 6, 2, "Transaction Date");
		}
		public void j(string value) {
			effectiveEntryDate=c(value, 6, 2, "Effective Entry Date");
		}
		public void m(string value) {
			originatorStatusCode=c(value, 1, 1, "Originator Status Code");
		}
		public void g(string value) {
			settlementDate=c(value, 3, 2, "Settlement Date");
		}
		/// <summary>
		/// Widths add up to 94: 1+3+16+20+10+3+10+6+6+3+1+8+7. The merchant name stored for the
		/// file header is written here at 16 characters.
		/// </summary>
		public string b3() {
			ibp41fr record=new ibp41fr();
			String serviceCode;
			switch (bm()) {
				case 200:
					serviceCode = "200";
					break;
				case 220:
					serviceCode = "220";
					break;
				case 225:
					serviceCode = "225";
					break;
				default:
					throw new LibraryException(-1, "Invalid ServiceClass specified.");
			}
			record.a("5");
			record.d(serviceCode);
			fieldFormatter.a(record, by(), 16);
			fieldFormatter.a(record, an(), 20);
			fieldFormatter.a(record, ak(), 10);
			// The numeric standard entry class is written as its three-letter code from j.
			record.d(j(ab()));
			fieldFormatter.a(record, ax(), 10);
			fieldFormatter.a(record, ae(), 6);
			fieldFormatter.a(record, ar(), 6);
			fieldFormatter.a(record, b1(), 3);
			fieldFormatter.a(record, z(), 1);
			fieldFormatter.a(record, bt(), 8);
			fieldFormatter.a(record, bj(), 7);
			return record.f();
		}
		public void ae(string line) {
			string field;
			int index;
			if (line.Length != 94) throw new LibraryException(-1, "Batch Header Record invalid length.");
			field = a(line, 0, 1);
			if (!field.Equals("5"))
				throw new LibraryException(-1, "This is not a Batch Header Record (Parsed record type: " + field + ".");
			n(b(line, 1, 3, "Service Class Code"));
			w(a(line, 4, 16));
			aa(a(line, 20, 20));
			u(a(line, 40, 10));
			field = a(line, 50, 3);
			// The three-letter code is matched by trying codes 0 to 9 through j. For example,
			// "CTX" matches at index 4, so o(4) is called. "ACK", which is code 19, never matches.
			for (index = 0; index < 10; index++) {
				if (j(index).Equals(field)) {
					o(index);
					break;
				}
			}
			// The loop ends with index 10 only when no code matched and break never ran.
			if (index == 10) throw new LibraryException(-1, "Invalid or unsupported Standard Entry Class.");
			o(a(line, 53, 10));
			ar(a(line, 63, 6));
			j(a(line, 69, 6));
			g(a(line, 75, 3));
			m(a(line, 78, 1));
			// The 8-character routing slice goes through v, so acceptAnyRoutingNumber applies here
			// too, and this overwrites the routing number taken from the file header.
			v(a(line, 79, 8));
			k(b(line, 87, 7, "Batch Number"));
		}
		public string a0() {
			ibp41fr record=new ibp41fr();
			record.d("<BatchHeaderRecord>");
			ibp41an.a(record, "ServiceClass", bm());
			ibp41an.a(record, "MerchantName", by());
			ibp41an.a(record, "DiscretionaryData", an(), true);
			ibp41an.a(record, "MerchantNumber", ak());
			ibp41an.a(record, "StandardEntryClass", j(ab()));
			ibp41an.a(record, "TransactionDesc", ax());
			ibp41an.a(record, "TransactionDate", ae(), true);
			ibp41an.a(record, "EffectiveEntryDate", ar());
			ibp41an.a(record, "SettlementDate", b1(), true);
			ibp41an.a(record, "OriginatorStatusCode", z());
			ibp41an.a(record, "BankRoutingNumber", bt());
			ibp41an.a(record, "BatchNumber", bj());
			record.d("</BatchHeaderRecord>");
			return record.f();
		}
		public int ao() {
		return transactionType;
		}
		public string ba() {
		return recipientRoutingNumber;
		}
		public string v() {
		return recipientAccountNumber;
		}
		public long bw() {
		return transactionAmount;
		}
		public string aa() {
		return recipientName;
		}
		public bool bc() {
		return recurring;
		}
		public int bh() {
		return addendaCount;
		}
		public string be() {
		return acz;
		}
		public string bp() {
		return recipientId;
		}
		public string b2() {
		return detailDiscretionaryData;
		}
		public void h(int value) {
			transactionType=value;
		}
		public void i(string value) {
			recipientRoutingNumber=c(value, 9, 2, "Recipient Routing Number");
		}
		public void p(string value) {
			recipientAccountNumber=c(value, 17, 0, "Recipient Account Number");
		}
		public void b(long value) {
			// The limit 9999999999 is ten digits, which matches the 10-character amount field.
			transactionAmount=a(value, (long)9999999999.0, "Transaction Amount");
		}
		public void al(string value) {
			recipientId=c(value, 15, 0, "Recipient Id");
		}
		public void ai(string value) {
			recipientName=c(value, 22, 0, "Recipient or Company Name");
		}
		public void c(bool value) {
			recurring=value;
		}
		public void i(int value) {
			// Up to 9999 is allowed to fit the 4-digit CTX count field. Other entry classes are
			// limited further when the record is built or parsed.
			addendaCount=a(value, 9999, "Addenda Count");
		}
		public void aq(string value) {
			acz=c(value, 15, 2, "Trace Number");
		}
		public void q(string value) {
			detailDiscretionaryData=c(value, 2, 1, "Discretionary Data");
		}
		/// <summary>
		/// The layout depends on the current standard entry class, so the batch header must be set
		/// or parsed first.
		/// </summary>
		public string bb() {
			ibp41fr record=new ibp41fr();
			// For class 9 (COR in j), the transaction type must be 21, 26, 31 or 36, at least one
			// addenda record must be present, and the amount must be zero.
			if (ab() == 9) {
				CheckCorTransactionType();
				if (bh() == 0) throw new LibraryException(-1, "COR (Notification of Change) detail records must be followed by an addenda record containing the corrected data.");
				if (bw() != 0) throw new LibraryException(-1, "COR detail records must have a zero dollar transaction amount.");
			}
			record.a("6");
			// The first 54 characters are the same for all classes: "6", type 2, routing 9,
			// account 17, amount 10 and recipient id 15.
			fieldFormatter.a(record, ao(), 2);
			fieldFormatter.a(record, ba(), 9);
			fieldFormatter.a(record, v(), 17);
			fieldFormatter.a(record, bw(), 10);
			fieldFormatter.a(record, bp(), 15);
			// CTX (class 4) fills the last 40 characters: count 4, name 16, two blanks,
			// discretionary data 2, indicator 1, trace 15.
			if (ab() == 4) {
				fieldFormatter.a(record, bh(), 4);
				fieldFormatter.a(record, aa(), 16);
				record.d("  ");
				fieldFormatter.a(record, b2(), 2);
				// The CTX indicator is derived from the count: 1 when any addenda follow,
				// otherwise 0.
				if (bh() > 0)
					record.a('1');
				else
					record.a('0');
				fieldFormatter.a(record, be(), 15);
			}
			else {
				// Together with the later check for counts above 1, a non-CTX detail record can
				// have only 0 or 1 addenda records.
				if (bh() > 9) throw new LibraryException(-1, "Detail Addenda Count exceeds maximum value for non-CTX records. (0-9 is the valid range).");
				fieldFormatter.a(record, aa(), 22);
				// WEB (class 2) uses the two discretionary characters for the payment type: "R "
				// when recurring, "S " otherwise.
				if (ab() == 2)
					record.d(bc() ? "R " : "S ");
				else
					fieldFormatter.a(record, b2(), 2);
				if (bh() > 1) throw new LibraryException(-1, "Only one addenda record allowed for this Standard Entry Class.");
				record.c(bh());
				fieldFormatter.a(record, be(), 15);
			}
			return record.f();
		}
		/// <summary>
		/// The parser reads the standard entry class that is already stored, so a detail line must
		/// come after its batch header has been parsed.
		/// </summary>
		public void t(string line) {
			string field;
			int indicator;
			string paymentType;
			if (line.Length != 94) throw new LibraryException(-1, "Detail Record invalid length.");
			field = a(line, 0, 1);
			if (!field.Equals("6"))
				throw new LibraryException(-1, "This is not a Detail Record (Parsed record type: " + field + ".");
			h(b(line, 1, 2, "Detail Record Transaction Type"));
			i(a(line, 3, 9));
			p(a(line, 12, 17));
			// The amount is parsed as a long, then checked by b(long) against 0 to 9999999999.
			b(a(line, 29, 10, "Detail Record Transaction Amount"));
			al(a(line, 39, 15));
			// For CTX, positions 74 and 75 are the blanks the builder writes and are skipped.
			if (ab() == 4) {
				i(b(line, 54, 4, "Addenda Count"));
				ai(a(line, 58, 16));
				q(a(line, 76, 2));
				indicator = b(line, 78, 1, "Detail Addenda Record Indicator");
				if (indicator > 1) throw new LibraryException(-1, "Invalid Addenda Record Indicator.");
				// The indicator and the count must agree. For example, count 3 with indicator 0 is
				// rejected, and so is count 0 with indicator 1.
				if (indicator == 0 && bh() > 0) throw new LibraryException(-1, "Number of Addenda Records and Addenda Record Indicator are mismatched.");
				if (indicator == 1 && bh() == 0) throw new LibraryException(-1, "Number of Addenda Records and Addenda Record Indicator are mismatched.");
			}
			else {
				ai(a(line, 54, 22));
				if (ab() == 2) {
					paymentType = a(line, 76, 2);
					if (paymentType.Equals("R "))
						c(true);
					else if (paymentType.Equals("S "))
						c(false);
					else
						throw new LibraryException(-1, "Invalid value returned for Detail Payment Type Code.");
				}
				else {
					q(a(line, 76, 2));
				}
				// For non-CTX records the single indicator digit at position 78 becomes the
				// addenda count, so a digit from 2 to 9 is rejected on the next line.
				i(b(line, 78, 1, "Detail Addenda Record Indicator"));
				if (bh() > 1) throw new LibraryException(-1, "Only one addenda record allowed for this Standard Entry Class.");
				if (ab() == 9) {
					CheckCorTransactionType();
					if (bh() == 0) throw new LibraryException(-1, "COR (Notification of Change) detail records should always be followed by a single addenda record containing a correction to the original transaction. No such addenda record was found.");
				}
			}
			// The trace number is the last 15 characters, positions 79 to 93, for every class.
			aq(a(line, 79, 15));
		}
		public string bz() {
			ibp41fr record=new ibp41fr();
			record.d("<DetailRecord class=\"" + j(ab()) + "\">");
			ibp41an.a(record, "TransactionType", ao());
			ibp41an.a(record, "RecipientRoutingNumber", ba());
			ibp41an.a(record, "RecipientAccountNumber", v());
			ibp41an.a(record, "TransactionAmount", bw());
			ibp41an.a(record, "RecipientId", bp(), true);
			ibp41an.a(record, "RecipientName", aa());
			// Only WEB records report the recurring flag. All other classes report the
			// discretionary data instead.
			if (ab() == 2) {
				ibp41an.a(record, "RecurringTrans", bc() ? "True" : "False");
			}
			else {
				ibp41an.a(record, "DiscretionaryData", b2());
			}
			ibp41an.a(record, "AddendaCount", bh());
			ibp41an.a(record, "TraceNumber", be());
			return record.f();
		}
		public int b0() {
		return addendaType;
		}
		public string w() {
		return paymentRelatedInfo;
		}
		public int bk() {
		return addendaSequenceNumber;
		}
		public string @as() {
		return adg;
		}
		public string a9() {
		return returnCode;
		}
		public string aj() {
		return originalTrace;
		}
		public string a2() {
		return dateOfDeath;
		}
		public string ag() {
		return originalRoutingNumber;
		}
		public void m(int value) {
			// Addenda types 98 and 99 choose the return or change layout. Every other type from 0
			// to 99 uses the payment-information layout.
			if (value < 0 || value > 99) throw new LibraryException(-1, "Invalid Addenda Type.");
			addendaType=value;
		}
		public void x(string value) {
			paymentRelatedInfo=c(value, 80, 0, "Payment Related Information");
		}
		public void e(int value) {
			addendaSequenceNumber=a(value, 9999, "Addenda Sequence Number");
		}
		public void @as(string value) {
			adg=c(value, 15, 2, "Addenda Trace (Entry Detail Sequence Number)");
		}
		public void z(string value) {
			returnCode=c(value, 3, 3, "Addenda Return Code");
		}
		public void ak(string value) {
			originalTrace=c(value, 15, 2, "Original Addenda Trace Number");
		}
		public void l(string value) {
			dateOfDeath=c(value, 6, 2, "Addenda Date of Death");
		}
		public void n(string value) {
			originalRoutingNumber=c(value, 8, 2, "Addenda Original Routing Number");
		}
		/// <summary>
		/// For COR batches only type 98 is allowed, and its code must be one of the change codes
		/// accepted by CheckChangeCode.
		/// </summary>
		public string ah() {
			ibp41fr record;
			if (ab() == 9) {
				if (b0() != 98) throw new LibraryException(-1, "Addenda record type for the COR standard entry class must be 98, indicating Notification of Change.");
				if (ab() == 9) CheckChangeCode(a9());
			}
			record=new ibp41fr();
			record.a("7");
			fieldFormatter.a(record, b0(), 2);
			// The type 98/99 layout adds up to 94: 1+2+3+15+6+8+44+15.
			if (b0() == 99 || b0() == 98) {
				fieldFormatter.a(record, a9(), 3);
				fieldFormatter.a(record, aj(), 15);
				// Unless the return code is R14 or R15, building clears the stored date of death,
				// so it is written as empty and stays cleared afterwards.
				if (!a9().Equals("R14") && !a9().Equals("R15")) l("");
				fieldFormatter.a(record, a2(), 6);
				fieldFormatter.a(record, ag(), 8);
				fieldFormatter.a(record, w(), 44);
				fieldFormatter.a(record, @as(), 15);
			}
			else {
				// The other layout adds up to 94: 1+2+80+4+7. Here only 7 characters of the trace
				// are written, although up to 15 can be stored.
				fieldFormatter.a(record, w(), 80);
				fieldFormatter.a(record, bk(), 4);
				fieldFormatter.a(record, @as(), 7);
			}
			return record.f();
		}
		public void k(string line) {
			string field;
			if (line.Length != 94) throw new LibraryException(-1, "Batch Header Record invalid length.");
			field=a(line, 0, 1);
			if (!field.Equals("7"))
				throw new LibraryException(-1, "This is not a Batch Header Record (Parsed record type: " + field + ".");
			m(b(line, 1, 2, "Addenda Type Code"));
			// The type code read at positions 1 and 2 decides which layout is used for the rest of
			// the line.
			if (b0() == 99 || b0() == 98) {
				z(a(line, 3, 3));
				ak(a(line, 6, 15));
				l(a(line, 21, 6));
				n(a(line, 27, 8));
				x(a(line, 35, 44));
				@as(a(line, 79, 15));
			}
			else {
				x(a(line, 3, 80));
				e(b(line, 83, 4, "Addenda Sequence Number"));
				@as(a(line, 87, 7));
			}
			// The COR checks run after every field has been stored, so a rejected line still
			// leaves its values in the object.
			if (ab() == 9) {
				if (b0() != 98) throw new LibraryException(-1, "Addenda record type for the COR standard entry class should be 98. Record type " + b0() + " was parsed.");
				CheckChangeCode(a9());
			}
		}
		public string af() {
			ibp41fr record=new ibp41fr();
			record.d("<AddendaRecord class=\"" + j(ab()) + "\">");
			ibp41an.a(record, "AddendaType", b0());
			if (b0() == 98 || b0() == 99) {
				ibp41an.a(record, "ReturnCode", a9());
				ibp41an.a(record, "OriginalTrace", aj());
				ibp41an.a(record, "DateOfDeath", a2());
				ibp41an.a(record, "OriginalRoutingNumber", ag());
			}
			else {
				ibp41an.a(record, "SequenceNumber", bk());
			}
			ibp41an.a(record, "PaymentRelatedInfo", w());
			ibp41an.a(record, "AddendaTrace", @as());
			record.d("</AddendaRecord>");
			return record.f();
		}
		public int ad() {
		return entryCount;
		}
		public string b4() {
		return entryHash;
		}
		public long bg() {
		return debitTotal;
		}
		public long bf() {
		return creditTotal;
		}
		public string a4() {
		return messageAuthCode;
		}
		public void h(string value) {
			messageAuthCode=c(value, 19, 0, "Message Authentication Code");
		}
		public void f(int value) {
			// Up to 99999999 is allowed to fit the 8-digit file control field. The batch control
			// record writes this same value at 6 characters.
			entryCount=a(value, 99999999, "Entry/Addenda Count");
		}
		public void ap(string value) {
			entryHash=c(value, 10, 2, "Entry Hash");
		}
		public void c(long value) {
			debitTotal=a(value, maxDebitTotal, "Total Debit Dollar Amount in File");
		}
		public void a(long value) {
			creditTotal=a(value, maxCreditTotal, "Total Credit Dollar Amount in File");
		}
		/// <summary>
		/// Widths add up to 94: 1+3+6+10+12+12+10+19, six blanks, then 8+7.
		/// </summary>
		public string br() {
			ibp41fr record=new ibp41fr();
			string serviceCode;
			switch (bm()) {
				case 200:
					serviceCode = "200";
					break;
				case 220:
					serviceCode = "220";
					break;
				case 225:
					serviceCode = "225";
					break;
				default:
					throw new LibraryException(-1, "Invalid ServiceClass specified.");
			}
			record.a("8");
			record.d(serviceCode);
			fieldFormatter.a(record, ad(), 6);
			// The entry hash goes through fieldFormatter.b rather than the fieldFormatter.a used
			// for the other fields.
			fieldFormatter.b(record, b4(), 10);
			fieldFormatter.a(record, bg(), 12);
			fieldFormatter.a(record, bf(), 12);
			fieldFormatter.a(record, ak(), 10);
			fieldFormatter.a(record, a4(), 19);
			// These six blanks cover positions 73 to 78, which s skips when parsing.
			record.d("      ");
			fieldFormatter.a(record, bt(), 8);
			fieldFormatter.a(record, bj(), 7);
			return record.f();
		}
		/// <summary>
		/// The service class is checked again through n, and the merchant number, routing number
		/// and batch number overwrite the values taken from earlier headers.
		/// </summary>
		public void s(string line) {
			string field;
			if (line.Length != 94) throw new LibraryException(-1, "Batch Control Record invalid length.");
			field=a(line, 0, 1);
			if (!field.Equals("8"))
				throw new LibraryException(-1, "This is not a Batch Control Record (Parsed record type: " + field + ".");
			n(b(line, 1, 3, "Service Class Code"));
			f(b(line, 4, 6, "Entry Count"));
			ap(a(line, 10, 10));
			c(a(line, 20, 12, "Total Debit Entry Dollar Amount"));
			a(a(line, 32, 12, "Total Credit Entry Dollar Amount"));
			u(a(line, 44, 10));
			h(a(line, 54, 19));
			v(a(line, 79, 8));
			k(b(line, 87, 7, "Batch Number"));
		}
		public string am() {
			ibp41fr record=new ibp41fr();
			record.d("<BatchControlRecord>");
			ibp41an.a(record, "ServiceClass", bm());
			ibp41an.a(record, "EntryCount", ad());
			ibp41an.a(record, "EntryHash", b4());
			ibp41an.a(record, "DebitTotal", bg());
			ibp41an.a(record, "CreditTotal", bf());
			ibp41an.a(record, "MerchantNumber", ak());
			ibp41an.a(record, "MessageAuthCode", a4(), true);
			ibp41an.a(record, "BankRoutingNumber", bt());
			ibp41an.a(record, "BatchNumber", bj());
			record.d("</BatchControlRecord>");
			return record.f();
		}
		public int ac() {
		return batchCount;
		}
		public int y() {
		return blockCount;
		}
		public void g(int value) {
			batchCount=a(value, 999999, "Batch Count");
		}
		public void l(int value) {
			blockCount=a(value, 999999, "Block Count");
		}
		/// <summary>
		/// Widths add up to 94: 1+6+6+8+10+12+12, then 39 characters written from "".
		/// </summary>
		public string bv() {
			ibp41fr record=new ibp41fr();
			record.a("9");
			fieldFormatter.a(record, ac(), 6);
			fieldFormatter.a(record, y(), 6);
			fieldFormatter.a(record, ad(), 8);
			fieldFormatter.b(record, b4(), 10);
			fieldFormatter.a(record, bg(), 12);
			fieldFormatter.a(record, bf(), 12);
			fieldFormatter.a(record, "", 39);
			return record.f();
		}
		public void ad(string line) {
			string field;
			// A 55-character line is accepted because 1+6+6+8+10+12+12 is 55, which is the record
			// without its 39 reserved characters at the end.
			if (line.Length != 94 && line.Length != 55) throw new LibraryException(-1, "File Control Record invalid length.");
			field=a(line, 0, 1);
			if (!field.Equals("9"))
				throw new LibraryException(-1, "This is not a File Control Record (Parsed record type: " + field + ".");
			g(b(line, 1, 6, "Batch Count"));
			l(b(line, 7, 6, "Block Count"));
			f(b(line, 13, 8, "Entry Count"));
			ap(a(line, 21, 10));
			c(a(line, 31, 12, "Total Debit Entry Dollar Amount"));
			a(a(line, 43, 12, "Total Credit Entry Dollar Amount"));
		}
		public string bx() {
			ibp41fr record=new ibp41fr();
			record.d("<FileControlRecord>");
			ibp41an.a(record, "BatchCount", ac());
			ibp41an.a(record, "BlockCount", y());
			ibp41an.a(record, "EntryCount", ad());
			ibp41an.a(record, "EntryHash", b4());
			ibp41an.a(record, "DebitTotal", bg());
			ibp41an.a(record, "CreditTotal", bf());
			record.d("</FileControlRecord>");
			return record.f();
		}
		/// <summary>
		/// Resets every field through its setter, so each default also passes validation. Service
		/// class 200, entry class 0 (PPD in j) and blocking factor 10 are the only values that are
		/// not empty or zero. The two accept-any flags and the options are left unchanged.
		/// </summary>
		public virtual void x() {
			v("");
			u("");
			am("");
			aj("");
			an("");
			ao("");
			w("");
			y("");
			d(10);
			n(200);
			o(0);
			k(0);
			aa("");
			o("");
			ar("");
			j("");
			m("");
			g("");
			h("");
			f(0);
			ap("");
			c(0L);
			a(0L);
			g(0);
			l(0);
			h(0);
			i("");
			p("");
			b(0L);
			al("");
			ai("");
			c(false);
			i(0);
			aq("");
			q("");
			z("");
			ak("");
			l("");
			n("");
			m(0);
			x("");
			e(0);
			@as("");
		}
		/// <summary>
		/// Used only for COR detail records, when building and when parsing.
		/// </summary>
		private void CheckCorTransactionType() {
			switch (ao()) {
				case 21:
				case 26:
				case 31:
				case 36:
					break;
				default:
					throw new LibraryException(-1, "COR (Notification of Change) detail records must be sent with transaction type 21, 26, 31, or 36.");
			}
		}
		/// <summary>
		/// Accepts only C01 to C13 and C61 to C69. Any other return code, including "", is
		/// rejected.
		/// </summary>
		private void CheckChangeCode(string code) {
			if (code.Equals("C01") || 
				code.Equals("C02") || 
				code.Equals("C03") || 
				code.Equals("C04") || 
				code.Equals("C05") || 
				code.Equals("C06") || 
				code.Equals("C07") || 
				code.Equals("C08") || 
				code.Equals("C09") || 
				code.Equals("C10") || 
				code.Equals("C11") || 
				code.Equals("C12") || 
				code.Equals("C13")
				) return;
			if (code.Equals("C61") || 
				code.Equals("C62") || 
				code.Equals("C63") || 
				code.Equals("C64") || 
				code.Equals("C65") || 
				code.Equals("C66") || 
				code.Equals("C67") || 
				code.Equals("C68") || 
				code.Equals("C69")
				) return;
			throw new LibraryException(-1, "Addenda Return (change) Code must be in the range C01 to C13 for Notification of Change records, and C61-C69 for Refused Notification of Change records.");
		}
		/// <summary>
		/// Maps a numeric standard entry class to its three-letter code. Values outside 0 to 23
		/// throw, and the reverse lookup in ae searches only 0 to 9.
		/// </summary>
		public string j(int entryClass) {
			switch (entryClass) {
				case 19:
					return "ACK";
				case 12:
					return "ADV";
				case 6:
					return "ARC";
				case 10:
					return "ATX";
				case 7:
					return "BOC";
				case 11:
					return "CBR";
				case 1:
					return "CCD";
				case 5:
					return "CIE";
				case 9:
					return "COR";
				case 4:
					return "CTX";
				case 13:
					return "DNE";
				case 14:
					return "ENR";
				case 15:
					return "MTE";
				case 16:
					return "PBR";
				case 17:
					return "POP";
				case 18:
					return "POS";
				case 0:
					return "PPD";
				case 8:
					return "RCK";
				case 20:
					return "SHR";
				case 3:
					return "TEL";
				case 21:
					return "TRC";
				case 22:
					return "TRX";
				case 2:
					return "WEB";
				case 23:
					return "XCK";
				default: 
					throw new LibraryException(-1, "Unknown Standard Entry Class.");
			}
		}
		/// <summary>
		/// The second argument passed on is an end position, start+length, not a length.
		/// </summary>
		internal string a(string line, int start, int length) {
			return TextUtil.a(line, start, start+length);
		}
		/// <summary>
		/// Any exception from int.Parse, such as an empty or non-digit field, is replaced by a
		/// parse error that names the field. A sign or surrounding blanks that int.Parse allows are
		/// left to the later range checks.
		/// </summary>
		internal int b(string line, int start, int length, string fieldName) {
			try {
				return int.Parse(a(line, start, length));
			}
			catch (System.Exception) {
				throw new LibraryException(-1, "Error parsing record: " + fieldName + " is not numeric.");
			}
		}
		internal long a(string line, int start, int length, string fieldName) {
			try {
				return long.Parse(a(line, start, length));
			}
			catch (System.Exception) {
				throw new LibraryException(-1, "Error parsing record: " + fieldName + " is not numeric.");
			}
		}
		/// <summary>
		/// The range is inclusive at both ends. For example, a(9999, 9999, name) returns 9999,
		/// while -1 or 10000 throws.
		/// </summary>
		internal int a(int value, int max, string fieldName) {
			if (!(value >= 0 && value <= max)) {
				throw new LibraryException(-1, "Invalid " + fieldName + ". Valid range is 0-" + max + ".");
			}
			return value;
		}
		internal long a(long value, long max, string fieldName) {
			if (!(value >= 0 && value <= max)) {
				throw new LibraryException(-1, "Invalid " + fieldName + ". Valid range is 0-" + max + ".");
			}
			return value;
		}
		/// <summary>
		/// Trims the value first. An empty result is returned as "" with no further checks, so
		/// every text field can be cleared.
		/// </summary>
		internal string c(string value, int maxLength, int kind, string fieldName) {
			value=value.Trim();
			if (value.Length == 0) return "";
			// This length check sits outside the try block, so a value that is too long always
			// throws, even when deferErrors is set.
			if (value.Length > maxLength) throw new LibraryException(-1, "Error setting " + (fieldName.Length > 0 ? fieldName : "property") + ". Maximum length for this property is: " + maxLength + ".");
			try {
				if (fieldName.Length == 0) fieldName="This property";
				// Kind 0 requires printable characters. Kind 2 uses fieldFormatter.c, kinds 4 and
				// 5 use fieldFormatter.d, and kinds 1 and 3 use fieldFormatter.a. Kinds 3 and 5
				// also reject lower-case letters, and any other kind is not checked.
				switch (kind) {
					case 0:
						if (!IsPrintable(value)) throw new LibraryException(-1, fieldName + " contains non-printable characters.");
						break;
					case 2:
						if (!fieldFormatter.c(value)) throw new LibraryException(-1, fieldName + " must be numeric. (Dollar amounts must be formatted without a period).");
						break;
					case 4:
						if (!fieldFormatter.d(value)) throw new LibraryException(-1, fieldName + " must contain only alpha-characters.");
						break;
					case 1:
						if (!fieldFormatter.a(value)) throw new LibraryException(-1, fieldName + " must be alpha-numeric.");
						break;
					case 5:
						if (!fieldFormatter.d(value)) throw new LibraryException(-1, fieldName + " must contain only alpha-characters.");
						if (!HasNoLowerCase(value)) throw new LibraryException(-1, fieldName + " cannot contain lower-case letters.");
						break;
					case 3:
						if (!fieldFormatter.a(value)) throw new LibraryException(-1, fieldName + " must be alpha-numeric.");
						if (!HasNoLowerCase(value)) throw new LibraryException(-1, fieldName + " cannot contain lower-case letters.");
						break;
				}
			}
			catch (LibraryException error) {
				// When deferred, the error goes to the virtual a(error) and the trimmed value is
				// returned and stored anyway.
				if (deferErrors) a(error);
				else throw error;
			}
			return value;
		}
		/// <summary>
		/// This base version ignores the error and returns 0.
		/// </summary>
		public virtual long a(LibraryException error) {
			return 0L;
		}
		/// <summary>
		/// A character passes only if its code is from 32 to 126, so tabs, line breaks and all
		/// characters above 126 are rejected.
		/// </summary>
		private bool IsPrintable(string value) {
			int index;
			char ch;
			for (index = 0; index < value.Length; index++) {
				ch=value[index];
				if (!(ch > 31 && ch < 127)) return false;
			}
			return true;
		}
		/// <summary>
		/// Only ASCII 'a' to 'z' count as lower case here. Other letters pass this check.
		/// </summary>
		private bool HasNoLowerCase(string value) {
			int index;
			char ch;
			for (index = 0; index < value.Length; index++) {
				ch=value[index];
				if (ch >= 'a' && ch <= 'z') return false;
			}
			return true;
		}
	}
}
