/*
 * Keeps a list of key purpose identifiers as ibp41dh entries under ug 48. AddKeyPurpose and its
 * alias a append to the list, and dv writes every entry in list order. dw replaces the list with
 * entries read until body.n() holds.
 */
using System;
using nsoftware.core.j2cs;


namespace nsoftware.core
{
/**
 * The ExtKeyUsage object.
 * <pre>
 *
 *      ExtKeyUsageSyntax ::= SEQUENCE SIZE (1..MAX) OF KeyPurposeId
 *
 *      KeyPurposeId ::= OBJECT IDENTIFIER
 * </pre>
 *
 */
internal class ExtKeyUsage : ibp41g2 
{
	internal nsoftware.core.j2cs.ibp41d keyPurposes = new nsoftware.core.j2cs.ibp41d();
	public ExtKeyUsage()
	{
		ug = 48;
	}
	public void AddKeyPurpose(
		ibp41dh	keyPurpose)
	{
		keyPurposes.Add(keyPurpose);
	}
	public override void dv(ibp41de output)
	{
		ibp41de body = new ibp41de();
		int index = 0;
		while (index < keyPurposes.c())
		{			
			// Because xh exposes the raw list, a non-ibp41dh entry can get in, and it makes dv
			// throw 222.
			if (!(keyPurposes.d(index) is ibp41dh))
				throw new LibraryException(222, "Type validation error in ExtKeyUsage.");
			
			((ibp41dh)keyPurposes.d(index)).dv(body);
			
			index++;
		}
		body.b(ug);
		output.a(body.i(), body.m(), body.r(), body.o());			
	}
	public override void dw(ibp41de input)
	{
		ibp41de body = input.x();
		c(body);
		// dw starts a new list instead of appending, so purposes added before dw are dropped.
		keyPurposes = new nsoftware.core.j2cs.ibp41d();
		while(!body.n())
		{
			ibp41dh item = new ibp41dh();
			item.dw(body);
			keyPurposes.Add(item);
		}
		body.z();
	}
	// Names as the callers use them.
	internal nsoftware.core.j2cs.ibp41d xh { get { return keyPurposes; } set { keyPurposes = value; } }
	public void a(ibp41dh keyPurpose) { AddKeyPurpose(keyPurpose); }
}
}
