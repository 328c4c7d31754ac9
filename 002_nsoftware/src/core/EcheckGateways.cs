/*
 * Supplies fixed gateway settings as subclasses of GatewayConfig (aliased GatewayDefinition), each
 * constructor doing nothing but overwriting inherited fields with constant tables. Seven classes
 * carry real settings, with _index values 15 to 18, 21, 23 and 25, and eight placeholders use
 * index -1 to fill the numbers in between. The tables are positional, so a slot means the same
 * thing in every class. In each populated class, _requiredFields has 30 entries and _fields has
 * 10, and slot 1 of _requiredFields holds a routing-number parameter name while slot 26 holds an
 * amount name. Instances share no state and the constructors need no call order.
 */
using GatewayDefinition = nsoftware.core.GatewayConfig;
using nsoftware.IBizPay;

namespace nsoftware.core { 
	#pragma warning disable 0183, 0219, 1591
///  <summary>
///  The item class for pre-defined _Gateways.
///  </summary>
class EmptyGateway14 : GatewayDefinition {
  /// <summary>Creates a new EmptyGateway14 instance.</summary>
  public EmptyGateway14() : base() {
    // Index -1 marks this class as a placeholder rather than a real gateway, filling number 14 in
    // the sequence.
    _index = -1;
    _name = "";
    // The filler here is the literal string "(null)", not a null reference and not the "NULL"
    // string that populated classes use, so code that tests for either of those will not match it.
    _requiredFields = new string[] {"(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", };
    _fields = new string[] {"(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", };
    // An empty array with a count of zero keeps the pair-count rule that every class in this file
    // follows: _extraFieldCount equals half the length of _extraFields.
    _extraFields = new string[] {};
    _extraFieldCount = 0;
    // new string[1] gives a one-element array whose only entry is a null reference; populated
    // classes use two-element arrays here instead.
    _types = new string[1];
    _actions = new string[1];
    // Four null entries keep the same length of four that every class in this file gives
    // _reportFields.
    _reportFields = new string[4];
    // A null reference here, unlike the populated classes whose test slot is named, where a
    // two-entry array is set.
    _testModeValues = null;
  }
}
///  <summary>
///  The item class for pre-defined _Gateways.
///  </summary>
class PlanetPaymentECheckGateway : GatewayDefinition {
  /// <summary>Creates a new PlanetPaymentECheckGateway instance.</summary>
  public PlanetPaymentECheckGateway() : base() {
    // This class and the three that follow (indexes 16 to 18) assign identical tables and differ
    // only in _index and _name, so a change to the shared parameter layout must be repeated in all
    // four.
    _index = 15;
    _name = "https://secure.planetpayment.com/gateway/transact.dll";
    // The 30 request parameter names go by position. For example, slot 26 (1-based) is x_Amount
    // and slot 30 is x_test_request, matching the amount and test slots of the other gateways.
    // x_Customer_Tax_ID fills both slot 10 and slot 11, and the "NULL" string fills slot 6.
    _requiredFields = new string[] {"x_Bank_ABA_Code", "x_Bank_Acct_Num", "x_Bank_Acct_Type", "x_Bank_Name", "x_Bank_Acct_Name", "NULL", "x_Drivers_License_Num", "x_Drivers_License_State", "x_Drivers_License_DOB", "x_Customer_Tax_ID", "x_Customer_Tax_ID", "x_Address", "x_City", "x_Country", "x_Email", "x_Fax", "x_First_Name", "x_Cust_ID", "x_Last_Name", "x_Phone", "x_State", "x_Zip", "x_Invoice_Num", "x_Login", "x_Password", "x_Amount", "x_Description", "x_Type", "x_Trans_ID", "x_test_request", };
    // The response entries are numeric strings rather than names, in contrast to the path-like and
    // named entries used by the gateways at indexes 21, 23 and 25.
    _fields = new string[] {"0", "3", "4", "5", "6", "7", "38", "2", "-1", "-1", };
    // A flat list of name/value pairs, read two entries at a time. Here 16 strings give 8 pairs,
    // for example x_Method with the value ECHECK. The last value is a single double-quote
    // character, written with the \" escape.
    _extraFields = new string[] {"x_Version", "3.1", "x_ADC_Delim_Data", "TRUE", "x_ADC_Delim_Character", ",", "x_ADC_Relay_Response", "FALSE", "x_ADC_URL", "FALSE", "x_Email_Customer", "FALSE", "x_Method", "ECHECK", "x_Encap_Char", "\""};
    // Must stay equal to the number of pairs in _extraFields, that is 16 / 2 = 8; adding a pair
    // without raising this count would leave the count out of step with the array.
    _extraFieldCount = 8;
    // The two transaction-type values for this gateway, in a fixed order of sale first and refund
    // second. Index 23 uses the same order (DD, DC), and so does index 25 (sale, credit).
    _types = new string[] {"AUTH_CAPTURE", "CREDIT"};
    // Account-type values in a fixed order of checking then savings; index 21 keeps that order
    // with Checking/Saving and index 23 with PC/PS.
    _actions = new string[] {"CHECKING", "SAVINGS"};
    // Only the first of the four slots is set, to "1"; the other three are null references.
    _reportFields = new string[] {"1", null, null, null};
    // Two values in the order off then on, for the parameter named in slot 30 of _requiredFields.
    // In the populated classes this array is non-null exactly where slot 30 holds a name rather
    // than "NULL".
    _testModeValues = new string[] {"FALSE", "TRUE"};
  }
}
///  <summary>
///  The item class for pre-defined _Gateways.
///  </summary>
class MerchantCommerceECheckGateway : GatewayDefinition {
  /// <summary>Creates a new MerchantCommerceECheckGateway instance.</summary>
  public MerchantCommerceECheckGateway() : base() {
    // Same tables as the index-15 class; only _index and _name differ.
    _index = 16;
    _name = "https://secure.merchantcommerce.net/gateway/transact.dll";
    _requiredFields = new string[] {"x_Bank_ABA_Code", "x_Bank_Acct_Num", "x_Bank_Acct_Type", "x_Bank_Name", "x_Bank_Acct_Name", "NULL", "x_Drivers_License_Num", "x_Drivers_License_State", "x_Drivers_License_DOB", "x_Customer_Tax_ID", "x_Customer_Tax_ID", "x_Address", "x_City", "x_Country", "x_Email", "x_Fax", "x_First_Name", "x_Cust_ID", "x_Last_Name", "x_Phone", "x_State", "x_Zip", "x_Invoice_Num", "x_Login", "x_Password", "x_Amount", "x_Description", "x_Type", "x_Trans_ID", "x_test_request", };
    _fields = new string[] {"0", "3", "4", "5", "6", "7", "38", "2", "-1", "-1", };
    _extraFields = new string[] {"x_Version", "3.1", "x_ADC_Delim_Data", "TRUE", "x_ADC_Delim_Character", ",", "x_ADC_Relay_Response", "FALSE", "x_ADC_URL", "FALSE", "x_Email_Customer", "FALSE", "x_Method", "ECHECK", "x_Encap_Char", "\""};
    _extraFieldCount = 8;
    _types = new string[] {"AUTH_CAPTURE", "CREDIT"};
    _actions = new string[] {"CHECKING", "SAVINGS"};
    _reportFields = new string[] {"1", null, null, null};
    _testModeValues = new string[] {"FALSE", "TRUE"};
  }
}
///  <summary>
///  The item class for pre-defined _Gateways.
///  </summary>
class RTWareECheckGateway : GatewayDefinition {
  /// <summary>Creates a new RTWareECheckGateway instance.</summary>
  public RTWareECheckGateway() : base() {
    // Same tables as the index-15 class; only _index and _name differ.
    _index = 17;
    _name = "https://secure.rtware.net/gateway/transact.dll";
    _requiredFields = new string[] {"x_Bank_ABA_Code", "x_Bank_Acct_Num", "x_Bank_Acct_Type", "x_Bank_Name", "x_Bank_Acct_Name", "NULL", "x_Drivers_License_Num", "x_Drivers_License_State", "x_Drivers_License_DOB", "x_Customer_Tax_ID", "x_Customer_Tax_ID", "x_Address", "x_City", "x_Country", "x_Email", "x_Fax", "x_First_Name", "x_Cust_ID", "x_Last_Name", "x_Phone", "x_State", "x_Zip", "x_Invoice_Num", "x_Login", "x_Password", "x_Amount", "x_Description", "x_Type", "x_Trans_ID", "x_test_request", };
    _fields = new string[] {"0", "3", "4", "5", "6", "7", "38", "2", "-1", "-1", };
    _extraFields = new string[] {"x_Version", "3.1", "x_ADC_Delim_Data", "TRUE", "x_ADC_Delim_Character", ",", "x_ADC_Relay_Response", "FALSE", "x_ADC_URL", "FALSE", "x_Email_Customer", "FALSE", "x_Method", "ECHECK", "x_Encap_Char", "\""};
    _extraFieldCount = 8;
    _types = new string[] {"AUTH_CAPTURE", "CREDIT"};
    _actions = new string[] {"CHECKING", "SAVINGS"};
    _reportFields = new string[] {"1", null, null, null};
    _testModeValues = new string[] {"FALSE", "TRUE"};
  }
}
///  <summary>
///  The item class for pre-defined _Gateways.
///  </summary>
class QuickCommerceECheckGateway : GatewayDefinition {
  /// <summary>Creates a new QuickCommerceECheckGateway instance.</summary>
  public QuickCommerceECheckGateway() : base() {
    // Same tables as the index-15 class; only _index and _name differ, and this is the last of
    // that group of four.
    _index = 18;
    _name = "https://secure.quickcommerce.net/gateway/transact.dll";
    _requiredFields = new string[] {"x_Bank_ABA_Code", "x_Bank_Acct_Num", "x_Bank_Acct_Type", "x_Bank_Name", "x_Bank_Acct_Name", "NULL", "x_Drivers_License_Num", "x_Drivers_License_State", "x_Drivers_License_DOB", "x_Customer_Tax_ID", "x_Customer_Tax_ID", "x_Address", "x_City", "x_Country", "x_Email", "x_Fax", "x_First_Name", "x_Cust_ID", "x_Last_Name", "x_Phone", "x_State", "x_Zip", "x_Invoice_Num", "x_Login", "x_Password", "x_Amount", "x_Description", "x_Type", "x_Trans_ID", "x_test_request", };
    _fields = new string[] {"0", "3", "4", "5", "6", "7", "38", "2", "-1", "-1", };
    _extraFields = new string[] {"x_Version", "3.1", "x_ADC_Delim_Data", "TRUE", "x_ADC_Delim_Character", ",", "x_ADC_Relay_Response", "FALSE", "x_ADC_URL", "FALSE", "x_Email_Customer", "FALSE", "x_Method", "ECHECK", "x_Encap_Char", "\""};
    _extraFieldCount = 8;
    _types = new string[] {"AUTH_CAPTURE", "CREDIT"};
    _actions = new string[] {"CHECKING", "SAVINGS"};
    _reportFields = new string[] {"1", null, null, null};
    _testModeValues = new string[] {"FALSE", "TRUE"};
  }
}
///  <summary>
///  The item class for pre-defined _Gateways.
///  </summary>
class EmptyGateway19 : GatewayDefinition {
  /// <summary>Creates a new EmptyGateway19 instance.</summary>
  public EmptyGateway19() : base() {
    // Placeholder for number 19, built the same way as the index-14 placeholder.
    _index = -1;
    _name = "";
    _requiredFields = new string[] {"(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", };
    _fields = new string[] {"(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", };
    _extraFields = new string[] {};
    _extraFieldCount = 0;
    _types = new string[1];
    _actions = new string[1];
    _reportFields = new string[4];
    _testModeValues = null;
  }
}
///  <summary>
///  The item class for pre-defined _Gateways.
///  </summary>
class EmptyGateway20 : GatewayDefinition {
  /// <summary>Creates a new EmptyGateway20 instance.</summary>
  public EmptyGateway20() : base() {
    // Placeholder for number 20, built the same way as the index-14 placeholder.
    _index = -1;
    _name = "";
    _requiredFields = new string[] {"(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", };
    _fields = new string[] {"(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", };
    _extraFields = new string[] {};
    _extraFieldCount = 0;
    _types = new string[1];
    _actions = new string[1];
    _reportFields = new string[4];
    _testModeValues = null;
  }
}
///  <summary>
///  The item class for pre-defined _Gateways.
///  </summary>
class PriCheckVerifyGateway : GatewayDefinition {
  /// <summary>Creates a new PriCheckVerifyGateway instance.</summary>
  public PriCheckVerifyGateway() : base() {
    // Unlike the groups above, this gateway's endpoint is a web-service address, and its response
    // entries are path-like strings rather than numbers.
    _index = 21;
    _name = "https://webservices.primerchants.com/CheckVerifyWS/CheckVerifyWS.asmx";
    // Many slots hold the string "NULL", including slot 30, so this gateway has no test-mode
    // parameter, which fits the null _testModeValues below. Slot 6 names CheckNo, where the
    // index-15 group has "NULL".
    _requiredFields = new string[] {"TransRoute", "BankAccountNo", "BankAccountType", "NULL", "Name", "CheckNo", "DriveLicenseNo", "DriveLicenseState", "NULL", "NULL", "NULL", "Address", "City", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "PhoneNumber", "State", "ZipCode", "RefID", "MerchantID", "RegKey", "Amount", "DESCRIPTION", "NULL", "NULL", "NULL", };
    // Each response entry is a slash-separated path under /CheckStatus, so slot 1 is
    // /CheckStatus/Success and slot 10 is /CheckStatus/Message; the "NULL" strings fill slots 4
    // and 7 to 9.
    _fields = new string[] {"/CheckStatus/Success", "/CheckStatus/Status", "/CheckStatus/AuthCode", "NULL", "/CheckStatus/TransID", "/CheckStatus/RefID", "NULL", "NULL", "NULL", "/CheckStatus/Message", };
    // One name/value pair, two strings, which matches the count of 1 on the next line.
    _extraFields = new string[] {"CheckType", "Personal"};
    _extraFieldCount = 1;
    // A one-element array holding a null reference, so this gateway sets no type values, unlike
    // indexes 15 to 18, 23 and 25.
    _types = new string[1];
    // Mixed-case values Checking and Saving, in the same checking-then-savings order used
    // elsewhere.
    _actions = new string[] {"Checking", "Saving"};
    _reportFields = new string[] {"1", null, null, null};
    // Null because slot 30 of _requiredFields is "NULL" for this gateway.
    _testModeValues = null;
  }
}
///  <summary>
///  The item class for pre-defined _Gateways.
///  </summary>
class EmptyGateway22 : GatewayDefinition {
  /// <summary>Creates a new EmptyGateway22 instance.</summary>
  public EmptyGateway22() : base() {
    // Placeholder for number 22, built the same way as the index-14 placeholder.
    _index = -1;
    _name = "";
    _requiredFields = new string[] {"(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", };
    _fields = new string[] {"(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", };
    _extraFields = new string[] {};
    _extraFieldCount = 0;
    _types = new string[1];
    _actions = new string[1];
    _reportFields = new string[4];
    _testModeValues = null;
  }
}
///  <summary>
///  The item class for pre-defined _Gateways.
///  </summary>
class EchoECheckGateway : GatewayDefinition {
  /// <summary>Creates a new EchoECheckGateway instance.</summary>
  public EchoECheckGateway() : base() {
    // The parameter names in this class use an ec_ or merchant_ style rather than the x_ names of
    // indexes 15 to 18, though each one still sits in the same slot position.
    _index = 23;
    _name = "https://wwws.echo-inc.com/scripts/INR200.EXE";
    // Slot 26 is grand_total, the amount, and slot 30 is debug, the test-mode parameter. Slots 5,
    // 9 to 11 and 18 hold the string "NULL".
    _requiredFields = new string[] {"ec_rt", "ec_account", "ec_account_type", "ec_bank_name", "NULL", "ec_serial_number", "ec_id_number", "ec_id_state", "NULL", "NULL", "NULL", "ec_address1", "ec_city", "ec_id_country", "ec_email", "billing_fax", "ec_first_name", "NULL", "ec_last_name", "billing_phone", "ec_state", "ec_zip", "merchant_trace_nbr", "merchant_echo_id", "merchant_pin", "grand_total", "product_description", "transaction_type", "order_number", "debug", };
    // Named response fields. Slot 5 reuses order_number and slot 6 reuses merchant_trace_nbr,
    // which are also request names in _requiredFields (slots 29 and 23). Slots 2 and 10 are
    // "NULL".
    _fields = new string[] {"status", "NULL", "auth_code", "avs_result", "order_number", "merchant_trace_nbr", "security_result", "term_code", "decline_code", "NULL", };
    // Two pairs in four strings, order_type=S and counter=1, matching the count of 2 below.
    _extraFields = new string[] {"order_type", "S", "counter", "1"};
    _extraFieldCount = 2;
    // Short codes in the same sale-then-refund order as the other populated gateways.
    _types = new string[] {"DD", "DC"};
    _actions = new string[] {"PC", "PS"};
    // Only the first slot is set, to "G".
    _reportFields = new string[] {"G", null, null, null};
    // The off value is an empty string and the on value is "C". This follows the order of the
    // other classes, where index 0 is off and index 1 is on.
    _testModeValues = new string[] {"", "C"};
  }
}
///  <summary>
///  The item class for pre-defined _Gateways.
///  </summary>
class EmptyGateway24 : GatewayDefinition {
  /// <summary>Creates a new EmptyGateway24 instance.</summary>
  public EmptyGateway24() : base() {
    // Placeholder for number 24, built the same way as the index-14 placeholder.
    _index = -1;
    _name = "";
    _requiredFields = new string[] {"(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", };
    _fields = new string[] {"(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", };
    _extraFields = new string[] {};
    _extraFieldCount = 0;
    _types = new string[1];
    _actions = new string[1];
    _reportFields = new string[4];
    _testModeValues = null;
  }
}
///  <summary>
///  The item class for pre-defined _Gateways.
///  </summary>
class TrustCommerceECheckGateway : GatewayDefinition {
  /// <summary>Creates a new TrustCommerceECheckGateway instance.</summary>
  public TrustCommerceECheckGateway() : base() {
    // This class sets two values in _reportFields and leaves _actions unset, unlike every other
    // populated class in this file.
    _index = 25;
    _name = "https://vault.trustcommerce.com/trans/";
    // The names are plain lowercase words. "name" fills both slot 5 and slot 17, slot 26 is amount
    // and slot 30 is demo.
    _requiredFields = new string[] {"routing", "account", "NULL", "NULL", "name", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "address1", "city", "country", "email", "NULL", "name", "billingid", "NULL", "phone", "state", "zip", "ticket", "custid", "password", "amount", "NULL", "action", "transid", "demo", };
    // Response slots use named fields. Slot 9 is error and slot 10 is offenders; slots 6 and 8 are
    // "NULL".
    _fields = new string[] {"status", "declinetype", "authcode", "avs", "transid", "NULL", "cvv", "NULL", "error", "offenders", };
    // A single pair, media=ach, matching the count of 1 below.
    _extraFields = new string[] {"media", "ach"};
    _extraFieldCount = 1;
    // Lowercase sale/credit values, in the same order as the other populated gateways.
    _types = new string[] {"sale", "credit"};
    // A one-element array holding a null reference, so this gateway sets no account-type values.
    _actions = new string[1];
    // The only class in this file that sets two report slots, to accepted and approved; the last
    // two stay null references.
    _reportFields = new string[] {"accepted", "approved", null, null};
    // Lowercase n then y, in the usual off-then-on order, paired with the demo parameter in slot
    // 30.
    _testModeValues = new string[] {"n", "y"};
  }
}
///  <summary>
///  The item class for pre-defined _Gateways.
///  </summary>
class EmptyGateway26 : GatewayDefinition {
  /// <summary>Creates a new EmptyGateway26 instance.</summary>
  public EmptyGateway26() : base() {
    // Placeholder for number 26, built the same way as the index-14 placeholder.
    _index = -1;
    _name = "";
    _requiredFields = new string[] {"(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", };
    _fields = new string[] {"(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", };
    _extraFields = new string[] {};
    _extraFieldCount = 0;
    _types = new string[1];
    _actions = new string[1];
    _reportFields = new string[4];
    _testModeValues = null;
  }
}
///  <summary>
///  The item class for pre-defined _Gateways.
///  </summary>
class EmptyGateway27 : GatewayDefinition {
  /// <summary>Creates a new EmptyGateway27 instance.</summary>
  public EmptyGateway27() : base() {
    // Placeholder for number 27, built the same way as the index-14 placeholder.
    _index = -1;
    _name = "";
    _requiredFields = new string[] {"(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", };
    _fields = new string[] {"(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", };
    _extraFields = new string[] {};
    _extraFieldCount = 0;
    _types = new string[1];
    _actions = new string[1];
    _reportFields = new string[4];
    _testModeValues = null;
  }
}
///  <summary>
///  The item class for pre-defined _Gateways.
///  </summary>
class EmptyGateway28 : GatewayDefinition {
  /// <summary>Creates a new EmptyGateway28 instance.</summary>
  public EmptyGateway28() : base() {
    // Placeholder for number 28, the last class in the file, built the same way as the other
    // placeholders.
    _index = -1;
    _name = "";
    _requiredFields = new string[] {"(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", };
    _fields = new string[] {"(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", };
    _extraFields = new string[] {};
    _extraFieldCount = 0;
    _types = new string[1];
    _actions = new string[1];
    _reportFields = new string[4];
    _testModeValues = null;
  }
}
	#pragma warning restore 0183, 0219, 1591
} // end namespace nsoftware.core
