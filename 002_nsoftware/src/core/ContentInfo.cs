using System;

using nsoftware.core.j2cs;


namespace nsoftware.core
{
internal class ContentInfo : ibp41g2 
{
	internal ibp41e3        contentType = new ibp41e3();
	internal ibp41ih content = new ibp41ih(160);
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
		content.a(!body.n());
		
		ibp41gl error = null;
		bool condition = content.b();
		if (!condition) {
			body.z();
		} else {
			error = null;
			condition = !contentType.a.Equals(ibp41a5.h);
			if (!condition)
			{
				content.a(body, new ibp41d1());
			}
			else
			{
				condition = !contentType.a.Equals(ibp41a5.i);
				if (!condition)
				{
					content.a(body, new SignedData());
				}
				else
				{
					condition = !contentType.a.Equals(ibp41a5.g);
					if (!condition)
					{
						content.a(body, new ibp41jp());
					}
					else
					{
						condition = !contentType.a.Equals(ibp41a5.p);
						if (!condition)
						{
							content.a(body, new DigestedData());
						}
						else
						{
							condition = !contentType.a.Equals(ibp41a5.j);
							if (!condition)
							{
								content.a(body, new EncryptedData());
							}
							else
							{
								error = new ibp41gl(224, "Unrecognized Content-Type object identifier " + contentType.a);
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
}
}
