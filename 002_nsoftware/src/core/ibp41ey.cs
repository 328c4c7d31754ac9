/*
 * Core of the Achconverter component. It converts a payment file of fixed 94-character records
 * (1 file header, 5 batch header, 6 detail, 7 addenda, 8 batch control, 9 file control, lines of
 * nines as block filler) into XML and back, using the record model ibp41cq it derives from: each
 * line is parsed into the model and written out by the model's XML builder, and each XML record
 * element is set into the model field by field and written out by the model's record builder.
 * Addenda records are nested in their detail record. While converting, the entries, entry hash and
 * dollar totals of every batch and of the file are added up; with verify mode 0 the batch and file
 * control records must agree with them.
 */
using System;
using System.IO;
using System.Xml;

namespace nsoftware.core {
	internal class ibp41ey : ibp41cq {
		private IMessageHandler events = null;
		private string inputFile = "";
		private string inputString = "";
		private string outputFile = "";
		private string outputString = "";
		private Stream inputStream = null;
		private Stream outputStream = null;
		private int verifyMode = 0;
		private long fileBatchCount = 0;
		private long fileBlockCount = 0;
		private int fileEntryCount = 0;
		private string fileEntryHash = "0";
		private string fileDebitTotal = "0";
		private string fileCreditTotal = "0";
		private long batchEntries = 0;
		private long batchHash = 0;
		private long batchDebit = 0;
		private long batchCredit = 0;
		private long fileBatches = 0;
		private long fileEntries = 0;
		private long fileHash = 0;
		private long fileDebit = 0;
		private long fileCredit = 0;
		private const string RootElement = "ACHFile";
		/// <summary>
		/// A filler record: a whole record of nines.
		/// </summary>
		private static readonly string filler = az.PadRight(94, '9');
		private static readonly string[] recordNames = {
			"FileHeaderRecord", "BatchHeaderRecord", "DetailRecord", "AddendaRecord", "BatchControlRecord", "FileControlRecord" };
		/// <summary>
		/// The child elements of each record element, in the order the record model writes them.
		/// </summary>
		private static readonly string[][] fieldNames = {
			new string[] { "BankRoutingNumber", "MerchantNumber", "FileCreationDate", "FileCreationTime", "FileIdModifier", "BankName", "MerchantName", "ReferenceCode" },
			new string[] { "ServiceClass", "MerchantName", "DiscretionaryData", "MerchantNumber", "StandardEntryClass", "TransactionDesc", "TransactionDate", "EffectiveEntryDate", "SettlementDate", "OriginatorStatusCode", "BankRoutingNumber", "BatchNumber" },
			new string[] { "TransactionType", "RecipientRoutingNumber", "RecipientAccountNumber", "TransactionAmount", "RecipientId", "RecipientName", "RecurringTrans", "DiscretionaryData", "AddendaCount", "TraceNumber" },
			new string[] { "AddendaType", "ReturnCode", "OriginalTrace", "DateOfDeath", "OriginalRoutingNumber", "SequenceNumber", "PaymentRelatedInfo", "AddendaTrace" },
			new string[] { "ServiceClass", "EntryCount", "EntryHash", "DebitTotal", "CreditTotal", "MerchantNumber", "MessageAuthCode", "BankRoutingNumber", "BatchNumber" },
			new string[] { "BatchCount", "BlockCount", "EntryCount", "EntryHash", "DebitTotal", "CreditTotal" } };

		public ibp41ey(Object owner, Object context) : base(owner, context) {
			if (owner is IMessageHandler) events = (IMessageHandler)owner;
		}
		public string n() {
			return inputFile;
		}
		public void c(string value) {
			inputFile = value == null ? "" : value;
		}
		public string h() {
			return inputString;
		}
		public void f(string value) {
			inputString = value == null ? "" : value;
		}
		public string g() {
			return outputFile;
		}
		public void b(string value) {
			outputFile = value == null ? "" : value;
		}
		public string p() {
			return outputString;
		}
		public void a(Stream stream) {
			inputStream = stream;
		}
		public void b(Stream stream) {
			outputStream = stream;
		}
		/// <summary>
		/// Mode 0 validates the totals of the batch and file control records; any other mode takes
		/// them as they are.
		/// </summary>
		public int k() {
			return verifyMode;
		}
		public void c(int value) {
			verifyMode = value;
		}
		public long q() {
			return fileBatchCount;
		}
		public long e() {
			return fileBlockCount;
		}
		public int t() {
			return fileEntryCount;
		}
		public string r() {
			return fileEntryHash;
		}
		public string f() {
			return fileDebitTotal;
		}
		public string l() {
			return fileCreditTotal;
		}

