/*
 * Holds one gateway's settings as public fields and exposes each field under three further
 * internal aliases, so code written against any naming reads and writes the same storage. Each
 * alias is a plain get/set with no copying or checks: assigning _name, definition or b replaces
 * Url for every reader, and array aliases hand back the same array instance. Subclasses fill every
 * field in their constructors; the configs shown use 30 request slots, 10 response slots and
 * name/value pairs in FixedFields.
 */
using System;
using System.Security.Cryptography;
using System.Web;


namespace nsoftware.core {
/// <summary><p>Base class for all gateway configuration classes.</p></summary>
internal class GatewayConfig {
	/// <summary><p>Type of Gateway API, or -1 when the gateway is not supported.</p></summary>
	public int ApiType;
	/// <summary><p>Gateway URL address.  Many gateways don't have a default URL, in which case this will be "".</p></summary>
	public string Url;
	
	/// <summary><p>Names of the request fields as the gateway expects them.</p></summary>
	public string[] RequestFields;
	/// <summary><p>Names or positions of the response fields, starting with the status field.</p></summary>
	public string[] ResponseFields;
	/// <summary><p>Name/value pairs which are always sent to the gateway.</p></summary>
	public string[] FixedFields;
	
	/// <summary><p>Number of name/value pairs in <CODE>FixedFields</CODE>.</p></summary>
	public int FixedFieldCount;
	/// <summary><p>Defined Operation strings. For instance, AUTH_CAPTURE, CREDIT, etc.  The string used here will dictate what is actually sent to the gateway.</p></summary>
	public string[] Operations;
	/// <summary><p>Defined Account Types. For instance, CHECKING, SAVINGS, etc.  The string used here will dictate what is actually sent to the gateway.</p></summary>
	public string[] AccountTypes;
	/// <summary><p>Status values which mark a transaction as approved.</p></summary>
	public string[] ApprovedCodes;
	/// <summary><p>Values sent for test mode off and on.</p></summary>
	public string[] TestModeValues;

	/// <summary><p>The same fields under the names the core (ibp41b6) and the compiled gateway classes use.</p></summary>
	internal int a { get { return ApiType; } set { ApiType = value; } }
	/// <summary>
	/// Letters a to j follow the field declaration order, from ApiType through TestModeValues.
	/// </summary>
	internal string b { get { return Url; } set { Url = value; } }
	internal string[] c { get { return RequestFields; } set { RequestFields = value; } }
	internal string[] d { get { return ResponseFields; } set { ResponseFields = value; } }
	internal string[] e { get { return FixedFields; } set { FixedFields = value; } }
	/// <summary>
	/// Counts pairs, not strings: sixteen FixedFields entries give a count of eight, so it must
	/// stay at half the array length whenever pairs change.
	/// </summary>
	internal int f { get { return FixedFieldCount; } set { FixedFieldCount = value; } }
	internal string[] g { get { return Operations; } set { Operations = value; } }
	internal string[] h { get { return AccountTypes; } set { AccountTypes = value; } }
	/// <summary>
	/// The configs shown use four slots here and pad the unused ones with null.
	/// </summary>
	internal string[] i { get { return ApprovedCodes; } set { ApprovedCodes = value; } }
	/// <summary>
	/// May be null in configs that define no test-mode values, so readers of j get null too.
	/// </summary>
	internal string[] j { get { return TestModeValues; } set { TestModeValues = value; } }

	/// <summary><p>The same fields under the names the MerchantPaymentProtocol gateway classes use.</p></summary>
	internal int localtypes { get { return ApiType; } set { ApiType = value; } }
	/// <summary>
	/// Same field order as the letter aliases: localtypes is ApiType, definition is Url, and so on
	/// down to ibizpay as TestModeValues.
	/// </summary>
	internal string definition { get { return Url; } set { Url = value; } }
	internal string[] requestproperties { get { return RequestFields; } set { RequestFields = value; } }
	internal string[] responseproperties { get { return ResponseFields; } set { ResponseFields = value; } }
	internal string[] idelements { get { return FixedFields; } set { FixedFields = value; } }
	/// <summary>
	/// idindex is the pair count, not a position into idelements.
	/// </summary>
	internal int idindex { get { return FixedFieldCount; } set { FixedFieldCount = value; } }
	internal string[] allowedvalues { get { return Operations; } set { Operations = value; } }
	internal string[] typelist { get { return AccountTypes; } set { AccountTypes = value; } }
	internal string[] allowedcharacters { get { return ApprovedCodes; } set { ApprovedCodes = value; } }
	internal string[] ibizpay { get { return TestModeValues; } set { TestModeValues = value; } }

	/// <summary><p>The same fields under the names the GatewayDefinition gateway classes use.</p></summary>
	internal int _index { get { return ApiType; } set { ApiType = value; } }
	/// <summary>
	/// Again in declaration order; _index maps to ApiType, which matches the config's slot in
	/// GatewayConfigs.All.
	/// </summary>
	internal string _name { get { return Url; } set { Url = value; } }
	internal string[] _requiredFields { get { return RequestFields; } set { RequestFields = value; } }
	internal string[] _fields { get { return ResponseFields; } set { ResponseFields = value; } }
	internal string[] _extraFields { get { return FixedFields; } set { FixedFields = value; } }
	/// <summary>
	/// _extraFieldCount counts the pairs in _extraFields, just as FixedFieldCount does.
	/// </summary>
	internal int _extraFieldCount { get { return FixedFieldCount; } set { FixedFieldCount = value; } }
	internal string[] _types { get { return Operations; } set { Operations = value; } }
	internal string[] _actions { get { return AccountTypes; } set { AccountTypes = value; } }
	internal string[] _reportFields { get { return ApprovedCodes; } set { ApprovedCodes = value; } }
	internal string[] _testModeValues { get { return TestModeValues; } set { TestModeValues = value; } }
}
}
