using ibp41dp = nsoftware.core.GatewayConfigs;
using ibp41bu = nsoftware.core.IMessageSecureEvents;
using System;
using nsoftware.core.j2cs;

namespace nsoftware.core
{
	//*****************************************************************************
	//*                                                                           *
	//* ibp41b6 Class                                                     *
	//*                                                                           *
	//* Description: This class provides methods and properties for connecting    *
	//* to an INTERNET Payment gateway and processing transactions.				*
	//* Transactions are synchronous and the user specifies a GatewayName.        *
	//* If there is an error, an exception is thrown.                             *
	//*                                                                           *
	//*****************************************************************************
	internal class ibp41b6 : ibp41br
	{
		private ibp41bu owner;

		/******************
		 ** Constructors **
		 ******************/
		public ibp41b6(object parent, object context) : base (parent, context)
		{
			kt = true;
			if (parent is ibp41bu) {
				owner = (ibp41bu) parent;
			}
		}

		/**************
		 ** Accessors **
		 **************/
		
		/* CheckNumber */
		public void c(string value)
		{
			checkNumber = value;
		}

		/* DateOfBirth */
		public void a(string value)
		{
			dateOfBirth = value;
		}

		/* DriversLicenseNumber */
		public void k(string value)
		{
			licenseNumber = value;
		}

		/* DriversLicenseState */
		public void b(string value)
		{
			licenseState = value;
		}

		/* ReferenceCode */
		public void e(string value)
		{
			referenceCode = value;
		}

		/* MerchantID */
		public void d(string value)
		{
			merchantId = value;
		}

		/* MerchantPassword */
		public void h(string value)
		{
			merchantPassword = value;
		}

		/* TransactionAmount */
		public void j(string value)
		{
			transactionAmount = value;
		}

		/* ExtraField */
		public void f(string value)
		{
			extraField = value;
		}
		
		/* TransactionID */
		public void g(string value)
		{
			transactionId = value;
		}
		
		/* GatewayURL */
		public void m(string value)
		{
			gatewayUrl = value;
		}
		
		/* TestMode */
		public void a(bool value)
		{
			if (value && ibp41dp.a[n()].c[29].Equals("NULL")) {
				throw new LibraryException(202, "This gateway does not support TestMode.");
			}
			testMode = value;
			
		}

		/* Gateway */
		public void d(int value)
		{
			if (value < 0 || value >= 68 || ibp41dp.a[value].a == -1) {
				string message = "Invalid Gateway (Please see help file for valid values).";
				throw new LibraryException(503, message);
			}
				gateway = value;
			p();
			if (gateway == 0) m(""); else m(ibp41dp.a[gateway].b);
		}
		
		/* Transaction Type */
		public void c(int value)
		{
            if (value < 0 || value > 1)
            {
                string message = "Data out of range (Please see help file for valid values).";
                throw new LibraryException(503, message);
            }
			transactionType = value;
		}
		
		/* CheckNumber */
		public string g()
		{
			return checkNumber;
		}
		
		/* DateOfBirth */
		public string i()
		{
			return dateOfBirth;
		}
		
		/* DriversLicenseNumber */
		public string w()
		{
			return licenseNumber;
		}
		
		/* DriversLicenseState */
		public string v()
		{
			return licenseState;
		}
		
		/* SSN */
		public string m()
		{
			return ssn;
		}
		
		/* CompanyTaxID */
		public string r()
		{
			return companyTaxId;
		}
		
		/* ReferenceCode */
		public string f()
		{
			return referenceCode;
		}
		
		/* MerchantID */
		public string d()
		{
			return merchantId;
		}
		
		/* MerchantPassword */
		public string j()
		{
			return merchantPassword;
		}
		
		/* TransactionAmount */
		public string t()
		{
			return transactionAmount;
		}
		
		/* ExtraField */
		public string o()
		{
			return extraField;
		}
		
		/* TransactionID */
		public string h()
		{
			return transactionId;
		}

		/* Gateway */
		public int n()
		{
			return gateway;
		}