		/// <summary>
		/// Converts the payment file input into XML.
		/// </summary>
		public void m() {
			string[] lines = SplitRecords(ReadInput());
			ibp41fr xml = new ibp41fr();
			bool inBatch = false;
			bool inDetail = false;
			int records = 0;
			StartConversion();
			xml.a("<" + RootElement + ">");
			foreach (string line in lines) {
				if (line.Equals(filler)) continue;
				records++;
				char type = line[0];
				if (inDetail && type != '7') {
					xml.d("</DetailRecord>");
					inDetail = false;
				}
				switch (type) {
					case '1':
						r(line);
						xml.d(bd());
						break;
					case '5':
						ae(line);
						StartBatch();
						inBatch = true;
						xml.d(a0());
						break;
					case '6':
						if (!inBatch) throw new LibraryException(-1, "Detail Record found outside of a batch.");
						t(line);
						AddDetail();
						xml.d(bz());
						inDetail = true;
						break;
					case '7':
						if (!inDetail) throw new LibraryException(-1, "Addenda Record found without a Detail Record.");
						k(line);
						batchEntries++;
						xml.d(af());
						break;
					case '8':
						if (!inBatch) throw new LibraryException(-1, "Batch Control Record found outside of a batch.");
						s(line);
						EndBatch();
						inBatch = false;
						xml.d(am());
						break;
					case '9':
						ad(line);
						EndFile(records);
						xml.d(bx());
						break;
					default:
						throw new LibraryException(-1, "Unknown record type: " + type + ".");
				}
			}
			if (inDetail) xml.d("</DetailRecord>");
			xml.d("</" + RootElement + ">");
			WriteOutput(xml);
		}

		/// <summary>
		/// Converts the XML input into a payment file, padded with filler records to whole blocks.
		/// </summary>
		public void u() {
			XmlDocument document = new XmlDocument();
			try {
				document.LoadXml(ReadInput());
			}
			catch (XmlException ex) {
				throw new LibraryException(-1, "Invalid XML input: " + ex.Message);
			}
			ibp41fr ach = new ibp41fr();
			bool inBatch = false;
			int records = 0;
			StartConversion();
			foreach (XmlNode node in document.DocumentElement.ChildNodes) {
				if (!(node is XmlElement)) continue;
				XmlElement record = (XmlElement)node;
				switch (Array.IndexOf(recordNames, record.LocalName)) {
					case 0:
						SetFields(0, record);
						AppendRecord(ach, bo(), ref records);
						break;
					case 1:
						SetFields(1, record);
						StartBatch();
						inBatch = true;
						AppendRecord(ach, b3(), ref records);
						break;
					case 2:
						if (!inBatch) throw new LibraryException(-1, "DetailRecord found outside of a batch.");
						SetFields(2, record);
						AddDetail();
						AppendRecord(ach, bb(), ref records);
						foreach (XmlNode child in record.ChildNodes) {
							if (child is XmlElement && child.LocalName.Equals(recordNames[3])) {
								SetFields(3, (XmlElement)child);
								batchEntries++;
								AppendRecord(ach, ah(), ref records);
							}
						}
						break;
					case 3:
						throw new LibraryException(-1, "AddendaRecord found outside of a DetailRecord.");
					case 4:
						if (!inBatch) throw new LibraryException(-1, "BatchControlRecord found outside of a batch.");
						SetFields(4, record);
						EndBatch();
						inBatch = false;
						AppendRecord(ach, br(), ref records);
						break;
					case 5:
						SetFields(5, record);
						EndFile(records + 1);
						AppendRecord(ach, bv(), ref records);
						break;
					default:
						throw new LibraryException(-1, "Unknown record element: " + record.LocalName + ".");
				}
			}
			for (int count = records; count % aci != 0; count++) {
				ach.d(filler);
				ach.d("\r\n");
			}
			WriteOutput(ach);
		}

