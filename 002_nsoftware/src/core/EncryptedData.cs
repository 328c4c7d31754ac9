namespace nsoftware.core
{
internal class EncryptedData : ibp41g2 
{
	internal ibp41eb version = new ibp41eb();
	internal ibp41h5 encryptedContentInfo = new ibp41h5();
	public EncryptedData()
	{
		ug = 48;
	}

	public override void dv(ibp41de output)
	{
		ibp41de body = new ibp41de();
		version.dv(body);
		encryptedContentInfo.dv(body);
		body.b(ug);
		output.a(body.i(), body.m(), body.r(), body.o());
	}

	public override void dw(ibp41de input)
	{
		ibp41de body = input.x();
		c(body);
		version.dw(body);
		encryptedContentInfo.dw(body);
		body.z();
	}
}
}
