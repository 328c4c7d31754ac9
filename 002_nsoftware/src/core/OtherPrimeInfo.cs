/*
 * Holds one extra prime entry as prime, exponent and coefficient. dv writes them into one body
 * finished with b(ug), and dw reads them back in that order.
 */
using nsoftware.core.j2cs;


namespace nsoftware.core
{
internal class OtherPrimeInfo : ibp41g2 
{
	internal ibp41hw prime = new ibp41hw();
	internal ibp41hw exponent = new ibp41hw();
	internal ibp41hw coefficient = new ibp41hw();

	public OtherPrimeInfo() 
	{
		ug = 48;
	}

	public override void dv(ibp41de output)
	{
		ibp41de body = new ibp41de();
		prime.dv(body);
		exponent.dv(body);
		coefficient.dv(body);
		body.b(ug);
		output.a(body.i(), body.m(), body.r(), body.o());
    }
	
	public override void dw(ibp41de input)
	{
		ibp41de body = input.x();
		c(body);
		prime.dw(body);
		exponent.dw(body);
		coefficient.dw(body);
		body.z();
	}
}
}
