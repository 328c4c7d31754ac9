using System;
namespace nsoftware.core {
	
	internal class ibp41g2 {
		
		internal int ug = 5; // 5 is null type
		internal byte[] uh = new byte[0];
		internal bool ui = true;
		internal int d = 0;
		internal bool e = true;
		
		public void  a(int type) {
			ug = type;
		}
		
		public void  b(bool check) {
			ui = check;
		}
		
		public void  a(bool value) {
			e = value;
		}
		
		public bool b() {
			return e;
		}
		
		public virtual void  dv(ibp41de encoder) {
			encoder.b(uh, ug);
		}

		// decodes the object from raw DER bytes
		public void  a(byte[] data) {
			dw(new ibp41de(data));
		}
		
		// ASN1Type streaming read from DER
		public virtual void  dw(ibp41de decoder) {
			int tag = decoder.d();
			uh = decoder.c();
			if (ui)
				a(decoder);
		}

		// encodes the ASN object
		public byte[] a() {
			ibp41de derBuffer = new ibp41de();
			dv(derBuffer);
			byte[] encoded = derBuffer.i();
			d = derBuffer.r();
			return encoded;
		}
		
		// checker methods for ASN objects
		protected internal void  a(ibp41de decoder) {
			// ignore the constructed bit
			int tag = decoder.t() & ~ 32;

			if (tag != (ug & ~ 32)) {
				throw new LibraryException(222, "ASN type mismatch. Expected: " + ug + " Found: " + decoder.y());
			}
		}
		
		protected internal void  c(ibp41de decoder) {
			if (decoder.y() != ug) {
				throw new LibraryException(222, "ASN type mismatch. Expected: " + ug + " Found: " + decoder.y());
			}
		}
		
		protected internal void  b(ibp41de decoder)
		{
			ug = decoder.t();
		}
	}
	
	// Same as ibp41g2, but takes its type from the decoded value instead of checking it
	internal class ibp41ju : ibp41g2 {
		
		public ibp41ju()
		{
			ui = false;
		}

		public override void  dw(ibp41de decoder)
		{
			base.dw(decoder);
			b(decoder);
		}
	}
	
	internal class ibp41ji : ibp41g2 {
		public ibp41ji()
		{
		}
	}
	
	//********************Integer Support********************************************
	internal class ibp41hw : ibp41g2 {
		
		internal int a = 0;
		
		public ibp41hw()
		{
			ug = 2; //INTEGER TYPE
		}

		public override void  dv(ibp41de encoder)
		{
			encoder.a(a, ug);
		}

		public override void  dw(ibp41de decoder)
		{
			a = decoder.p();
			a(decoder);
		}
	}
	
	//********************Integer (raw bytes) Support****************************************
	internal class ibp41g4 : ibp41g2 {
		
		internal byte[] a = null;
		
		public ibp41g4()
		{
			ug = 2; //INTEGER TYPE
		}

		public override void  dv(ibp41de encoder)
		{
			encoder.b(a, ug);
		}

		public override void  dw(ibp41de decoder)
		{
			a = decoder.c();
			a(decoder);
		}
	}
	
	//**********************ObjectIdentifier Support******************************
	internal class ibp41dh : ibp41g2 {
		
		internal System.String a = null;
		
		public ibp41dh()
		{
			ug = 6; //UNIVERSAL OBJECT IDENTIFIER TYPE
		}

		public override void  dv(ibp41de encoder)
		{
			encoder.a(a, ug);
		}

		public override void  dw(ibp41de decoder)
		{
			a = decoder.a();
			a(decoder);
		}
	}
	
	//**********************UTCTime Support********************************
	internal class ibp41if : ibp41g2 {
		
		internal System.String a = "";
		
		public ibp41if()
		{
			ug = 23; //UTC TIME CODE
		}

		public override void  dv(ibp41de encoder)
		{
			encoder.b(TextUtil.f(a), ug);
		}

		public override void  dw(ibp41de decoder)
		{
			a = TextUtil.b(decoder.c());
			ug = decoder.t(); //take the type from the decoded value
		}
	}
	
	//**********************HashDetail Support********************************
	internal class ibp41hi : ibp41g2 {
		
		internal byte[] a = new byte[0];
		
		public ibp41hi()
		{
			ug = 4; //UNIVERSAL OCTET STRING TYPE
		}
		
		public override void  dv(ibp41de encoder)
		{
			encoder.b(a, ug);
		}
		
		public override void  dw(ibp41de decoder)
		{
			a = decoder.c();
			a(decoder);
		}
	}
	
	//******************** BIT STRING SAFE ***********************************
	internal class ibp41ff : ibp41g2 {
		
		internal byte[] a = new byte[0];
		
		public ibp41ff()
		{
			ug = 3; //UNIVERSAL BITSTRING STRING TYPE
		}
		
		public override void  dv(ibp41de encoder)
		{
			encoder.a(a, ug);
		}
		
		public override void  dw(ibp41de decoder)
		{
			a = decoder.aa();
			a(decoder);
		}
	}
}
