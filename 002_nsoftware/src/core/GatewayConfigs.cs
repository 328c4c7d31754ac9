using System.Security.Cryptography;
using System.Web;


namespace nsoftware.core {
/// <summary><p>Class which holds the configuration definitions for the gateways supported. Each gateway config class is derived from the GatewayConfig class.</p></summary>
internal class GatewayConfigs{
	public static GatewayConfig[] All = new GatewayConfig[]{new NoGatewayConfig(), new AuthorizeNetConfig(), new UnusedGatewayConfig2(), 
		new UnusedGatewayConfig3(), new UnusedGatewayConfig4(), new UnusedGatewayConfig5(), new UnusedGatewayConfig6(), new UnusedGatewayConfig7(),
		new PaymentClearingConfig(), new NetBillingConfig(), new UnusedGatewayConfig10(), new UnusedGatewayConfig11(), new UnusedGatewayConfig12(), new UsaEpayConfig(), 
		new ibp41hn(), new ibp41h3(), new ibp41g7(), new ibp41g3(), new ibp41jn(), new ibp41i9(), 
		new ibp41dj(), new ibp41c1(), new ibp41dv(), new ibp41c4(), new ibp41cu(), new ibp41bq(), 
		new ibp41c5(), new ibp41bv(), new ibp41e4(), new ibp41ek(), new ibp41it(), new ibp41iq(),
		new ibp41i4(), new ibp41i0(), new ibp41ii(), new ibp41ic(), new ibp41im(), new ibp41ik(),
		new ibp41j7(), new ibp41jy(), new ibp41eg(), new ibp41dt(), new ibp41dy(), new ibp41di(),
		new ibp41fa(), new ibp41em(), new ibp41et(), new ibp41d7(), new ibp41f0(), new ibp41fe(),
		new ibp41i8(), new ibp41jh(), new ibp41ja(), new ibp41i5(), new ibp41kc(), new ibp41j4(),
		new ibp41jv(), new ibp41jr(), new ibp41k2(), new ibp41ku(), new ibp41b4(), new ibp41bh(), 
		new ibp41fm(), new ibp41e9(), new ibp41f6(), new ibp41fh(), new ibp41gg(), new ibp41fx()
	};
}
}
