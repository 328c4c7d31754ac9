/*
 * Holds notBefore and notAfter as ibp41if values. dv writes them in that order into one body
 * finished with b(ug), and dw reads them back in the same order.
 */
using nsoftware.core.j2cs;


namespace nsoftware.core
{
internal class Validity : ibp41g2
{
	/// <summary>
	/// TbsCertificate reads and writes this object between issuer and subject.
	/// </summary>
	internal ibp41if notBefore = new ibp41if();
	internal ibp41if notAfter = new ibp41if();
	
	public Validity()
	{
		ug = 48;
	}

	public override void dv(ibp41de output)
	{
		ibp41de body = new ibp41de();
		notBefore.dv(body);
		notAfter.dv(body);
		body.b(ug);
		output.a(body.i(), body.m(), body.r(), body.o());
    }

	public override void dw(ibp41de input)
	{
		ibp41de body = input.x();
		c(body);
		notBefore.dw(body);
		notAfter.dw(body);
		body.z();
	}
	// Field names as the callers use them (declaration order).
	internal ibp41if a { get { return notBefore; } set { notBefore = value; } }
	internal ibp41if b { get { return notAfter; } set { notAfter = value; } }
}
}
