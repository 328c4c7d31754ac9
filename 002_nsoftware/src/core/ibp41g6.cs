/*
 * Defines one configuration class per payment gateway. Each class derives from GatewayBase and
 * does all its work in a parameterless constructor that fills the inherited tables; none adds
 * methods or state of its own. The tables are positional, so an index means the same thing across
 * gateways: slot 2 of RequestFields holds the card-number field name wherever it is filled, and
 * slot 0 of TransactionTypes holds the sale-style code. Entries keep the literal text "NULL", the
 * empty string and C# null apart, and editing must preserve which of the three sits in each slot.
 */
using GatewayBase = nsoftware.core.ibp41kt;
namespace nsoftware.core {
	class GoEMerchantGateway : GatewayBase {
		/// <summary>
		/// Each constructor here sets a distinct GatewayId, running from 48 to 60 in this file.
		/// </summary>
		public GoEMerchantGateway() {
        // initialize field values for this gateway
        // general
			this.GatewayId = 48;
			this.Url = "https://secure.goemerchant.com/secure/gateway/xmlgateway.aspx";
			// All 28 slots are empty except indexes 23 and 27, which hold "NULL". The array keeps
			// the same 28-entry length as every other gateway's RequestFields so that positions
			// stay aligned.
			this.RequestFields = new string [] {"", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "NULL", "", "", "", "NULL"};  
			// Ten slots, as in every gateway here. This one uses plain names, where others put
			// path expressions starting with "/" or numeric strings in the same slots.
			this.ResponseFields = new string [] {"status", "auth_response", "auth_code", "avs_code", "reference_number", "order_id", "cvv2_code", "NULL", "NULL", "error"};
			this.ExtraFields = new string [] {  };
			this.ExtraFieldCount = 0;
			// Seven slots in a fixed order: sale, auth, settle, credit and void at indexes 0 to 4,
			// with the last two set to "NULL".
			this.TransactionTypes = new string [] {"sale", "auth", "settle", "credit", "void", "NULL", "NULL"};
			// Eighteen slots with brand names at indexes 1 to 4. The final entry is the text
			// "(null)", which is kept distinct from "NULL"; the 18-slot tables for other gateways
			// here end the same way.
			this.CardTypes = new string [] {"NULL", "Visa", "MasterCard", "Amex", "Discover", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "(null)"};
			// Four slots, of which only the first is used. Unused slots are C# null rather than
			// the text "NULL".
			this.ApprovalCodes = new string [] {"1", null, null, null};
			this.CvvIndicators = null;
			this.TestModeValues = null;

		}
	}

	class LogicCommerceGateway : GatewayBase {
		public LogicCommerceGateway() {
        // initialize field values for this gateway
        // general
        // logiccommmerce
			this.GatewayId = 49;
			this.Url = "https://secure.logiccommerce.com/services/webservice/1_1/payment.asmx/Process";
			// The slot order matches the shared layout: month at 0, year at 1, card number at 2
			// and CVV at 3.
			this.RequestFields = new string [] {"ExpiryMM", "ExpiryYY", "CardNumber", "CVV", "Address", "City", "Country", "Email", "NULL", "Firstname", "CustomerNumber", "Surname", "Phone", "State", "Zip", "InvoiceNumber", "MerchantId", "NULL", "Amount", "NULL", "TransactionType", "NULL", "NULL", "NULL", "CardName", "NULL", "EterminalID", "NULL"};  
			this.ResponseFields = new string [] {"/TransactionDetails/Status", "/TransactionDetails/Response", "/TransactionDetails/AuthCode", "/TransactionDetails/AVSDATA", "/TransactionDetails/EterminalID", "/TransactionDetails/InvoiceNumber", "NULL", "/TransactionDetails/ResponseCode", "/TransactionDetails/Error", "NULL"};
			// Holds flat name/value pairs: CurrencyType=USD, AVSON=True and Address2 with an empty
			// value.
			this.ExtraFields = new string [] {"CurrencyType", "USD", "AVSON", "True", "Address2", ""};
			// Equals half the ExtraFields length (6 entries / 2 = 3). Every constructor here keeps
			// this count in step with its pairs.
			this.ExtraFieldCount = 3;
			this.TransactionTypes = new string [] {"C", "A", "S", "R", "NULL", "NULL", "NULL"};
			// A one-element array whose only entry is C# null, unlike the 18-slot brand tables.
			this.CardTypes = new string [1];
			this.ApprovalCodes = new string [] {"APPROVED", null, null, null};
			this.CvvIndicators = null;
			this.TestModeValues = null;

		}
	}

