/*
 * Keeps a list of Extension items under ug 48. dv writes them in list order and throws 222 at the
 * first entry that is not an Extension. dw replaces the list with Extensions read until body.n()
 * holds.
 */
using System;
using nsoftware.core.j2cs;


namespace nsoftware.core
{
internal class Extensions : ibp41g2 
{
	internal nsoftware.core.j2cs.ibp41d items = new nsoftware.core.j2cs.ibp41d();
	public Extensions() 
	{
		ug = (byte)48;
	}
	
	public override void dv(ibp41de output)
	{
		ibp41de body = new ibp41de();
		int index = 0;
		while (index < items.c())
		{			
			if (!(items.d(index) is Extension))
				throw new LibraryException(222, "Type validation error in Extensions.");
			
			((Extension)items.d(index)).dv(body);
			
			index++;
		}
		body.b(ug);
		output.a(body.i(), body.m(), body.r(), body.o());			
	}
	public override void dw(ibp41de input)
	{
		ibp41de body = input.x();
		c(body);
		// A fresh list is made first, so a second dw on the same object never mixes old and new
		// items.
		items = new nsoftware.core.j2cs.ibp41d();
		while(!body.n())
		{
			Extension item = new Extension();
			item.dw(body);
			items.Add(item);
		}
		body.z();
	}
	// Field names as the callers use them (declaration order).
	internal nsoftware.core.j2cs.ibp41d a { get { return items; } set { items = value; } }
}
}
