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
}
}