	class TransFirstGateway : GatewayBase {
		public TransFirstGateway() {
        // initialize field values for this gateway
        // general
        // transfirst
			this.GatewayId = 50; // transfirst
			this.Url = @"https://epaysecure.transfirst.com/eLink/authpd.asp";
			// Slot 0 carries a single combined expiry field while slot 1 is "NULL"; several other
			// gateways below use the same pattern. "ReferenceNum" fills both slot 22 and slot 26.
			this.RequestFields = new string [] {"ExpirationDate", "NULL", "CardAccountNum", "CVV2", "CardHolderAddress", "CardHolderCity", "CardHolderCountry", "CardHolderEmail", "NULL", "NULL", "CustomerNum", "NULL", "CardHolderPhone", "CardHolderState", "CardHolderZip", "OrderNum", "ePayAccountNum", "Password", "TransactionAmount", "Misc1", "TransactionCode", "NULL", "ReferenceNum", "NULL", "CardHolderName", "NULL", "ReferenceNum", "TestTransaction"};  
			// Numeric strings instead of names, with "-1" in slots 1 and 9.
			this.ResponseFields = new string [] {"10", "-1", "14", "21", "13", "12", "23", "0", "26", "-1"};
			this.ExtraFields = new string [] {"eCommerce", "Y"};
			this.ExtraFieldCount = 1;
			this.TransactionTypes = new string [] {"32", "30", "40", "20", "61", "NULL", "NULL"};
			this.CardTypes = new string [1];
			// Two accepted codes, "00" and "85", fill the first two of the four slots.
			this.ApprovalCodes = new string [] {"00", "85", null, null};
			this.CvvIndicators = null;
			// Two entries with the first left empty; the matching request field sits at
			// RequestFields slot 27.
			this.TestModeValues = new string [] {"", "Y"};
		}
	}

	class LinkPointGateway2 : GatewayBase {
		public LinkPointGateway2() {
        // initialize field values for this gateway
        // LinkPoint
			this.GatewayId = 51; // LinkPoint
			// Unlike the other gateways, this is a host and port with no scheme.
			this.Url = "secure.linkpt.net:1129";
			// Every slot holds "filler" except index 21, so the positional length of 28 is kept.
			this.RequestFields = new string [] {"filler", "filler", "filler", "filler", "filler", "filler", "filler", "filler", "filler", "filler", "filler", "filler", "filler", "filler", "filler", "filler", "filler", "filler", "filler", "filler", "filler", "NULL", "filler", "filler", "filler", "filler", "filler", "filler"};  
			this.ResponseFields = new string [] {"r_approved", "r_error", "r_message", "r_avs", "r_ref", "r_ordernum", "r_avs", "r_score", "NULL", "r_error" };
			this.ExtraFields = new string [] {  };
			this.ExtraFieldCount = 0;
			// "POSTAUTH" appears at both slot 2 and slot 5.
			this.TransactionTypes = new string [] {"SALE", "PREAUTH", "POSTAUTH", "CREDIT", "VOID", "POSTAUTH", "NULL"};		
			this.CardTypes = new string [1];
			this.ApprovalCodes = new string [] {"APPROVED", null, null, null};
			// This is the only gateway here that supplies CvvIndicators. It has four entries, the
			// first of them empty.
			this.CvvIndicators = new string [] {"", "provided", "illegible", "not_present"};
			this.TestModeValues = new string [] {"", "GOOD"};
		}
	}

	class PsiGateXmlGateway : GatewayBase {
		public PsiGateXmlGateway() {
        // initialize field values for this gateway
        // general
        // psigate
			this.GatewayId = 52; // PSIGate
			this.Url = "https://secure.psigate.com:7934/Messenger/XMLMessenger";
			// All 28 request slots are empty strings, with no "NULL" markers.
			this.RequestFields = new string [] {"", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", ""};  
			this.ResponseFields = new string [] {"/Result/Approved", "/Result/ErrMsg", "/Result/CardAuthNumber", "/Result/AVSResult", "/Result/TransRefNumber", "/Result/OrderID", "/Result/CardIDResult", "/Result/ReturnCode", "NULL", "/Result/ErrMsg" };
			this.ExtraFields = new string [] {  };
			this.ExtraFieldCount = 0;
			// The codes do not follow slot order: "9" sits at slot 4 and "4" at slot 5.
			this.TransactionTypes = new string [] {"0", "1", "2", "3", "9", "4", "NULL"};  
			// Eighteen empty entries, ending in "(null)" like the other full-length brand tables.
			this.CardTypes = new string [] {"", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "(null)"};
			this.ApprovalCodes = new string [] {"APPROVED", null, null, null};
			this.CvvIndicators = null;
			this.TestModeValues = new string [] {"", "A"};
		}
	}