        /* GatewayURL */
        public override string bl()
		{
			return gatewayUrl;
		}
		
		/* Transaction Type */
		public int k()
		{
			return transactionType;
		}
		
		/* TestMode */
		public bool q()
		{
			return testMode;
		}
		
		
		
		/* ChargeInfo */
		public ibp41ab l()
		{
			return agh;
		}
		
		/* ChargeInfo */
		public void a(ibp41ab value)
		{
			agh = value;
		}

        /* Process */
        // Builds and sends the request, then parses the response.
		public void e()
        {
        	LibraryException error = null;
        	if (n() == 0) {
        		string message = "Must specify gateway";
        		throw new LibraryException(510, message);
        	}
        	am();
        	i(0);
        	e(2);
        	h(0);
        	buildRequest();
        	adjustParams();
        	a4(bl());
        	base.a(0L);
        	b0().Clear();
        	try{
        		if (n() == 44 || n() == 45 || n() == 46) {
					a5(bl());
        		} else @as();
        	}catch(LibraryException ex){
        		error = ex;
        	}
        	base.c.aia = TextUtil.a(bn());
        	bm(bn());
        	if (error != null) throw error;
        }
        	
        /* Credit */
		public void b(string transactionId, string amount)
		{
				try{
				switch (n()) {
					case 25:
						agc = null;
						if( agh != null )
						{
							agh.b( "" );
							agh.a( "" );
							agh.c( "" );
						}
						agd.Clear();
						g(transactionId);
						j(amount);
						c(1);
						e();
						p();
						c(0);
						break;
					case 50: //TransFirst
						m("https://epaysecure.transfirst.com/eLink/checkcreditpd.asp");
	        			e(transactionId);
						j(amount);
						try{
							e();
						}finally{
							d(50);
						}
						break;
						default:
						g(transactionId);
						j(amount);
						c(1);
						e();
						c(0);
				break;
				}
				}finally{
					
					if (agc == null)
                      agc = new ibp41ki();
				}
		}

		// Non-virtual methods //
		public void u()
		{
			e(2);
			h(0);
			i(0);
			am();

			// Clear out Input parameters and Response parameters
			c("");
			a("");
			k("");
			b("");
			l("");
			i("");
			e("");
			d("");
			h("");
			j("");
			f("");
			g("");
			m("");

			agd.Clear();
			agc = new ibp41ki();
			agh = new ibp41ab();
			d(0);
			c(0);
		}

        /* SSN */
		public void l(string value)
		{
			ssn = value;
		}

		/* CompanyTaxID */
		public void i(string value)
		{
			companyTaxId = value;
		}

        /* Loads the special fields of the current gateway. */
		public void p()
		{
			if (agd == null) agd = new nsoftware.core.j2cs.ibp41d();
			else agd.Clear();
			if (n() > 0 && n() < 68) {
				for (int index = 0; index < ibp41dp.a[n()].f * 2; index += 2) {
					if (index > 20) throw new LibraryException(503, "Maximum number of special fields exceeded.");
					d(ibp41dp.a[n()].e[index], ibp41dp.a[n()].e[index + 1]);
				}
			}
		}

		/*
		 *
		 *
		 ***************
		 ** Protected **
		 ***************
		 *
		 *
		 */