		/// <summary>
		/// Resets the record model, the input and output settings and the file totals.
		/// </summary>
		public override void x() {
			inputFile = "";
			inputString = "";
			outputFile = "";
			outputString = "";
			inputStream = null;
			outputStream = null;
			verifyMode = 0;
			StartConversion();
		}

		/// <summary>
		/// The XSD schema of the XML that m() writes and u() reads.
		/// </summary>
		public string o() {
			ibp41fr schema = new ibp41fr();
			schema.a("<?xml version=\"1.0\" encoding=\"utf-8\"?>");
			schema.d("<xs:schema xmlns:xs=\"http://www.w3.org/2001/XMLSchema\">");
			schema.d("<xs:element name=\"" + RootElement + "\"><xs:complexType><xs:sequence>");
			schema.d("<xs:element name=\"FileHeaderRecord\" type=\"FileHeaderRecord\"/>");
			schema.d("<xs:sequence minOccurs=\"0\" maxOccurs=\"unbounded\">");
			schema.d("<xs:element name=\"BatchHeaderRecord\" type=\"BatchHeaderRecord\"/>");
			schema.d("<xs:element name=\"DetailRecord\" type=\"DetailRecord\" minOccurs=\"0\" maxOccurs=\"unbounded\"/>");
			schema.d("<xs:element name=\"BatchControlRecord\" type=\"BatchControlRecord\"/>");
			schema.d("</xs:sequence>");
			schema.d("<xs:element name=\"FileControlRecord\" type=\"FileControlRecord\"/>");
			schema.d("</xs:sequence></xs:complexType></xs:element>");
			for (int index = 0; index < recordNames.Length; index++) {
				schema.d("<xs:complexType name=\"" + recordNames[index] + "\"><xs:sequence>");
				foreach (string field in fieldNames[index]) {
					schema.d("<xs:element name=\"" + field + "\" type=\"xs:string\" minOccurs=\"0\"/>");
				}
				if (index == 2) schema.d("<xs:element name=\"AddendaRecord\" type=\"AddendaRecord\" minOccurs=\"0\" maxOccurs=\"unbounded\"/>");
				schema.d("</xs:sequence>");
				if (index == 2 || index == 3) schema.d("<xs:attribute name=\"class\" type=\"xs:string\"/>");
				schema.d("</xs:complexType>");
			}
			schema.d("</xs:schema>");
			return schema.f();
		}

		/// <summary>
		/// Errors the record model defers are reported through the error event.
		/// </summary>
		public override long a(LibraryException error) {
			bz(error.b(), error.a());
			return 0L;
		}
		public override void bz(int code, string description) {
			if (events != null) events.ad(code, description);
		}

		/// <summary>
		/// Reads the input stream if one is set, else the input file if one is named, else the
		/// input string. A stream is used for one conversion only.
		/// </summary>
		private string ReadInput() {
			if (inputStream != null) {
				MemoryStream data = new MemoryStream();
				inputStream.CopyTo(data);
				inputStream = null;
				ibp41fr text = new ibp41fr();
				text.a(data.ToArray());
				return text.f();
			}
			if (inputFile.Length > 0) {
				try {
					ibp41fr text = new ibp41fr();
					text.a(File.ReadAllBytes(inputFile));
					return text.f();
				}
				catch (IOException ex) {
					throw new LibraryException(-1, "Cannot read input file: " + ex.Message);
				}
			}
			return inputString;
		}

