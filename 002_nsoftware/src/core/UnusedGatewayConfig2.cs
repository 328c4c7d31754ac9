/*
 * Defines a placeholder for an unsupported gateway number, kept in GatewayConfigs.All so the
 * entries after it stay at their indices. Every slot holds "(null)" or null, keeping the shared 30
 * request and 10 response positions.
 */
using System.Security.Cryptography;
using System.Web;


namespace nsoftware.core {
/// <summary><p>A helper class for Gateway. Do not use directly.</p></summary>
internal class UnusedGatewayConfig2 : GatewayConfig {
	/// <summary>Creates a new instance of UnusedGatewayConfig2</summary>
	public UnusedGatewayConfig2() {
		// Set to -1 rather than its table index 2, unlike the supported configs whose ApiType
		// equals their index.
		ApiType = -1;
		Url = "";
		RequestFields = new string[] {"(null)", "(null)", "(null)", 
			"(null)", "(null)", "(null)", 
			"(null)", "(null)", "(null)", 
			"(null)", "(null)", "(null)", 
			"(null)", "(null)", "(null)", 
			"(null)", "(null)", "(null)", 
			"(null)", "(null)", "(null)", 
			"(null)", "(null)", "(null)", 
			"(null)", "(null)", "(null)", 
			"(null)", "(null)", "(null)"
		};	
		ResponseFields = new string[] {"(null)", "(null)", "(null)", "(null)", 
			"(null)", "(null)", "(null)", "(null)", "(null)", 
			"(null)"
		};
		FixedFields = new string[] {};
		FixedFieldCount = 0;
		Operations = new string[] {null};
		AccountTypes = new string[] {null};
		ApprovedCodes = new string[] {null, null, null, null};
		TestModeValues = null;
	}
}
}