		/*
		 * ParseResponse (String data)
		 *
		 * Parses the response received from the gateway.
		 *
		 * Params:
		 *      data - The response received from the server.
		 */
		internal override void bm(byte[] data)
		{
            int index, lineEnd;
			ByteBuffer response;
			string message;
			ByteBuffer hashData;
			string computedHash;
			XmlParser xml;
			string prefix;
			if (data.Length == 0) return;
			agf = new ibp41ai(0);
			base.f = new ibp41ai(0);
			base.g = new ibp41ai(0);
			response = new ByteBuffer();
			response.e(data);
			switch (n()) {
				case 1:
				case 15:
				case 16:
				case 17:
				case 18:
					a(ibp41dp.a[n()].d, response.d(), ',', true);
					if (!ibp41dp.a[1].e[1].Equals("3.0") && age.Length > 0)
					{
						hashData = new ByteBuffer();
						hashData.a(age);
						hashData.e(TextUtil.e(d()));
						hashData.e(TextUtil.e(base.c.a()));
						hashData.e(TextUtil.e(t()));
						computedHash = TextUtil.b(TextUtil.a(8, TextUtil.a(6, hashData.f())));
						if (!TextUtil.b(computedHash, base.g.b(37)))
						{
							throw new LibraryException(542, "Hash data returned from server differs from computed hash. (Use Config method to add HASHVALUE).");
						}
					}
					break;
				case 9:
				case 13:
				case 25:
				case 33:
				case 44:
				case 45:
				case 66:
					a(ibp41dp.a[n()].d, response.d());
					aj();
					break;
				case 8:
				case 53:
					a(ibp41dp.a[n()].d, response.d());
					aj();
					if (base.c.j().Length == 0) this.a(0, "1"); else this.a(0, "0");
					break;
				case 21:
				case 37:
				case 55:
					a(ibp41fq.a[n()].d, response.d(), "");
					break;
				case 46: //CyberSource
					xml = new XmlParser(this, x);
					xml.d(true);
					xml.q(response.d());
					xml.j("/");
					parseGatewayResponse(response.d(), "");
					if( base.c.aie.Length == 0 && base.c.ahz.Length > 0 )
					{
						base.c.aie = base.c.ahz;
						base.c.ahz = "";
					}
					index = 0;
					try{
						index = int.Parse(base.c.aif);
					}catch (System.FormatException){}
					if (index != 0)
					{
						base.c.aif+= ": ";
						switch (index)
						{
							case 100:
								base.c.aif+= "Successful transaction.";
								break;
							case 101:
								base.c.aif+= "The request is missing one or more required fields.";
								break;
							case 102:
								base.c.aif+= "One or more fields in the request contains invalid data.";
								break;
							case 150:
								base.c.aif+= "Error - General system failure.";
								break;
							case 151:
								base.c.aif+= "Error - The request was received but there was a server timeout. This error does not include timeouts between the client and the server.";
								break;
							case 152:
								base.c.aif+= "Error - The request was received, but there was a service timeout.";
								break;
							case 200:
								base.c.aif+= "The request was declined by CyberSource because it did not pass the eFunds ID Verification check. ";
								break;
							case 201:
								base.c.aif+= "The issuing bank has questions about the request. You do not receive an authorization code programmatically, but you might receive one verbally by calling the processor.";
								break;
							case 202:
								base.c.aif+= "Expired card. You might also receive this if the expiration date you provided does not match the date the issuing bank has on file.";
								break;
							case 203:
								base.c.aif+= "General decline of the card. No other information provided by the issuing bank.";
								break;
							case 204:
								base.c.aif+= "Insufficient funds in the account.";
								break;
							case 205:
								base.c.aif+= "Stolen or lost card.";
								break;
							case 207:
								base.c.aif+= "Issuing bank unavailable.";
								break;
							case 208:
								base.c.aif+= "Inactive card or card not authorized for card-not-present transactions.";
								break;
							case 209:
								base.c.aif+= "American Express Card Identification Digits (CID) did not match.";
								break;
							case 210:
								base.c.aif+= "The card has reached the credit limit.";
								break;
							case 211:
								base.c.aif+= "Invalid card verification number.";
								break;
							case 220:
								base.c.aif+= "The processor declined the request based on a general issue with the customer’s account.";
								break;
							case 221:
								base.c.aif+= "The customer matched an entry on the processor’s negative file.";
								break;
							case 222:
								base.c.aif+= "The customer’s bank account is frozen.";
								break;
							case 230:
								base.c.aif+= "The authorization request was approved by the issuing bank but declined by CyberSource because it did not pass the card verification (CV) check.";
								break;
							case 231:
								base.c.aif+= "Invalid account number.";
								break;
							case 232:
								base.c.aif+= "The card type is not accepted by the payment processor.";
								break;
							case 233:
								base.c.aif+= "The processor declined the request based on an issue with the request itself.";
								break;
							case 234:
								base.c.aif+= "There is a problem with your CyberSource merchant configuration.";
								break;
							case 235:
								base.c.aif+= "The requested amount exceeds the originally authorized amount. Occurs, for example, if you try to capture an amount larger than the original authorization amount.";
								break;
							case 236:
								base.c.aif+= "Processor failure.";
								break;
							case 237:
								base.c.aif+= "The authorization has already been reversed.";
								break;
							case 238:
								base.c.aif+= "The authorization has already been captured.";
								break;
							case 239:
								base.c.aif+= "The requested transaction amount must match the previous transaction amount.";
								break;
							case 240:
								base.c.aif+= "The card type sent is invalid or does not correlate with the credit card number.";
								break;
							case 241:
								base.c.aif+= "The request ID is invalid.";
								break;
							case 242:
								base.c.aif+= "You requested a capture, but there is no corresponding, unused authorization record. Occurs if there was not a previously successful authorization request or if the previously successful authorization has already been used by another capture request.";
								break;
							case 243:
								base.c.aif+= "The transaction has already been settled or reversed.";
								break;
							case 246:
								base.c.aif+= "The debit or credit is not voidable because the debit or credit information has already been submitted to your processor. Or, you requested a void for a type of transaction that cannot be voided.";
								break;
							case 247:
								base.c.aif+= "You requested a credit for a debit that was previously voided.";
								break;
							case 250:
								base.c.aif+= "Error - The request was received, but there was a timeout at the payment processor.";
								break;
							default:
								base.c.aif+= "Unknown Reason Code.";
								break;
						}
					}
					break;
				case 23:
					b(ibp41dp.a[n()].d, response.d());
					break;
				case 40:
					lineEnd = response.d(TextUtil.f("\n"));
					if (lineEnd != -1) response.a(response.d(lineEnd + 1));
					a(ibp41dp.a[n()].d, response.d());
					break;
				case 50: //TransFirst
					a(ibp41dp.a[n()].d, response.d(), '|', false);
					break;
				default:
					message = "Invalid Gateway or Gateway not specified: ParseResponse";
					throw new LibraryException(503, message);
			}
			for (index = 0; index < 4; index++) {
				prefix = ibp41dp.a[n()].i[index];
				if (prefix != null && base.c.b().StartsWith(prefix)) base.c.aih = true;
			}
		}