		/// <summary>
		/// Writes the result to the output stream if one is set, else to the output file if one is
		/// named, else to the output string.
		/// </summary>
		private void WriteOutput(ibp41fr result) {
			outputString = "";
			if (outputStream != null) {
				byte[] data = result.c();
				outputStream.Write(data, 0, data.Length);
				outputStream.Flush();
				outputStream = null;
			}
			else if (outputFile.Length > 0) {
				try {
					File.WriteAllBytes(outputFile, result.c());
				}
				catch (IOException ex) {
					throw new LibraryException(-1, "Cannot write output file: " + ex.Message);
				}
			}
			else outputString = result.f();
		}

		/// <summary>
		/// Splits the file into records at line breaks. A line without breaks that holds several
		/// whole records is cut every 94 characters. Empty lines are dropped.
		/// </summary>
		private static string[] SplitRecords(string text) {
			System.Collections.ArrayList records = new System.Collections.ArrayList();
			foreach (string line in text.Split('\r', '\n')) {
				if (line.Length > 94 && line.Length % 94 == 0) {
					for (int start = 0; start < line.Length; start += 94) records.Add(line.Substring(start, 94));
				}
				else if (line.Length > 0) records.Add(line);
			}
			return (string[])records.ToArray(typeof(string));
		}

		private static void AppendRecord(ibp41fr output, string record, ref int records) {
			output.d(record);
			output.d("\r\n");
			records++;
		}

		/// <summary>
		/// Clears the record model and the totals before a conversion.
		/// </summary>
		private void StartConversion() {
			base.x();
			fileBatches = 0;
			fileEntries = 0;
			fileHash = 0;
			fileDebit = 0;
			fileCredit = 0;
			fileBatchCount = 0;
			fileBlockCount = 0;
			fileEntryCount = 0;
			fileEntryHash = "0";
			fileDebitTotal = "0";
			fileCreditTotal = "0";
		}
		private void StartBatch() {
			batchEntries = 0;
			batchHash = 0;
			batchDebit = 0;
			batchCredit = 0;
		}
		/// <summary>
		/// Counts the detail record in the model: its routing number without the check digit goes
		/// into the entry hash, and its amount into the credit total for transaction codes ending in
		/// 0 to 4 or the debit total for codes ending in 5 to 9.
		/// </summary>
		private void AddDetail() {
			string routing = ba();
			batchEntries++;
			if (routing.Length > 0) batchHash += long.Parse(routing.Length > 8 ? routing.Substring(0, 8) : routing);
			if (ao() % 10 >= 5) batchDebit += bw();
			else batchCredit += bw();
		}
		/// <summary>
		/// Checks the batch control record in the model against the batch totals, then adds them to
		/// the file totals.
		/// </summary>
		private void EndBatch() {
			batchHash %= 10000000000L;
			Check("Batch Control Record", "Entry/Addenda Count", ad(), batchEntries);
			Check("Batch Control Record", "Entry Hash", b4().Length > 0 ? long.Parse(b4()) : 0, batchHash);
			Check("Batch Control Record", "Total Debit Entry Dollar Amount", bg(), batchDebit);
			Check("Batch Control Record", "Total Credit Entry Dollar Amount", bf(), batchCredit);
			fileBatches++;
			fileEntries += batchEntries;
			fileHash = (fileHash + batchHash) % 10000000000L;
			fileDebit += batchDebit;
			fileCredit += batchCredit;
		}
		/// <summary>
		/// Checks the file control record in the model against the file totals; records is the
		/// number of records in the file, the file control record included and filler left out.
		/// The checked values become the file properties.
		/// </summary>
		private void EndFile(int records) {
			Check("File Control Record", "Batch Count", ac(), fileBatches);
			Check("File Control Record", "Block Count", y(), (records + aci - 1) / aci);
			Check("File Control Record", "Entry/Addenda Count", ad(), fileEntries);
			Check("File Control Record", "Entry Hash", b4().Length > 0 ? long.Parse(b4()) : 0, fileHash);
			Check("File Control Record", "Total Debit Entry Dollar Amount", bg(), fileDebit);
			Check("File Control Record", "Total Credit Entry Dollar Amount", bf(), fileCredit);
			fileBatchCount = ac();
			fileBlockCount = y();
			fileEntryCount = ad();
			fileEntryHash = b4().Length > 0 ? b4() : "0";
			fileDebitTotal = "" + bg();
			fileCreditTotal = "" + bf();
		}
		private void Check(string record, string field, long found, long expected) {
			if (verifyMode == 0 && found != expected)
				throw new LibraryException(-1, "Invalid " + record + ": " + field + " is " + found + ", but the records add up to " + expected + ".");
		}

