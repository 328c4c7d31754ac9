/*
 * Keeps a list of SafeBag items under ug 48. dv writes them in list order and throws 222 at an
 * entry of any other type. dw refills a fresh list, reading bags until body.n() holds.
 */
using System;
using nsoftware.core.j2cs;


namespace nsoftware.core
{
internal class SafeContents : ibp41g2 
{
	internal nsoftware.core.j2cs.ibp41d bags = new nsoftware.core.j2cs.ibp41d();
	public SafeContents() 
	{
		ug = 48;
	}
	public override void dv(ibp41de output)
	{
		ibp41de body = new ibp41de();
		int index = 0;
		while (index < bags.c())
		{			
			if (!(bags.d(index) is SafeBag))
				throw new LibraryException(222, "Type validation error in SafeContents.");
			
			((SafeBag)bags.d(index)).dv(body);
			
			index++;
		}
		body.b(ug);
		output.a(body.i(), body.m(), body.r(), body.o());			
	}
	public override void dw(ibp41de input)
	{
		ibp41de body = input.x();
		c(body);
		bags = new nsoftware.core.j2cs.ibp41d();
		while(!body.n())
		{
			SafeBag item = new SafeBag();
			item.b(false);
			// A SafeBag may throw 224 for an unknown bagId, which ends the whole loop and leaves
			// bags partly filled.
			item.dw(body);
			bags.Add(item);
		}
		body.z();
	}
	// Field names as the callers use them (declaration order).
	internal nsoftware.core.j2cs.ibp41d a { get { return bags; } set { bags = value; } }
}
}