		// Private methods //


		/******************
		 ** Build functions *
		 ******************/


		private void buildRequest()
		{
			int index;
			nsoftware.core.j2cs.ibp41a builder = new nsoftware.core.j2cs.ibp41a();
			if (n() == 46) {
				buildCyberSourceRequest();
			} else {
				for (index = 0; index < agd.c(); index++) {
					ibp41gz field = (ibp41gz) agd.d(index);
					f(field.c(), field.a());
				}
				for (index = 0; index < 30; index++) {
					if (!TextUtil.b(ibp41dp.a[n()].c[index], "NULL") && fieldValue(index).Length > 0) {
						switch (index) {
							case 16:
								if (ibp41dp.a[n()].c[18].Equals("NULL")) {
									builder.b(0);
									builder.a(fieldValue(16));
									builder.a(" ");
									builder.a(fieldValue(18));
									f(ibp41dp.a[n()].c[index], builder.b());
								} else f(ibp41dp.a[n()].c[index], fieldValue(index));
								break;
							case 27:
								if (ibp41dp.a[n()].c[27].Equals("-HTTP-")) m(bl() + fieldValue(27));
								else {
									if (ibp41dp.a[n()].g[transactionType].Equals("NULL")) {
										string message = "Invalid transaction type for this Gateway. Please see help file.";
										throw new LibraryException(511, message);
									}
									f(ibp41dp.a[n()].c[index], ibp41dp.a[n()].g[transactionType]);
								}
								break;
							case 2:
                                if (ibp41dp.a[n()].h == null) break;
								if (agh == null) break;
								f(ibp41dp.a[n()].c[index], ibp41dp.a[n()].h[agh.b()]);
								break;
							case 1:
								if (agh == null) break;
								if (n() == 33 && ibp41dp.a[n()].c[0].Equals("NULL")) {
									builder.b(0);
									builder.a(agh.f());
									builder.a(':');
									builder.a(agh.e());
									f(ibp41dp.a[n()].c[index], builder.b());
								} else f(ibp41dp.a[n()].c[index], fieldValue(index));
								break;
							default:
								f(ibp41dp.a[n()].c[index], fieldValue(index));
								break;
						}
					}
				}
			}
		}

