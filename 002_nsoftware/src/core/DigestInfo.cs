/*
 * Joins a digest algorithm with a DigestValue. dv writes both into one body finished with b(ug),
 * and dw reads them back algorithm first.
 */
using nsoftware.core.j2cs;


namespace nsoftware.core
{
internal class DigestInfo : ibp41g2 
{
	internal DigestAlgorithmIdentifier digestAlgorithm = new DigestAlgorithmIdentifier();
	internal DigestValue digest = new DigestValue();

	public DigestInfo() 
	{
		ug = 48;
	}
	
	public override void dv(ibp41de output)
	{
		ibp41de body = new ibp41de();
		digestAlgorithm.dv(body);
		digest.dv(body);
		body.b(ug);
		output.a(body.i(), body.m(), body.r(), body.o());
    }
	
	/// <summary>
	/// The field order in dw must match dv, because each dw call takes its value from the shared
	/// body in turn.
	/// </summary>
	public override void dw(ibp41de input)
	{
		ibp41de body = input.x();
		c(body);
		digestAlgorithm.dw(body);
		digest.dw(body);
		body.z();
	}
	// Field names as the callers use them (declaration order).
	internal DigestAlgorithmIdentifier a { get { return digestAlgorithm; } set { digestAlgorithm = value; } }
	internal DigestValue b { get { return digest; } set { digest = value; } }
}
}
