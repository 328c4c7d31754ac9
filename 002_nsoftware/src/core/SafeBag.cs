/*
 * Holds one bag as a BagId, a value wrapped in an ExplicitTagged 160 and an optional attribute
 * set. dw chooses the value's class from bagId: EncryptedPrivateKeyInfo for Oids.ShroudedKeyBag
 * and CertBag for Oids.CertBag. dv writes bagAttributes only when bagAttributes.b() holds. dw
 * reads bagAttributes only when the next body.d() is 49.
 */
using System;
using nsoftware.core.j2cs;


namespace nsoftware.core
{
/**
 * the SafeBag object
 * <pre>
 *      SafeBag ::= Sequence {
 *                      bagId BagId,
 *                      bagValue [0] EXPLICIT ANY DEFINED BY bagId,
 *                      bagAttributes Set SET OF Attributes OPTIONAL
 *      }
 * </pre>
 */
internal class SafeBag : ibp41g2 
{
	internal BagId bagId = new BagId();
	internal ExplicitTagged bagValue = new ExplicitTagged(160);
	internal AttributeSet bagAttributes = new AttributeSet();
	public SafeBag()
	{
		ug = 48;
	}
	
	public override void dv(ibp41de output)
	{
		ibp41de body = new ibp41de();
		bagId.dv(body);
		bagValue.dv(body);
		if (bagAttributes.b())
		{
			// a(49) comes before each dv of the attributes, and 49 is the value dw checks for.
			bagAttributes.a(49);
			bagAttributes.dv(body);
		}
		body.b(ug);
		output.a(body.i(), body.m(), body.r(), body.o());
    }
	public override void dw(ibp41de input)
	{
		ibp41de body = input.x();
		c(body);
		bagId.dw(body);
		LibraryException error = null;
		bool mismatch = !bagId.a.Equals(Oids.ShroudedKeyBag);
		if (!mismatch)
		{
			bagValue.a(body, new EncryptedPrivateKeyInfo());
		}
		else
		{
			mismatch = !bagId.a.Equals(Oids.CertBag);
			if (!mismatch)
			{
				bagValue.a(body, new CertBag());
			}
			else
			{
				// An unknown bagId is recorded rather than thrown. bagValue is left unread, the
				// attribute check and z still run, and the error is thrown at the end.
				error = new LibraryException(224, "Unrecognized Content-Type object identifier " + bagId.a);
			}
		}

		bool absent = !(body.d() == 49);
		if (!absent)
		{
			bagAttributes.a(true);
			bagAttributes.dw(body);
		}
		else
		{
			bagAttributes.a(false);
		}
		body.z();
		absent = error == null;
		if (!absent) throw error;
	}
	// Field names as the callers use them (declaration order).
	internal BagId a { get { return bagId; } set { bagId = value; } }
	internal ExplicitTagged b { get { return bagValue; } set { bagValue = value; } }
	internal AttributeSet c { get { return bagAttributes; } set { bagAttributes = value; } }
}
}