		private string fieldName(int index)
		{
			return ibp41dp.a[gateway].c[index];
		}

		/* GetFieldValue (int index)
		 *
		 * Returns the value of the field at the given index.
		 *
		 * Params:
		 *      index - Enum value of the field's position in the shortname table
		 * Returns:
		 *      The value associated with the shortname table
		 */
		private string fieldValue(int index)
		{
            string name, fullName;
    		switch (index) {
				case 0:
					return (agh == null) ? "" : agh.f();
				case 1:
					return (agh == null) ? "" : agh.e();
				case 2:
					if (agh == null) return "";
					if (ibp41dp.a[n()].c[2].Equals("NULL")) return "";
					if (ibp41dp.a[n()].h[agh.b()].Equals("NULL")) return "";
					return ibp41dp.a[n()].h[agh.b()];
				case 3:
					return (agh == null) ? "" : agh.d();
				case 4:
					if (agh != null && agh.a().Length > 0) return agh.a();
					if (agc != null)
					{
						if (agc.f().Length > 0) return agc.f();
						name = agc.c();
						if (name.Length > 0 && agc.o().Length > 0) name+= " ";
						name+= agc.o();
						return name;
					}
					return "";
				case 5:
					return g();
				case 6:
					return w();
				case 7:
					return v();
				case 8:
					return i();
				case 9:
					return m();
				case 10:
					return r();
				case 11:
					return (agc == null) ? "" : agc.b();
				case 12:
					return (agc == null) ? "" : agc.n();
				case 13:
					return (agc == null) ? "" : agc.l();
				case 14:
					return (agc == null) ? "" : agc.k();
				case 15:
					return (agc == null) ? "" : agc.g();
				case 16:
					if (agc == null) return ibp41d4.hx;
					if (fieldName(16).Equals("NULL"))
					{
						fullName = agc.c();
						if (fullName.Length > 0 && agc.o().Length > 0) fullName+= " ";
						fullName+= agc.o();
						return fullName;
					}
					return (agc == null) ? ibp41d4.hx : agc.c();
				case 17:
					return (agc == null) ? "" : agc.m();
				case 18:
					return (agc == null) ? "" : agc.o();
				case 19:
					return (agc == null) ? "" : agc.a();
				case 20:
					return (agc == null) ? "" : agc.h();
				case 21:
					return (agc == null) ? "" : agc.e();
				case 22:
					return f();
				case 23:
					return d();
				case 24:
					return j();
				case 25:
					return t();
				case 26:
					return o();
				case 27:
					if (fieldName(index).Equals("NULL")) return "";
					if (ibp41dp.a[n()].g[k()].Equals("NULL")) return "";
					return ibp41dp.a[n()].g[k()];
				case 28:
					return h();
				case 29:
					if (fieldName(index).Equals("NULL")) return "";
					if (ibp41dp.a[n()].j == null) return "";
					return ibp41dp.a[n()].j[q() ? 1 : 0];
				default:
					throw new LibraryException(508, "Error Indexing FieldVals.");
			}
		}


