/*
 * Holds a version, the authSafe ContentInfo and an optional MacData. dv writes macData only when
 * macData.b() holds. dw treats a following element with body.d() of 48 as MacData, and otherwise
 * marks macData absent through a(false).
 */
using nsoftware.core.j2cs;


namespace nsoftware.core
{
internal class Pfx : ibp41g2 
{
	internal CmsVersion version = new CmsVersion();
	internal ContentInfo authSafe = new ContentInfo();
	internal MacData macData = new MacData();

	public Pfx()
	{
		ug = 48;
	}

	public override void dv(ibp41de output)
	{
		ibp41de body = new ibp41de();
		version.dv(body);
		authSafe.dv(body);
		if (macData.b())
		{
			macData.dv(body);
		}
		body.b(ug);
		output.a(body.i(), body.m(), body.r(), body.o());
	}

	public override void dw(ibp41de input)
	{
		ibp41de body = input.x();
		c(body);
		version.dw(body);
		// authSafe picks its own content class from its content type, so the ContentInfo rules
		// apply here too.
		authSafe.dw(body);
		if (body.d() == 48)
		{
			macData.a(true);
			macData.dw(body);
		}
		else
		{
			macData.a(false);
		}
		body.z();
	}
	// Field names as the callers use them (declaration order).
	internal CmsVersion a { get { return version; } set { version = value; } }
	internal ContentInfo b { get { return authSafe; } set { authSafe = value; } }
	internal MacData c { get { return macData; } set { macData = value; } }
}
}
