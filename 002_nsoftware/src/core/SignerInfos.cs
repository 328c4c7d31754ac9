/*
 * Keeps a set of SignerInfo items under ug 49. dv writes them in list order and throws 222 at an
 * entry of any other type. dw refills a fresh list until body.n() holds.
 */
using System;
using nsoftware.core.j2cs;


namespace nsoftware.core
{
/**
 * a signerinfo set
 */
internal class SignerInfos : ibp41g2 
{
	internal nsoftware.core.j2cs.ibp41d infos = new nsoftware.core.j2cs.ibp41d();
	public SignerInfos() 
	{
		ug = (byte)49;
	}
	public override void dv(ibp41de output)
	{
		ibp41de body = new ibp41de();
		int index = 0;
		while (index < infos.c())
		{			
			if (!(infos.d(index) is SignerInfo))
				throw new LibraryException(222, "Type validation error in SignerInfos.");
			
			((SignerInfo)infos.d(index)).dv(body);
			
			index++;
		}
		body.b(ug);
		output.a(body.i(), body.m(), body.r(), body.o());			
	}
	public override void dw(ibp41de input)
	{
		ibp41de body = input.x();
		c(body);
		// An empty body yields an empty list, not an error.
		infos = new nsoftware.core.j2cs.ibp41d();
		while(!body.n())
		{
			SignerInfo item = new SignerInfo();
			item.dw(body);
			infos.Add(item);
		}
		body.z();
	}
}
}
