/*
 * Holds one extension as an identifier, an optional critical value and the value bytes. dv writes
 * critical only when critical.b() holds. dw reads critical only when the next body.d() is 1. The
 * other two fields are always written and read.
 */
using nsoftware.core.j2cs;


namespace nsoftware.core
{
/**
 * <pre>
 *    Extension ::= SEQUENCE {
 *                extnID  OBJECT IDENTIFIER,
 *                critical BOOLEAN DEFAULT FALSE,
 *                extnValue  OCTET STRING
 * }
 * </pre>
 */
internal class Extension : ibp41g2 
{
	internal ibp41dh extnId    = new ibp41dh();
	internal ibp41g2 critical = new ibp41g2();
	internal ibp41hi extnValue  = new ibp41hi();
	public Extension()
	{
		ug = (byte)48;
		critical.a(1);
	}

	public override void dv(ibp41de output)
	{
		ibp41de body = new ibp41de();
		extnId.dv(body);
		if (critical.b())
		{
			critical.dv(body);
		}
		extnValue.dv(body);
		body.b(ug);
		output.a(body.i(), body.m(), body.r(), body.o());
	}

	public override void dw(ibp41de input)
	{
		ibp41de body = input.x();
		c(body);
		extnId.dw(body);
		// When critical is absent, extnValue follows extnId directly, so this check must come
		// before extnValue.dw.
		if (body.d() == 1)
		{
			critical.a(true);
			critical.dw(body);
		}
		else
		{
			critical.a(false);
		}
		extnValue.dw(body);
		body.z();
	}
	// Field names as the callers use them (declaration order).
	internal ibp41dh a { get { return extnId; } set { extnId = value; } }
	internal ibp41g2 b { get { return critical; } set { critical = value; } }
	internal ibp41hi c { get { return extnValue; } set { extnValue = value; } }
}
}