	class ITransactGateway : GatewayBase {
		public ITransactGateway() {
        // initialize field values for this gateway
        // general
        // itransact
			this.GatewayId = 53; // iTransact
			this.Url = "https://secure.paymentclearing.com/cgi-bin/rc/ord.cgi";
			this.RequestFields = new string [] {"ccmo", "ccyr", "ccnum", "cvv2_number", "address", "city", "country", "email", "NULL", "first_name", "cust_id", "last_name", "phone", "state", "zip", "NULL", "vendor_id", "NULL", "1_cost", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL"};
			this.ResponseFields = new string [] {"NULL", "err", "authcode", "avs_response", "xid", "NULL", "cvv2_response", "NULL", "NULL", "NULL" };
			// Twenty entries form ten pairs. The name "lookup" appears four times with different
			// values, so the pairs act as an ordered list rather than a map with unique names.
			this.ExtraFields = new string [] {"home_page", "http://www.itransact.com", "ret_addr", "https://secure.itransact.com/cgi-bin/mas/nvpairs.cgi", "ret_mode", "post", "post_back_on_error", "1", "1_qty", "1", "lookup", "xid", "lookup", "authcode", "lookup", "avs_response", "lookup", "cvv2_response", "1_desc", "Total"};
			// 20 entries / 2 = 10 pairs.
			this.ExtraFieldCount = 10;
			// Only slots 0 and 1 are filled, both with empty strings; slots 2 to 6 are "NULL".
			this.TransactionTypes = new string [] {"", "", "NULL", "NULL", "NULL", "NULL", "NULL"};
			this.ApprovalCodes = new string [] {"0", null, null, null};
			this.CardTypes = new string [1];
			this.CvvIndicators = null;
			this.TestModeValues = null;
		}
	}

	class WorldPayGateway: GatewayBase {
		public WorldPayGateway() {
        // initialize field values for this gateway
        // general
        // Worldpay
			this.GatewayId = 54; // WorldPay
			this.Url = "https://select.worldpay.com/wcc/itransaction";
			this.RequestFields = new string [] {"cardExpMonth", "cardExpYear", "cardNo", "cardCVV", "address", "NULL", "country", "email", "fax", "NULL", "NULL", "NULL", "tel", "NULL", "postcode", "cartId", "instId", "authPW", "amount", "desc", "authMode", "NULL", "NULL", "NULL", "cardName", "NULL", "NULL", "testMode"};  
			// The numbers line up with zero-based positions in the comma-separated literalResult
			// template in ExtraFields. For example, "0" selects rawAuthCode, "2" the third item
			// rawAuthMessage, "1" transId and "4" cartId, while "-1" fills the unmapped slots.
			this.ResponseFields = new string [] {"0", "2", "-1", "3", "1", "4", "-1", "-1", "-1", "-1"};
			// The second value is one template string whose commas separate six display items; the
			// template counts as a single pair value.
			this.ExtraFields = new string [] {"currency", "USD", "literalResult",   "<wpdisplay item=rawAuthCode>,<wpdisplay item=transId default='-1'>,<wpdisplay item=rawAuthMessage>,<wpdisplay item=AVS>,<wpdisplay item=cartId>,<wpdisplay item=countryMatch>"};
			// Four entries make two pairs.
			this.ExtraFieldCount = 2;
			this.TransactionTypes = new string [] {"A", "E", "NULL", "NULL", "NULL", "NULL", "NULL"};
			this.ApprovalCodes = new string [] {"A", null, null, null};
			this.CardTypes = new string [1];
			this.CvvIndicators = null;
			// The second entry is the value that goes with the testMode field at RequestFields
			// slot 27.
			this.TestModeValues = new string [] {"", "100"};
		}
	}

