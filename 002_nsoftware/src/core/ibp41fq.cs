/*
 * Keeps one shared table of 68 gateway settings objects, indexed by gateway id. The static field
 * is built once, before ibp41fq is first used. Every caller then gets the same instances, and
 * their fields are public and writable, so a change made through one lookup shows in all later
 * ones.
 */
namespace nsoftware.core
{
	internal class ibp41fq
	{
		/// <summary>
		/// a[0] is null, so a lookup with id 0 returns no object. Where a table sets its id, it
		/// matches its index: a[1] is ibp41bo with id 1, and a[9] is ibp41ao with id 9. The
		/// placeholders at 2, 5 and 7 carry id 0 instead. Slots 11, 21 and 61 through 67 hold
		/// NullGateway instances. Ten rows of ten plus a final eight fill all 68 slots.
		/// </summary>
		public static ibp41kt[] a = new ibp41kt[68]
		{
		null, new ibp41bo(), new ibp41b(), new ibp41b0(), new ibp41bg(), new ibp41ax(), new ibp41la(), new ibp41a8(), new ibp41dq(), new ibp41ao(),
		new PayflowProGateway(), new NullGateway(), new ViaKlixGateway(), new UsaEpayGateway(), new PlugNPayGateway(), new PlanetPaymentGateway(), new MerchantCommerceGateway(), new RTWareGateway(), new QuickCommerceGateway(), new BaMartGateway(),
		new InnovativeGateway(), new NullGateway(), new SkipjackGateway(), new EchoGateway(), new EClinxGateway(), new TrustCommerceGateway(), new PsiGateGateway(), new PayFuseGateway(), new PayflowLinkGateway(), new OrbitalGateway(),
		new LinkPointGateway(), new MonerisGateway(), new USightGateway(), new FastTransactGateway(), new NetworkMerchantsGateway(), new OgoneGateway(), new EfsNetGatewayConfig(), new PriGatewayConfig(), new SagePayGatewayConfig(), new FirePayGatewayConfig(),
		new MerchantPartnersGatewayConfig(), new PayflowLinkGatewayConfig(), new LinkPointGatewayConfig(), new LinkPointAltGatewayConfig(), new PaymentsGatewayConfig(), new PaymentsGatewayAltConfig(), new CyberSourceGatewayConfig(), new EwayCvnGatewayConfig(), new GoEMerchantGateway(), new LogicCommerceGateway(),
		new TransFirstGateway(), new LinkPointGateway2(), new PsiGateXmlGateway(), new ITransactGateway(), new WorldPayGateway(), new PowerPayGateway(), new PayGeaGateway(), new SecureNetGateway(), new PayJunctionGateway(), new SecPayGateway(),
		new PaymentExpressGateway(), new NullGateway(), new NullGateway(), new NullGateway(), new NullGateway(), new NullGateway(), new NullGateway(), new NullGateway()
		};
	}
}
