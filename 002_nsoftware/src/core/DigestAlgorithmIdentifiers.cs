/*
 * Holds a set of DigestAlgorithmIdentifier entries under ug 49, the DER value for a SET. dv writes
 * them in list order into one body. dw replaces the list with a fresh one, filled until body.n()
 * holds.
 */
using System;
using nsoftware.core.j2cs;


namespace nsoftware.core
{
/**
 * a DigestAlgorithmIdentifiers object.
 */
internal class DigestAlgorithmIdentifiers : ibp41g2 
{
	internal nsoftware.core.j2cs.ibp41d identifiers = new nsoftware.core.j2cs.ibp41d();
	public DigestAlgorithmIdentifiers() 
	{
		ug = (byte)49;
	}
	
	public override void dv(ibp41de output)
	{
		ibp41de body = new ibp41de();
		int index = 0;
		while (index < identifiers.c())
		{			
			// An entry of any other type makes dv throw 222, so callers must add only
			// DigestAlgorithmIdentifier objects.
			if (!(identifiers.d(index) is DigestAlgorithmIdentifier))
				throw new LibraryException(222, "Type validation error in DigestAlgorithmIdentifiers.");
			
			((DigestAlgorithmIdentifier)identifiers.d(index)).dv(body);
			
			index++;
		}
		body.b(ug);
		output.a(body.i(), body.m(), body.r(), body.o());			
	}
	public override void dw(ibp41de input)
	{
		ibp41de body = input.x();
		c(body);
		identifiers = new nsoftware.core.j2cs.ibp41d();
		while(!body.n())
		{
			DigestAlgorithmIdentifier item = new DigestAlgorithmIdentifier();
			item.dw(body);
			identifiers.Add(item);
		}
		body.z();
	}
}
}
