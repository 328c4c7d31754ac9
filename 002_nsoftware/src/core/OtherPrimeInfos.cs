/*
 * Keeps a list of OtherPrimeInfo entries under ug 48. dv writes them in list order and throws 222
 * at an entry of any other type. dw refills a fresh list until body.n() holds.
 */
using System;
using nsoftware.core.j2cs;


namespace nsoftware.core
{
internal class OtherPrimeInfos : ibp41g2 
{
	/// <summary>
	/// RsaPrivateKey owns the one instance and writes it only when its b() holds.
	/// </summary>
	internal nsoftware.core.j2cs.ibp41d infos = new nsoftware.core.j2cs.ibp41d();

	public OtherPrimeInfos()
	{
		ug = 48;
	}

	public override void dv(ibp41de output)
	{
		ibp41de body = new ibp41de();
		int index = 0;
		while (index < infos.c())
		{
			if (!(infos.d(index) is OtherPrimeInfo))
				throw new LibraryException(222, "Type validation error in OtherPrimeInfos.");
			
			((OtherPrimeInfo)infos.d(index)).dv(body);
			
			index++;
		}
		body.b(ug);
		output.a(body.i(), body.m(), body.r(), body.o());
	}

	public override void dw(ibp41de input)
	{
		ibp41de body = input.x();
		c(body);
		infos = new nsoftware.core.j2cs.ibp41d();
		while(!body.n())
		{
			OtherPrimeInfo item = new OtherPrimeInfo();
			item.b(false);
			item.dw(body);
			infos.Add(item);
		}
		body.z();
	}
}
}
