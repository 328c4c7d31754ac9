/*
 * Builds a single static table of every gateway config, indexed by gateway number. The static
 * initializer creates each entry once, and the table and its entries are shared by every caller,
 * so changing a field on one of them affects all later reads; the a property returns this same
 * array, not a copy.
 */
using System.Security.Cryptography;
using System.Web;


namespace nsoftware.core {
/// <summary><p>Class which holds the configuration definitions for the gateways supported. Each gateway config class is derived from the GatewayConfig class.</p></summary>
internal class GatewayConfigs{
	/// <summary>
	/// Order is the lookup key: each shown config's ApiType equals its index, such as UsaEpayConfig
	/// at 13, and unsupported numbers keep placeholder entries so later indices do not shift; the
	/// 68 entries cover indices 0 to 67.
	/// </summary>
	public static GatewayConfig[] All = new GatewayConfig[]{new NoGatewayConfig(), new AuthorizeNetConfig(), new UnusedGatewayConfig2(), 
		new UnusedGatewayConfig3(), new UnusedGatewayConfig4(), new UnusedGatewayConfig5(), new UnusedGatewayConfig6(), new UnusedGatewayConfig7(),
		new PaymentClearingConfig(), new NetBillingConfig(), new UnusedGatewayConfig10(), new UnusedGatewayConfig11(), new UnusedGatewayConfig12(), new UsaEpayConfig(), 
		new EmptyGateway14(), new PlanetPaymentECheckGateway(), new MerchantCommerceECheckGateway(), new RTWareECheckGateway(), new QuickCommerceECheckGateway(), new EmptyGateway19(), 
		new EmptyGateway20(), new PriCheckVerifyGateway(), new EmptyGateway22(), new EchoECheckGateway(), new EmptyGateway24(), new TrustCommerceECheckGateway(), 
		new EmptyGateway26(), new EmptyGateway27(), new EmptyGateway28(), new AuthCheckRequest(), new ProcessACE(), new NSSaleRequest(),
		new NSStatusRequest(), new ProcessPayGateXML(), new TeleCheckCancelRequest(), new TeleCheckStatusRequest(), new CreditReturnRequest(), new ProcessPrimerchantsXML(),
		new TeleCheckTransferRequest(), new WritecheckRequest(), new ProcessLegacy(), new AACitizenshipRequest(), new AACitizenshipStatusRequest(), new AccessPayRequest(),
		new PGAuthCheckingRequest(), new PGCheckingRequest(), new ibp41et(), new ibp41d7(), new ibp41f0(), new ibp41fe(),
		new ibp41i8(), new ibp41jh(), new ibp41ja(), new ibp41i5(), new ibp41kc(), new ibp41j4(),
		new ibp41jv(), new ibp41jr(), new ibp41k2(), new ibp41ku(), new ibp41b4(), new ibp41bh(), 
		new ibp41fm(), new ibp41e9(), new ibp41f6(), new ibp41fh(), new ibp41gg(), new ibp41fx()
	};

	/// <summary><p>The same table under the name the core (ibp41b6) reads it by.</p></summary>
	internal static GatewayConfig[] a { get { return All; } }
}
}