		/* ParseParams
		 * Adjusts the parameters to be submitted for the current gateway.
		 */
		private void adjustParams()
		{
			ibp41fr postData;
			int index;
			ibp41e6 param;
			switch (n()) {
				case 1:
					if (k() == 1) f("x_Echeck_Type", "PPD"); else f("x_Echeck_Type", "Web");
					break;
				case 21:
				case 55:
				case 37:
					if (aw().IndexOf("NctID") == -1) {
		        		if (k() == 0) m("https://webservices.primerchants.com/CheckVerifyWS/CheckVerifyWS.asmx/ACHDebit?");
					else m("https://webservices.primerchants.com/CheckVerifyWS/CheckVerifyWS.asmx/ACHCredit?");
					}
					else
					{ //Verify
						if (k() == 0) m("https://webservices.primerchants.com/CheckVerifyWS/CheckVerifyWS.asmx/ACHVerifyDebit?");
						else m("https://webservices.primerchants.com/CheckVerifyWS/CheckVerifyWS.asmx/ACHVerifyCredit?");
					}
					if (aw().IndexOf("ProcessDate") == -1) {
						f("ProcessDate", System.DateTime.Now.ToString("MMddyy", System.Globalization.CultureInfo.InvariantCulture));
					}
					break;
				case 23:
					if (aw().IndexOf("ec_transaction_dt") == -1) {
						f("ec_transaction_dt", System.DateTime.Now.ToString("yyyyMMddHHmmss", System.Globalization.CultureInfo.InvariantCulture));
					}
					break;
				case 25:
					if (transactionAmount.IndexOf(".") != -1) throw new LibraryException(511, "For this gateway the TransactionAmount must be formatted as the number of pennies with no decimal point.");
					break;
				case 44:
				case 45:
					postData = new ibp41fr();
					for (index = 0; index < ap(); index++) {
						param = k(index);
						postData.b(param.m());
						postData.a('=');
						postData.b(param.a());
						postData.a('&');
					}
					postData.d("endofdata&");
					d(postData.c());
					break;
			}
		}

		private void parseGatewayResponse(string data, string path)
		{
			a(ibp41dp.a[gateway].d, data, path);
		}

		/* Builds the SOAP request for CyberSource. */
		private void buildCyberSourceRequest()
		{
			nsoftware.core.j2cs.ibp41a request = new nsoftware.core.j2cs.ibp41a();

			// Envelope and security header
			request.a("<?xml version=\"1.0\" encoding=\"UTF-8\"?>\n");
			request.a("<soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\">\n");
			request.a("  <soap:Header>\n");
			request.a("    <wsse:Security mustUnderstand=\"1\" xmlns:wsse=\"http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd\">\n");
			request.a("      <wsse:UsernameToken>\n        ");
			b(request, "wsse:Username", d());
			request.a("\n        <wsse:Password Type=\"http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-username-token-profile-1.0#PasswordText\">");
			request.a(j());
			request.a("</wsse:Password>\n");
			request.a("      </wsse:UsernameToken>\n");
			request.a("    </wsse:Security>\n");
			request.a("  </soap:Header>\n");

			// Body
			request.a("  <soap:Body xmlns:xsi=\"http://www.w3.org/2001/XMLSchema-instance\" xmlns:xsd=\"http://www.w3.org/2001/XMLSchema\">\n");
			request.a("    <requestMessage xmlns=\"urn:schemas-cybersource-com:transaction-data-1.28\">\n");
			b(request, "merchantID", d());
			b(request, "merchantReferenceCode", f());

			// Billing information
			request.a("\n      <billTo>\n");
			ibp41ki customer = agc;
			if (customer != null) {
				b(request, "firstName", customer.c());
				b(request, "lastName", customer.o());
				b(request, "street1", customer.b());
				b(request, "street2", customer.j());
				b(request, "city", customer.n());
				b(request, "state", customer.h());
				b(request, "postalCode", customer.e());
				b(request, "country", customer.l());
			}
			b(request, "companyTaxID", r());
			if (customer != null) {
				b(request, "phoneNumber", customer.a());
				b(request, "email", customer.k());
			}
			b(request, "dateOfBirth", i());
			b(request, "driversLicenseNumber", w());
			b(request, "driversLicenseState", v());
			b(request, "ssn", m());
			if (customer != null) b(request, "customerID", customer.m());
			request.a("\n      </billTo>\n");

			// Amount
			request.a("      <purchaseTotals>\n");
			b(request, "currency", "USD");
			b(request, "grandTotalAmount", t());
			request.a("\n      </purchaseTotals>\n");

			// Check details
			request.a("      <check>\n");
			if (agh != null) {
				b(request, "fullName", fieldValue(4));
				b(request, "accountNumber", agh.e());
				b(request, "accountType", fieldValue(2));
				b(request, "bankTransitNumber", agh.f());
			}
			b(request, "checkNumber", g());
			request.a("\n      </check>\n");

			// Service
			if (k() == 0) {
				request.a("      <ecDebitService run=\"true\"/>\n");
			} else {
				request.a("      <ecCreditService run=\"true\">\n");
				b(request, "debitRequestID", h());
				request.a("\n      </ecCreditService>\n");
			}
			request.a("    </requestMessage>\n");
			request.a("  </soap:Body>\n");
			request.a("</soap:Envelope>");
			d(TextUtil.f(request.b()));
		}