	class PowerPayGateway : GatewayBase {
		public PowerPayGateway() {
        // initialize field values for this gateway
        // general
        // PowerPay
			this.GatewayId = 55; // PowerPay
			this.Url = "https://webservices.primerchants.com/creditcard.asmx/CreditCardSale?";
			this.RequestFields = new string [] {"Expiration", "NULL", "CardNumber", "CVV2", "Address", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "ZipCode", "RefID", "MerchantID", "RegKey", "Amount", "PaymentDesc", "NULL", "NULL", "NULL", "NULL", "CardHolderName", "VoiceAuthCode", "TransID", "NULL"};
			this.ResponseFields = new string [] {"/Status", "/Message", "/AuthCode", "/AVSCode", "/TransID", "/RefID", "/CVV2Code", "NULL", "NULL", "NULL"};
			this.ExtraFields = new string [] {"TrackData", ""};
			this.ExtraFieldCount = 1;
        // These slots hold full endpoint URLs instead of short codes. Slot 0 is identical to Url,
        // and the credit, void and slot-5 operations each name a different endpoint.
        this.TransactionTypes = new string[] { "https://webservices.primerchants.com/creditcard.asmx/CreditCardSale?", "NULL", "NULL", "https://webservices.primerchants.com/creditcard.asmx/CreditCardCredit?", "https://webservices.primerchants.com/creditcard.asmx/VoidCreditCardSale?", "https://webservices.primerchants.com/creditcard.asmx/CreditCardVoiceAuthorization?", "NULL" };
			// Two accepted status strings fill the first two slots.
			this.ApprovalCodes = new string [] {"Authorized", "Voided", null, null};
			this.CardTypes = new string [1];
			this.CvvIndicators = null;
			this.TestModeValues = null;
		}
	}

	class PayGeaGateway : GatewayBase {
		public PayGeaGateway() {
        // initialize field values for this gateway
        // general
        // PayGea
			this.GatewayId = 56; // PayGea
			this.Url = "https://secure.paygea.com/secure/";
			this.RequestFields = new string [] {"sps_cardmonth", "sps_cardyear", "sps_cardnumber", "sps_cardcvv", "sps_street", "sps_city", "sps_country", "sps_email", "NULL", "sps_firstname", "sps_customerid", "sps_lastname", "sps_phone", "sps_state", "sps_zip", "sps_orderid", "sps_merchant", "NULL", "sps_amount", "NULL", "NULL", "NULL", "NULL", "NULL", "sps_cardname", "NULL", "sps_transactionid", "NULL"};
			// Response slots mix path expressions, empty strings and "NULL", and these values are
			// not interchangeable.
			this.ResponseFields = new string [] {"NULL", "/message", "", "", "/transaction", "", "", "", "/failure/error/code", "/failure/error/message"};
			this.ExtraFields = new string [] {};
			this.ExtraFieldCount = 0;
			this.TransactionTypes = new string [] {"spsprocess", "spsauthorize", "spssettle", "spsrefund", "NULL", "NULL", "NULL"};
			this.ApprovalCodes = new string [] {"success", null, null, null};
			this.CardTypes = new string [1];
			this.CvvIndicators = null;
			this.TestModeValues = null;
		}
	}
	class SecureNetGateway : GatewayBase {
		public SecureNetGateway() {
			this.GatewayId = 57; // SecureNet
			this.Url = "https://gateway.securenet.com/payment.scrnt";
			this.RequestFields = new string [] {"s_exp_date", "NULL", "s_card_num", "s_card_code", "s_address", "s_city", "s_country", "s_email", "NULL", "s_first_name", "s_customer_id", "s_last_name", "s_phone", "s_state", "s_zip", "s_orderid", "s_securenetid", "s_securekey", "s_amount", "s_invoice_description", "s_type", "NULL", "NULL", "NULL", "NULL", "s_auth_code", "s_trans_id", "s_test"}; 
			// Numeric strings again; "3" is used for both slot 1 and slot 8.
			this.ResponseFields = new string[] { "0", "3", "4", "5", "8", "12", "6", "1", "3", "-1" };
			this.ExtraFields = new string[] { "s_method", "CC", "s_Industry_Specific_indicator", "P" };
			// Four entries make two pairs.
			this.ExtraFieldCount = 2;
			this.TransactionTypes = new string [] {"AUTH_CAPTURE", "AUTH_ONLY", "PRIOR_AUTH_CAPTURE", "CREDIT,", "VOID,", "CAPTURE_ONLY", "NULL"};
			this.ApprovalCodes = new string [] { "1", null, null, null };
			this.CardTypes = new string [1];
			this.CvvIndicators = null;
			this.TestModeValues = new string [] { "", "TRUE" };
		}
	}
	class PayJunctionGateway : GatewayBase {
		public PayJunctionGateway() {
			this.GatewayId = 58; //PayJunction
			this.Url = "https://payjunction.com/quick_link";
			this.RequestFields = new string [] {"dc_expiration_month", "dc_expiration_year", "dc_number", "dc_verification_number", "dc_address", "dc_city", "dc_country", "NULL", "NULL", "dc_first_name", "NULL", "dc_last_name", "NULL", "dc_state", "dc_zipcode", "NULL", "dc_logon", "dc_password", "dc_transaction_amount", "dc_notes", "dc_transaction_type", "NULL", "NULL", "NULL", "dc_name", "NULL", "dc_transaction_id", "NULL"};
			this.ResponseFields = new string [] {"dc_response_code", "dc_response_message", "dc_approval_code", "dc_card_state", "dc_transaction_id", "dc_invoice_number", "NULL", "NULL", "NULL", "NULL"};
			this.ExtraFields = new string [] { "dc_version", "1.2" };
			this.ExtraFieldCount = 1;
			// "UPDATE" is reused for slot 2 (settle) and slot 4 (void), so those two operations
			// send the same type code, and other fields must tell them apart.
			this.TransactionTypes = new string [] {"AUTHORIZATION_CAPTURE", "AUTHORIZATION", "UPDATE", "CREDIT", "UPDATE", "NULL", "NULL"};
			// Same two accepted codes as the earlier gateway that uses "00" and "85".
			this.ApprovalCodes = new string [] {"00", "85", null, null};
			this.CardTypes = new string [1]; 
			this.CvvIndicators = null;
			this.TestModeValues = null;
		}
	}
	class SecPayGateway : GatewayBase {
		public SecPayGateway() {
          this.GatewayId = 59; // SecPay
			this.Url = "https://www.secpay.com/java-bin/XMLValCard";
			// The card-type field name sits at slot 21, a slot most other gateways leave as
			// "NULL".
			this.RequestFields = new string [] {"expiry", "NULL", "card_no", "cv2", "addr_1", "city", "country", "email", "NULL", "NULL", "NULL", "name", "tel", "state", "post_code", "NULL", "merchant", "password", "amount", "NULL", "NULL", "card_type", "trans_id", "NULL", "customer", "auth_code", "NULL", "NULL"};
			this.ResponseFields = new string[] { "/XMLResponse/code", "/XMLResponse/message", "/XMLResponse/auth_code", "/XMLResponse/cv2avs", "/XMLResponse/trans_id", "NULL", "NULL", "/XMLResponse/resp_code", "NULL", "NULL" };
			this.ExtraFields = new string [] {"dups", "true"};
          this.ExtraFieldCount = 1;
			// Only slot 0 is set, and its text matches the last segment of Url; every other
			// operation is "NULL".
			this.TransactionTypes = new string [] {"XMLValCard", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL"};
			// The brand names use positions beyond the first four, such as index 16. Unused
			// positions hold "NULL", and the table ends with "(null)".
			this.CardTypes = new string [] {"NULL", "Visa", "Master Card", "American Express", "NULL", "Diners Card", "JCB", "NULL", "NULL", "Solo", "Switch", "Maestro", "NULL", "NULL", "NULL", "NULL", "UK Maestro", "(null)"};
			this.ApprovalCodes = new string [] {"A", null, null, null};
			this.CvvIndicators = null;
			this.TestModeValues = null;
		}
	}

