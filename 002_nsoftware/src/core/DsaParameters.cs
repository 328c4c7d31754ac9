/*
 * Holds the three DSA values p, q and g. dv writes them in that order into one body finished with
 * b(ug), and dw reads them back in the same order.
 */
using nsoftware.core.j2cs;

namespace nsoftware.core
{
internal class DsaParameters : ibp41g2 
{
	internal ibp41g4 p = new ibp41g4();
	internal ibp41g4 q = new ibp41g4();
	internal ibp41g4 g = new ibp41g4();

	public DsaParameters()
	{
		ug = 48;
	}

	public override void dv(ibp41de output)
	{
		ibp41de body = new ibp41de();
		p.dv(body);
		q.dv(body);
		g.dv(body);
		body.b(ug);
		output.a(body.i(), body.m(), body.r(), body.o());
	}

	public override void dw(ibp41de input)
	{
		ibp41de body = input.x();
		c(body);
		p.dw(body);
		q.dw(body);
		g.dw(body);
		body.z();
	}
	// Field names as the callers use them (declaration order).
	internal ibp41g4 a { get { return p; } set { p = value; } }
	/// <summary>
	/// Property b returns q and c returns g, so these letters do not match the field names.
	/// </summary>
	internal ibp41g4 b { get { return q; } set { q = value; } }
	internal ibp41g4 c { get { return g; } set { g = value; } }
}
}