        internal ibp41ab agh = new ibp41ab();
		private string checkNumber = "";
		private string dateOfBirth = "";
		private string licenseNumber = "";
		private string licenseState = "";
		private string ssn = "";
		private string companyTaxId = "";
		private string referenceCode = "";
		private string merchantId = "";
		private string merchantPassword = "";
		private string transactionAmount = "";
		private string extraField = "";
		private int transactionType = 0;
		private string transactionId = "";
		private int gateway = 0;
		private string gatewayUrl = "";
		private bool testMode = false;

		// The same members under the names the Echeck component calls them by.
		public string get_CheckNumber() { return g(); }
		public void set_CheckNumber(string value) { c(value); }
		public int get_Gateway() { return n(); }
		public void set_Gateway(int value) { d(value); }
		public string get_GatewayURL() { return bl(); }
		public void set_GatewayURL(string value) { m(value); }
		public string get_InvoiceNumber() { return f(); }
		public void set_InvoiceNumber(string value) { e(value); }
		public string get_LicenseDOB() { return i(); }
		public void set_LicenseDOB(string value) { a(value); }
		public string get_LicenseNumber() { return w(); }
		public void set_LicenseNumber(string value) { k(value); }
		public string get_LicenseState() { return v(); }
		public void set_LicenseState(string value) { b(value); }
		public string get_MerchantLogin() { return d(); }
		public void set_MerchantLogin(string value) { d(value); }
		public string get_MerchantPassword() { return j(); }
		public void set_MerchantPassword(string value) { h(value); }
		public string get_SSN() { return m(); }
		public void set_SSN(string value) { l(value); }
		public bool get_TestMode() { return q(); }
		public void set_TestMode(bool value) { a(value); }
		public int get_Timeout() { return c4(); }
		public void set_Timeout(int value) { a7(value); }
		public string get_TransactionAmount() { return t(); }
		public void set_TransactionAmount(string value) { j(value); }
		public string get_TransactionDesc() { return o(); }
		public void set_TransactionDesc(string value) { f(value); }
		public ibp41ab get_AccountInfoField() { return l(); }
		public void set_AccountInfoField(ibp41ab value) { a(value); }
		public ibp41ki get_CustomerField() { return al(); }
		public void set_CustomerField(ibp41ki value) { a(value); }
		public ibp41h1 get_ProxyField() { return by(); }
		public void set_ProxyField(ibp41h1 value) { a(value); }
		public ibp41bw get_ResponseField() { return ao(); }
		public System.Collections.IList get_SpecialFields() { return an(); }
		public ibp41km get_SSLAcceptServerCertField() { return cz(); }
		public void set_SSLAcceptServerCertField(ibp41km value) { a(value); }
		public ibp41km get_SSLCertField() { return av(); }
		public void set_SSLCertField(ibp41km value) { aw(value); }
		public ibp41km get_SSLServerCertField() { return cp(); }
		public void AddSpecialField(string name, string value) { d(name, value); }
		public void Authorize() { e(); }
		public void Credit(string transactionId, string amount) { b(transactionId, amount); }
		public string GetResponseVar(string name) { return r(name); }
		public void Reset() { u(); }
		public void ResetSpecialFields() { p(); }
		public void RaiseError(Exception error) { d(error); }
	}
}
