/*
 * Defines a family of internal configuration classes that derive from ibp41bb, an alias for
 * GatewayConfig. Each class only fills inherited fields in its constructor. Every class uses the
 * same fixed shapes: 30 request slots, 10 response slots, an idelements list, allowed values, a
 * type list and four allowed characters. Because the shapes match, a slot index means the same
 * thing in every class: slot 25 is "amount", "Amount" or "pg_total_amount". Classes with a
 * positive localtypes and an HTTPS definition map slots to gateway field names. The others keep
 * localtypes at -1, an empty definition and every slot set to the text "(null)".
 */
using System.Windows.Forms;
using nsoftware.core;
using nsoftware.IBizPay;
using ibp41bb = nsoftware.core.GatewayConfig;


namespace nsoftware.core {
	/// <summary>
	/// Unconfigured entry. Its field values are repeated exactly by every other class here whose
	/// localtypes is -1, so a change to the default shape has to be copied into each of them.
	/// </summary>
	internal class AuthCheckRequest : ibp41bb {
		/// <summary>Constructor for the AuthCheckRequest class.</summary>
		public AuthCheckRequest() {
			// -1 sits apart from the positive values the configured classes use (33, 37, 40, 44
			// and 45), so it cannot collide with any of them.
			this.localtypes = -1;
			this.definition = ""; 
			// The slots hold the text "(null)", not null references, so a null test on an element
			// is false. The array keeps all 30 entries, so any position from 0 to 29 can be read
			// without going out of range.
			this.requestproperties = new string[30] {"(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)"};
			// Ten response slots are kept even though none is mapped, so every class exposes the
			// same response length.
			this.responseproperties = new string[10] {"(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)"};
			this.idelements = new string[0] {};

			this.idindex = 0;

			// Unlike the property arrays, these hold real null references. Code that reads them
			// must tell null apart from the "(null)" text above.
			this.allowedvalues = new string[1] {null};
			this.typelist = new string[1] {null};

			// allowedcharacters keeps its fixed length of four even with no entries; configured
			// classes fill only the leading positions.
			this.allowedcharacters = new string[4] {null,null,null,null};

			// ibizpay starts null in every class shown; no instance is attached during
			// construction.
			this.ibizpay = null;
		}
		
	}
    /// <summary>
    /// Same unconfigured shape as AuthCheckRequest. Each construction allocates new arrays, so
    /// instances share no state.
    /// </summary>
    internal class ProcessACE : ibp41bb {
		/// <summary>Constructor for the ProcessACE class.</summary>
		public ProcessACE() {
			this.localtypes = -1;
			this.definition = ""; 
			this.requestproperties = new string[30] {"(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)"};
			this.responseproperties = new string[10] {"(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)"};
			this.idelements = new string[0] {};

			this.idindex = 0;

			this.allowedvalues = new string[1] {null};
			this.typelist = new string[1] {null};

			this.allowedcharacters = new string[4] {null,null,null,null};

			this.ibizpay = null;
		}
		
	}
    /// <summary>
    /// Unconfigured, with the default shape; localtypes -1 and an empty definition.
    /// </summary>
    internal class NSSaleRequest : ibp41bb {
		/// <summary>Constructor for the NSSaleRequest class.</summary>
		public NSSaleRequest() {
			this.localtypes = -1;
			this.definition = ""; 
			this.requestproperties = new string[30] {"(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)"};
			this.responseproperties = new string[10] {"(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)"};
			this.idelements = new string[0] {};

			this.idindex = 0;

			this.allowedvalues = new string[1] {null};
			this.typelist = new string[1] {null};

			this.allowedcharacters = new string[4] {null,null,null,null};

			this.ibizpay = null;
		}
		
	}
    /// <summary>
    /// Unconfigured, with the default shape; all request and response slots hold "(null)".
    /// </summary>
    internal class NSStatusRequest : ibp41bb {
		/// <summary>Constructor for the NSStatusRequest class.</summary>
		public NSStatusRequest() {
			this.localtypes = -1;
			this.definition = ""; 
			this.requestproperties = new string[30] {"(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)"};
			this.responseproperties = new string[10] {"(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)"};
			this.idelements = new string[0] {};

			this.idindex = 0;

			this.allowedvalues = new string[1] {null};
			this.typelist = new string[1] {null};

			this.allowedcharacters = new string[4] {null,null,null,null};

			this.ibizpay = null;
		}
		
	}
    /// <summary>
    /// Configured entry: localtypes 33 and an HTTPS definition, with named request and response
    /// slots.
    /// </summary>
    internal class ProcessPayGateXML : ibp41bb {
		/// <summary>Constructor for the ProcessPayGateXML class.</summary>
		public ProcessPayGateXML() {
			this.localtypes = 33;
			// The endpoint uses an explicit port in its URL rather than the HTTPS default.
			this.definition = "https://secure.fasttransact.com:1402/gw/sas/direct3.0"; 
			// Unused slots here use the text "NULL", not "(null)". Slot 1 is "account_number",
			// which lines up with "BankAccountNo", "ckacct" and "ecom_payment_check_account" in
			// the other configured classes. Slots 16 and 18 split the name into "bill_name1" and
			// "bill_name2".
			this.requestproperties = new string[30] {"NULL","account_number","NULL","NULL","NULL","NULL","bill_photo_id_no","bill_photo_id_state","bill_birth_date","NULL","bill_tax_id_no","bill_street","bill_city","bill_country","cust_email","NULL","bill_name1","cust_ip","bill_name2","cust_phone","bill_state","bill_zip","purch_order","account_id","assent_key","amount","description","tran_type","orig_id","NULL"};
			// Response slot 0 is "status_code" and slot 2 is "auth_code". Slot 2 lines up with
			// "authcode" and "pg_authorization_code" in the other configured classes, so reading
			// slot 2 gives the authorization field in each class.
			this.responseproperties = new string[10] {"status_code","auth_msg","auth_code","avs_code","trans_id","NULL","cvv2_code","reason_code2","NULL","NULL"};
			// Holds the two entries "pay_type" and "K". With idindex 1 as an index, "K" is the
			// selected element.
			this.idelements = new string[2] {"pay_type","K"};

			this.idindex = 1;

			// The two entries "S" and "R" are the only allowedvalues in this class.
			this.allowedvalues = new string[2] {"S","R"};
			this.typelist = new string[1] {null};

			// The only class here with three non-null allowedcharacters; the fourth position stays
			// null.
			this.allowedcharacters = new string[4] {"1","I","T",null};

			this.ibizpay = null;
		}
		
	}
    /// <summary>
    /// Unconfigured, with the default shape; idelements is empty and idindex is 0.
    /// </summary>
    internal class TeleCheckCancelRequest : ibp41bb {
		/// <summary>Constructor for the TeleCheckCancelRequest class.</summary>
		public TeleCheckCancelRequest() {
			this.localtypes = -1;
			this.definition = ""; 
			this.requestproperties = new string[30] {"(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)"};
			this.responseproperties = new string[10] {"(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)"};
			this.idelements = new string[0] {};

			this.idindex = 0;

			this.allowedvalues = new string[1] {null};
			this.typelist = new string[1] {null};

			this.allowedcharacters = new string[4] {null,null,null,null};

			this.ibizpay = null;
		}
		
	}
    /// <summary>
    /// Unconfigured, with the default shape; ibizpay stays null.
    /// </summary>
    internal class TeleCheckStatusRequest : ibp41bb {
		/// <summary>Constructor for the TeleCheckStatusRequest class.</summary>
		public TeleCheckStatusRequest() {
			this.localtypes = -1;
			this.definition = ""; 
			this.requestproperties = new string[30] {"(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)"};
			this.responseproperties = new string[10] {"(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)"};
			this.idelements = new string[0] {};

			this.idindex = 0;

			this.allowedvalues = new string[1] {null};
			this.typelist = new string[1] {null};

			this.allowedcharacters = new string[4] {null,null,null,null};

			this.ibizpay = null;
		}
		
	}
    /// <summary>
    /// Unconfigured, with the default shape; allowedvalues and typelist each hold a single null.
    /// </summary>
    internal class CreditReturnRequest : ibp41bb {
		/// <summary>Constructor for the CreditReturnRequest class.</summary>
		public CreditReturnRequest() {
			this.localtypes = -1;
			this.definition = ""; 
			this.requestproperties = new string[30] {"(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)"};
			this.responseproperties = new string[10] {"(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)"};
			this.idelements = new string[0] {};

			this.idindex = 0;

			this.allowedvalues = new string[1] {null};
			this.typelist = new string[1] {null};

			this.allowedcharacters = new string[4] {null,null,null,null};

			this.ibizpay = null;
		}
		
	}
    /// <summary>
    /// Configured entry: localtypes 37 with an HTTPS definition. Unlike the other configured
    /// classes, it names slot 0 "TransRoute" and slot 5 "CheckNo".
    /// </summary>
    internal class ProcessPrimerchantsXML : ibp41bb {
		/// <summary>Constructor for the ProcessPrimerchantsXML class.</summary>
		public ProcessPrimerchantsXML() {
			this.localtypes = 37;
			this.definition = "https://webservices.primerchants.com/CheckVerifyWS/CheckVerifyWS.asmx"; 
			// Slot 2 names "BankAccountType", and typelist below has two real entries. In every
			// class here, typelist has real entries exactly when slot 2 names a field.
			this.requestproperties = new string[30] {"TransRoute","BankAccountNo","BankAccountType","NULL","Name","CheckNo","DriveLicenseNo","DriveLicenseState","NULL","NULL","NULL","Address","City","NULL","NULL","NULL","NULL","NULL","NULL","PhoneNumber","State","ZipCode","RefID","MerchantID","RegKey","Amount","DESCRIPTION","NULL","NULL","NULL"};
			// The response names are path-like ("/CheckStatus/...") rather than flat names. Slot 9
			// is "/CheckStatus/Message", a slot the PG classes leave as "NULL".
			this.responseproperties = new string[10] {"/CheckStatus/Success","/CheckStatus/Status","/CheckStatus/AuthCode","NULL","/CheckStatus/TransID","/CheckStatus/RefID","NULL","NULL","NULL","/CheckStatus/Message"};
			// The two entries are "CheckType" and "Personal". idindex 1 is the position of
			// "Personal".
			this.idelements = new string[2] {"CheckType","Personal"};

			this.idindex = 1;

			this.allowedvalues = new string[1] {null};
			// The entries "Checking" and "Saving" sit beside slot 2's "BankAccountType".
			this.typelist = new string[2] {"Checking","Saving"};

			// Only the first position is set, to "1", as in ProcessLegacy.
			this.allowedcharacters = new string[4] {"1",null,null,null};

			this.ibizpay = null;
		}
		
	}
    /// <summary>
    /// Unconfigured, with the default shape; localtypes -1.
    /// </summary>
    internal class TeleCheckTransferRequest : ibp41bb {
		/// <summary>Constructor for the TeleCheckTransferRequest class.</summary>
		public TeleCheckTransferRequest() {
			this.localtypes = -1;
			this.definition = ""; 
			this.requestproperties = new string[30] {"(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)"};
			this.responseproperties = new string[10] {"(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)"};
			this.idelements = new string[0] {};

			this.idindex = 0;

			this.allowedvalues = new string[1] {null};
			this.typelist = new string[1] {null};

			this.allowedcharacters = new string[4] {null,null,null,null};

			this.ibizpay = null;
		}
		
	}
    /// <summary>
    /// Unconfigured, with the default shape; every request and response slot holds "(null)".
    /// </summary>
    internal class WritecheckRequest : ibp41bb {
		/// <summary>Constructor for the WritecheckRequest class.</summary>
		public WritecheckRequest() {
			this.localtypes = -1;
			this.definition = ""; 
			this.requestproperties = new string[30] {"(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)"};
			this.responseproperties = new string[10] {"(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)"};
			this.idelements = new string[0] {};

			this.idindex = 0;

			this.allowedvalues = new string[1] {null};
			this.typelist = new string[1] {null};

			this.allowedcharacters = new string[4] {null,null,null,null};

			this.ibizpay = null;
		}
		
	}
    /// <summary>
    /// Configured entry: localtypes 40 with an HTTPS definition. It is the only configured class
    /// with an empty idelements and an idindex of 0.
    /// </summary>
    internal class ProcessLegacy : ibp41bb {
		/// <summary>Constructor for the ProcessLegacy class.</summary>
		public ProcessLegacy() {
			this.localtypes = 40;
			this.definition = "https://trans.merchantpartners.com/cgi-bin/process.cgi"; 
			// Slot 27 is "action", which lines up with "tran_type" and "pg_transaction_type"
			// elsewhere. Slot 28 is "historykeyid", which lines up with "orig_id" and
			// "pg_original_trace_number".
			this.requestproperties = new string[30] {"ckaba","ckacct","acctdata3","NULL","ckname","NULL","ci_dlnum","NULL","NULL","ci_ssnum","NULL","ci_billaddr1","ci_billcity","ci_billcountry","ci_email","NULL","ccname","ci_ipaddress","NULL","ci_phone","ci_billstate","ci_billzip","orderkeyid","acctid","subid","amount","ci_memo","action","historykeyid","NULL"};
			// The response names mix case ("result", "Status", "AuthNo"), so any lookup by name
			// has to match them exactly as written. Slot 9 is "Reason".
			this.responseproperties = new string[10] {"result","Status","authcode","AuthNo","historyid","orderid","NULL","rcode","NULL","Reason"};
			this.idelements = new string[0] {};

			this.idindex = 0;

			// Unlike the single-letter and numeric allowedvalues in other classes, these are two
			// longer text values.
			this.allowedvalues = new string[2] {"ns_quicksale_check","ns_credit"};
			// typelist has "1" and "2", consistent with slot 2 naming "acctdata3".
			this.typelist = new string[2] {"1","2"};

			this.allowedcharacters = new string[4] {"1",null,null,null};

			this.ibizpay = null;
		}
		
	}
    /// <summary>
    /// Unconfigured, with the default shape; definition is empty.
    /// </summary>
    internal class AACitizenshipRequest : ibp41bb {
		/// <summary>Constructor for the AACitizenshipRequest class.</summary>
		public AACitizenshipRequest() {
			this.localtypes = -1;
			this.definition = ""; 
			this.requestproperties = new string[30] {"(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)"};
			this.responseproperties = new string[10] {"(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)"};
			this.idelements = new string[0] {};

			this.idindex = 0;

			this.allowedvalues = new string[1] {null};
			this.typelist = new string[1] {null};

			this.allowedcharacters = new string[4] {null,null,null,null};

			this.ibizpay = null;
		}
		
	}
    /// <summary>
    /// Unconfigured, with the default shape; allowedcharacters holds four nulls.
    /// </summary>
    internal class AACitizenshipStatusRequest : ibp41bb {
		/// <summary>Constructor for the AACitizenshipStatusRequest class.</summary>
		public AACitizenshipStatusRequest() {
			this.localtypes = -1;
			this.definition = ""; 
			this.requestproperties = new string[30] {"(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)"};
			this.responseproperties = new string[10] {"(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)"};
			this.idelements = new string[0] {};

			this.idindex = 0;

			this.allowedvalues = new string[1] {null};
			this.typelist = new string[1] {null};

			this.allowedcharacters = new string[4] {null,null,null,null};

			this.ibizpay = null;
		}
		
	}
    /// <summary>
    /// Unconfigured, with the default shape; responseproperties holds ten "(null)" entries.
    /// </summary>
    internal class AccessPayRequest : ibp41bb {
		/// <summary>Constructor for the AccessPayRequest class.</summary>
		public AccessPayRequest() {
			this.localtypes = -1;
			this.definition = ""; 
			this.requestproperties = new string[30] {"(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)"};
			this.responseproperties = new string[10] {"(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)","(null)"};
			this.idelements = new string[0] {};

			this.idindex = 0;

			this.allowedvalues = new string[1] {null};
			this.typelist = new string[1] {null};

			this.allowedcharacters = new string[4] {null,null,null,null};

			this.ibizpay = null;
		}
		
	}
    /// <summary>
    /// Configured entry with localtypes 44. Every other field is the same as PGCheckingRequest, so
    /// localtypes is the only value that tells the two apart.
    /// </summary>
    internal class PGAuthCheckingRequest : ibp41bb {
		/// <summary>Constructor for the PGAuthCheckingRequest class.</summary>
		public PGAuthCheckingRequest() {
			this.localtypes = 44;
			this.definition = "https://www.paymentsgateway.net/cgi-bin/postauth.pl"; 
			// Slots 16 and 18 hold the first and last name fields, and slot 24 is "pg_password".
			// This table is repeated word for word in PGCheckingRequest, so an edit here must be
			// made there too or the two classes will drift.
			this.requestproperties = new string[30] {"ecom_payment_check_trn","ecom_payment_check_account","ecom_payment_check_account_type","NULL","NULL","ecom_payment_check_checkno","pg_billto_dl_number","pg_billto_dl_state","pg_billto_date_of_birth","pg_billto_ssn","NULL","ecom_billto_postal_street_line1","ecom_billto_postal_city","ecom_billto_postal_countrycode","ecom_billto_online_email","NULL","ecom_billto_postal_name_first","pg_consumer_id","ecom_billto_postal_name_last","ecom_billto_telecom_phone_number","ecom_billto_postal_stateprov","ecom_billto_postal_postalcode","ecom_consumerorderid","pg_merchant_id","pg_password","pg_total_amount","pg_merchant_data_1","pg_transaction_type","pg_original_trace_number","NULL"};
			this.responseproperties = new string[10] {"pg_response_type","pg_response_description","pg_authorization_code","pg_avs_result","pg_trace_number","ecom_consumerorderid","NULL","pg_response_code","NULL","NULL"};
			// The two entries are "pg_avs_method" and "000000". With idindex 1, the selected
			// element is "000000".
			this.idelements = new string[2] {"pg_avs_method","000000"};

			this.idindex = 1;

			// The values "20" and "23" are the same in both PG classes.
			this.allowedvalues = new string[2] {"20","23"};
			// "C" and "S" sit beside slot 2's "ecom_payment_check_account_type".
			this.typelist = new string[2] {"C","S"};

			// Only the first position is set, here to "A" rather than the "1" used elsewhere.
			this.allowedcharacters = new string[4] {"A",null,null,null};

			this.ibizpay = null;
		}
		
	}
    /// <summary>
    /// Configured entry with localtypes 45. Apart from that number, it is an exact copy of
    /// PGAuthCheckingRequest, including its endpoint.
    /// </summary>
    internal class PGCheckingRequest : ibp41bb {
		/// <summary>Constructor for the PGCheckingRequest class.</summary>
		public PGCheckingRequest() {
			this.localtypes = 45;
			this.definition = "https://www.paymentsgateway.net/cgi-bin/postauth.pl"; 
			// Must stay identical to the PGAuthCheckingRequest table unless the two classes are
			// meant to map fields differently.
			this.requestproperties = new string[30] {"ecom_payment_check_trn","ecom_payment_check_account","ecom_payment_check_account_type","NULL","NULL","ecom_payment_check_checkno","pg_billto_dl_number","pg_billto_dl_state","pg_billto_date_of_birth","pg_billto_ssn","NULL","ecom_billto_postal_street_line1","ecom_billto_postal_city","ecom_billto_postal_countrycode","ecom_billto_online_email","NULL","ecom_billto_postal_name_first","pg_consumer_id","ecom_billto_postal_name_last","ecom_billto_telecom_phone_number","ecom_billto_postal_stateprov","ecom_billto_postal_postalcode","ecom_consumerorderid","pg_merchant_id","pg_password","pg_total_amount","pg_merchant_data_1","pg_transaction_type","pg_original_trace_number","NULL"};
			// Response slot 5 names "ecom_consumerorderid", the same name used by request slot 22.
			this.responseproperties = new string[10] {"pg_response_type","pg_response_description","pg_authorization_code","pg_avs_result","pg_trace_number","ecom_consumerorderid","NULL","pg_response_code","NULL","NULL"};
			this.idelements = new string[2] {"pg_avs_method","000000"};

			this.idindex = 1;

			this.allowedvalues = new string[2] {"20","23"};
			this.typelist = new string[2] {"C","S"};

			this.allowedcharacters = new string[4] {"A",null,null,null};

			this.ibizpay = null;
		}
		
	}
}