	class PaymentExpressGateway : GatewayBase {
		public PaymentExpressGateway() {
        // initialize field values for this gateway
        // general
        // PaymentExpress
			this.GatewayId = 60; // PaymentExpress
			this.Url = "https://www.paymentexpress.com/pxpost.aspx";
			this.RequestFields = new string [] {"DateExpiry", "NULL", "CardNumber", "Cvc2", "AvsStreetAddress", "NULL", "NULL", "ReceiptEmail", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "AvsPostCode", "NULL", "PostUsername", "PostPassword", "Amount", "MerchantReference", "TxnType", "NULL", "TxnId", "NULL", "CardHolderName", "NULL", "DpsTxnRef", "TestMode"};
			this.ResponseFields = new string [] {"/Txn/Success", "/Txn/HelpText", "/Txn/Transaction/AuthCode", "NULL", "/Txn/DpsTxnRef", "/Txn/TxnRef", "/Txn/Transaction/Cvc2", "/Txn/ReCo", "NULL", "NULL" };
			this.ExtraFields = new string [] {"InputCurrency", "USD", "EnableAvsData", "Yes"};
          // Four entries make two pairs: currency and AVS enablement.
          this.ExtraFieldCount = 2;
			// This is the only gateway here that fills the seventh slot, with "Validate".
			this.TransactionTypes = new string [] {"Purchase", "Auth", "Complete", "Refund", "NULL", "NULL", "Validate"};
			this.CardTypes = new string [1];
			this.ApprovalCodes = new string [] {"1", null, null, null};
			this.CvvIndicators = null;
			// The second entry is the value that pairs with the TestMode field at RequestFields
			// slot 27.
			this.TestModeValues = new string [] {"", "1"};
		}
	}
}
