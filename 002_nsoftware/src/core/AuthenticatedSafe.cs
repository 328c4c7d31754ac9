/*
 * Converts a list of ContentInfo items in both directions. dv runs each item's dv into one body,
 * finishes it with b(ug) and passes it to output.a. dw takes a body from input.x() and rebuilds
 * the list until body.n() holds.
 */
using System;
using nsoftware.core.j2cs;


namespace nsoftware.core
{
/**
 * a ContentInfos object
 */
internal class AuthenticatedSafe : ibp41g2 
{
	internal nsoftware.core.j2cs.ibp41d contentInfos = new nsoftware.core.j2cs.ibp41d();
	public AuthenticatedSafe() 
	{
		ug = 48;
	}
	public override void dv(ibp41de output)
	{
		ibp41de body = new ibp41de();
		int index = 0;
		while (index < contentInfos.c())
		{			
			// An entry that is not a ContentInfo stops dv with error 222, even after earlier items
			// have gone into body.
			if (!(contentInfos.d(index) is ContentInfo))
				throw new LibraryException(222, "Type validation error in ContentInfos.");
			
			((ContentInfo)contentInfos.d(index)).dv(body);
			
			index++;
		}
		body.b(ug);
		output.a(body.i(), body.m(), body.r(), body.o());			
	}
	public override void dw(ibp41de input)
	{
		ibp41de body = input.x();
		c(body);
		contentInfos = new nsoftware.core.j2cs.ibp41d();
		while(!body.n())
		{
			ContentInfo item = new ContentInfo();
			item.dw(body);
			contentInfos.Add(item);
		}
		body.z();
	}
	// Field names as the callers use them (declaration order).
	internal nsoftware.core.j2cs.ibp41d a { get { return contentInfos; } set { contentInfos = value; } }
}
}
