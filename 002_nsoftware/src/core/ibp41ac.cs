using System;
using System.ComponentModel;

namespace nsoftware.core
{
	//*****************************************************************************
	//*                                                                           *
	//* ibp41ac Class                                                     *
	//*                                                                           *
	//* Description: This file declares the ibp41ac class.  This class is used    *
	//* as a struct to hold the CardNumber, ExpMonth, and ExpYear.              	*
	//*                                                                           *
	//*****************************************************************************
	internal class ibp41ac : ibp41j0
	{
		private string number;
		private string cvv2Data;
		// Private data members

		/******************
		 * Constructor(s) *
		 *****************/

		public ibp41ac() : this("", 1, 0, "")
		{
		}

		public ibp41ac(string cardNumber, int month, int year) : this(cardNumber, month, year, "")
		{
		}
		private int expMonth = 0;
		private int expYear = 0;
		private int cardType = 0;
		private int cvvIndicator = 0;

		public ibp41ac(string cardNumber, int month, int year, string cvv)
		{
			b(cardNumber);
			a(month);
			d(year);
			c(cvv);
		}

		/**************
		 ** Mutators **
		 **************/
		public void b(string value)
		{
			if (value == null) value = "";
			if (value == null || value.Length == 0) {
				number = "";
				cardType = 0;
			} else {
				number = nsoftware.core.ibp41g8.c(value);
				c(ibp41g8.b(number));
			}
		}

		public void a(int value)
		{
			if (value == -1) {
				expMonth = value;
			} else {
				if (value < 1 || value > 12) throw new LibraryException(505, "Invalid expiration month. (Must be between 1 and 12).");
				expMonth = value;
			}
		}

		public void d(int value)
		{
			if (value == -1) {
				expYear = -1;
			} else {
				if (2000 <= value && value <= 2099) value -= 2000;
				if (value < 0 || value > 99) throw new LibraryException(505, "Invalid expiration year (must be between 2000 and 2099).");
				expYear = value;
			}
		}

		public void c(string value)
		{
			cvv2Data = value;
			if(value.Length == 0) cvvIndicator = 0;
			else cvvIndicator = 1;
		}

		public void c(int value)
		{
			if (value < 0 || value >= 18) throw new LibraryException(507, "Invalid card type.");
			cardType = value;
		}

		public void b(int value)
		{
			if (value < 0 || value > 2) throw new LibraryException(503, "Invalid enumeration for CVVIndicator.");
			cvvIndicator = value;
		}

		/**************
		 ** Accessors **
		 **************/
		public string e()
		{
			return number;
		}

		public string h()
		{
			return cvv2Data;
		}

		public int a()
		{
			return expMonth;
		}

		public int b()
		{
			return expYear;
		}

		public int d()
		{
			return cardType;
		}

		public int f()
		{
			return cvvIndicator;
		}

		/*************
		 ** Methods **
		 *************/
		public string c()
		{
			//Data String for sending package
			nsoftware.core.j2cs.ibp41a builder = new nsoftware.core.j2cs.ibp41a();
			builder.a("<EPCardType>\n");
			builder.a(element("Number", this.e()));
			builder.a(element("CVV2Data", h()));
			builder.a(element("CVVIndicator", f()));
			builder.a(element("ExpMonth", a()));
			builder.a(element("ExpYear", b()));
			builder.a(element("CardType", d()));
			builder.a("</EPCardType>");
			return builder.b();
		}

		public void a(string value)
		{
			XmlParser xml;
			if (value.Length == 0) {
				b("");
				c("");
				a(1);
				d(0);
				c(0);
			} else {
				xml = new XmlParser(null, this);
				xml.d(true);
				xml.p(value);
				b(readString(xml, "/EPCardType/Number"));
				c(readString(xml, "/EPCardType/CVV2Data"));
				b(readInt(xml, "/EPCardType/CVVIndicator"));
				a(readInt(xml, "/EPCardType/ExpMonth"));
				d(readInt(xml, "/EPCardType/ExpYear"));
				c(readInt(xml, "/EPCardType/CardType"));
				if (d() == 0) {
					c(readInt(xml, "/EPCardType/Type"));
				}
			}
		}

		public object g()
		{
			return MemberwiseClone();
		}
		private string element(string name, int value)
		{
			return element(name, "" + value);
		}

		private string element(string name, string value)
		{
			if (value.Length == 0) return "";
			return "  <" + name + ">" + value + "</" + name + ">\n";
		}

		private int readInt(XmlParser xml, string path)
		{
			try{
				return int.Parse(readString(xml, path));
			} catch (Exception){
				return 0;
			}
		}

		private string readString(XmlParser xml, string path)
		{
			try{
				if (!xml.i(path)) return "";
				xml.j(path);
				return xml.t();
			} catch (LibraryException){
				return "";
			}
		}
	}
}