		/// <summary>
		/// Sets every field of one record kind from the child elements of a record element. A
		/// missing text field is cleared; a missing number keeps its value.
		/// </summary>
		private void SetFields(int kind, XmlElement record) {
			foreach (string field in fieldNames[kind]) {
				XmlElement element = record[field];
				SetField(kind, field, element == null ? "" : element.InnerText);
			}
		}
		private void SetField(int kind, string field, string value) {
			switch (field) {
				case "BankRoutingNumber": v(value); break;
				case "MerchantNumber": u(value); break;
				case "FileCreationDate": am(value); break;
				case "FileCreationTime": aj(value); break;
				case "FileIdModifier": an(value); break;
				case "BankName": ao(value); break;
				case "MerchantName": w(value); break;
				case "ReferenceCode": y(value); break;
				case "ServiceClass": if (value.Length > 0) n(ParseInt(value, field)); break;
				case "DiscretionaryData":
					if (kind == 2) q(value);
					else aa(value);
					break;
				case "StandardEntryClass":
					if (value.Length > 0) o(ParseEntryClass(value));
					break;
				case "TransactionDesc": o(value); break;
				case "TransactionDate": ar(value); break;
				case "EffectiveEntryDate": j(value); break;
				case "SettlementDate": g(value); break;
				case "OriginatorStatusCode": m(value); break;
				case "BatchNumber": if (value.Length > 0) k(ParseInt(value, field)); break;
				case "TransactionType": if (value.Length > 0) h(ParseInt(value, field)); break;
				case "RecipientRoutingNumber": i(value); break;
				case "RecipientAccountNumber": p(value); break;
				case "TransactionAmount": if (value.Length > 0) b(ParseLong(value, field)); break;
				case "RecipientId": al(value); break;
				case "RecipientName": ai(value); break;
				case "RecurringTrans": c(value.Trim().Equals("True")); break;
				case "AddendaCount": if (value.Length > 0) i(ParseInt(value, field)); break;
				case "TraceNumber": aq(value); break;
				case "AddendaType": if (value.Length > 0) m(ParseInt(value, field)); break;
				case "ReturnCode": z(value); break;
				case "OriginalTrace": ak(value); break;
				case "DateOfDeath": l(value); break;
				case "OriginalRoutingNumber": n(value); break;
				case "SequenceNumber": if (value.Length > 0) e(ParseInt(value, field)); break;
				case "PaymentRelatedInfo": x(value); break;
				case "AddendaTrace": @as(value); break;
				case "EntryCount": if (value.Length > 0) f(ParseInt(value, field)); break;
				case "EntryHash": ap(value); break;
				case "DebitTotal": if (value.Length > 0) c(ParseLong(value, field)); break;
				case "CreditTotal": if (value.Length > 0) a(ParseLong(value, field)); break;
				case "MessageAuthCode": h(value); break;
				case "BatchCount": if (value.Length > 0) g(ParseInt(value, field)); break;
				case "BlockCount": if (value.Length > 0) l(ParseInt(value, field)); break;
			}
		}
		private int ParseInt(string value, string field) {
			value = value.Trim();
			return b(value, 0, value.Length, field);
		}
		private long ParseLong(string value, string field) {
			value = value.Trim();
			return a(value, 0, value.Length, field);
		}
		/// <summary>
		/// Looks a three-letter standard entry class up the same way the batch header parser does.
		/// </summary>
		private int ParseEntryClass(string code) {
			code = code.Trim();
			for (int index = 0; index < 10; index++) {
				if (j(index).Equals(code)) return index;
			}
			throw new LibraryException(-1, "Invalid or unsupported Standard Entry Class.");
		}
	}
}
