/*
 * Pairs a content type with an optional explicitly wrapped content. dv always writes contentType,
 * and writes content only when content.b() holds. dw sets content's presence from !body.n(). When
 * content is present, dw reads it as EnvelopedData, SignedData, DataContent, DigestedData or
 * EncryptedData, chosen by comparing contentType.a with known identifiers.
 */
using System;

using nsoftware.core.j2cs;


namespace nsoftware.core
{
internal class ContentInfo : ibp41g2 
{
	internal ContentTypeOid        contentType = new ContentTypeOid();
	internal ExplicitTagged content = new ExplicitTagged(160);
	internal bool                  isBer = false;
	public ContentInfo()
	{
		ug = (byte)48;
	}

	public ContentInfo(
		bool isBER)
	{
		ug = (byte)48;
		isBer = isBER;
	}
	
	public override void dv(ibp41de output)
	{            
		ibp41de body = new ibp41de();
		
		contentType.dv(body);
		if (content.b()) content.dv(body);
		
		body.b(ug);
		output.a(body.i(), body.m(), body.r(), body.o());
    }

	public override void dw(ibp41de input)
	{
		ibp41de body = input.x();
		c(body);
		contentType.dw(body);
		// When nothing follows contentType in body, content is marked absent and dw returns after
		// z without an error.
		content.a(!body.n());
		
		LibraryException error = null;
		bool condition = content.b();
		if (!condition) {
			body.z();
		} else {
			error = null;
			condition = !contentType.a.Equals(Oids.Pkcs7EnvelopedData);
			if (!condition)
			{
				content.a(body, new EnvelopedData());
			}
			else
			{
				condition = !contentType.a.Equals(Oids.Pkcs7SignedData);
				if (!condition)
				{
					content.a(body, new SignedData());
				}
				else
				{
					condition = !contentType.a.Equals(Oids.Pkcs7Data);
					if (!condition)
					{
						content.a(body, new DataContent());
					}
					else
					{
						condition = !contentType.a.Equals(Oids.CompressedData);
						if (!condition)
						{
							content.a(body, new DigestedData());
						}
						else
						{
							condition = !contentType.a.Equals(Oids.Pkcs7EncryptedData);
							if (!condition)
							{
								content.a(body, new EncryptedData());
							}
							else
							{
								// An unknown identifier is held rather than thrown, so content
								// stays unread and body.z() still runs before the error leaves dw.
								error = new LibraryException(224, "Unrecognized Content-Type object identifier " + contentType.a);
							}
						}
					}
				}
			}
			body.z();
			condition = error == null;
			if (!condition) throw error;
		}
	}
	// Field names as the callers use them (declaration order).
	internal ContentTypeOid a { get { return contentType; } set { contentType = value; } }
	internal ExplicitTagged b { get { return content; } set { content = value; } }
	internal bool c { get { return isBer; } set { isBer = value; } }
}
}
