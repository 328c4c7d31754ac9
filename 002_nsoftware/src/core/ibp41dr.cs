/*
 * Turns plain parameter holders into RSA and DSA key objects. ibp41jl.a picks a factory by
 * algorithm name, and the factory's c turns a public spec into a key while d turns a private spec
 * into one, checking the spec's type first. Each key object copies its ibp41fs values out of the
 * spec and compares by value in Equals. In c2 each key also builds a DER encoding from nested
 * ibp41de encoders, each encoder's output becoming tagged content of the next.
 */
using System;
namespace nsoftware.core {
	internal abstract class ibp41jl {
		
		public abstract ibp41lg c(ibp41b8 spec);
		
		public abstract ibp41j6 d(ibp41b8 spec);
		
		protected System.String tm = null;
		
		protected ibp41jl(System.String provider) {
			tm = provider;
		}
		
		/// <summary>
		/// Same as the two-argument form with a null provider.
		/// </summary>
		public static ibp41jl a(System.String algorithm) {
			return a(algorithm, null);
		}
		
		public static ibp41jl a(System.String algorithm, System.String provider) {
			// Names are matched exactly and case-sensitively, so "rsa" falls through to the
			// exception, and a null algorithm throws before any match.
			if (algorithm.Equals("RSA")) {
				return new ibp41dr(provider);
			}
			else if (algorithm.Equals("DSA")) {
				return new ibp41ah(provider);
			}
			else {
				throw new System.Exception("Unknown private key algorithm: " + algorithm);
			}
		}
	}
	
	/// <summary>
	/// RSA public spec: a() is the modulus and b() the public exponent, read by RsaPublicKey.
	/// </summary>
	internal class ibp41cc : ibp41b8 {
		
		private ibp41fs modulus = null;
		private ibp41fs publicExponent = null;
		
		public ibp41cc(ibp41fs modulus, ibp41fs publicExponent) {
			this.modulus = modulus;
			this.publicExponent = publicExponent;
		}
		
		public ibp41fs a() {
			return modulus;
		}
		
		public ibp41fs b() {
			return publicExponent;
		}
	}
	
	/// <summary>
	/// RSA private spec with modulus g() and private exponent h(); ibp41fl extends it, so d()
	/// accepts either form.
	/// </summary>
	internal class ibp41ct : ibp41b8 {
		
		private ibp41fs modulus = null;
		private ibp41fs privateExponent = null;
		
		public ibp41ct(ibp41fs modulus, ibp41fs privateExponent) {
			this.modulus = modulus;
			this.privateExponent = privateExponent;
		}
		
		public ibp41fs g() {
			return modulus;
		}
		
		public ibp41fs h() {
			return privateExponent;
		}
	}
	
	/// <summary>
	/// Full CRT private spec. Note the accessor letters: b() is primeP and a() is primeQ, unlike
	/// ibp41cc where a() is the modulus.
	/// </summary>
	internal class ibp41fl : ibp41ct {
		
		private ibp41fs publicExponent = null;
		private ibp41fs primeP = null;
		private ibp41fs primeQ = null;
		private ibp41fs primeExponentP = null;
		private ibp41fs primeExponentQ = null;
		private ibp41fs crtCoefficient = null;
		
		public ibp41fl(ibp41fs modulus, ibp41fs publicExponent, ibp41fs privateExponent, ibp41fs primeP, ibp41fs primeQ, ibp41fs primeExponentP, ibp41fs primeExponentQ, ibp41fs crtCoefficient) : base(modulus, privateExponent) {
			this.publicExponent = publicExponent;
			this.primeP = primeP;
			this.primeQ = primeQ;
			this.primeExponentP = primeExponentP;
			this.primeExponentQ = primeExponentQ;
			this.crtCoefficient = crtCoefficient;
		}

		public ibp41fs f() {
			return publicExponent;
		}
		
		public ibp41fs b() {
			return primeP;
		}
		
		public ibp41fs a() {
			return primeQ;
		}
		
		public ibp41fs d() {
			return primeExponentP;
		}
		
		public ibp41fs e() {
			return primeExponentQ;
		}
		
		public ibp41fs c() {
			return crtCoefficient;
		}
	}
	
	internal class ibp41dr : ibp41jl {
		
		internal ibp41dr(System.String provider) : base(provider) {
		}
		
		public override ibp41lg c(ibp41b8 spec) {
			if (!((spec is ibp41cc))) {
				throw new System.Exception("KeySpec must be an RSA public key spec.");
			}
			return new ibp41dr.RsaPublicKey((ibp41cc) spec);
		}
		
		/// <summary>
		/// A CRT spec is also an ibp41ct, so ibp41fl must be tested before the plain fallback; with
		/// the order reversed the CRT values would be dropped.
		/// </summary>
		public override ibp41j6 d(ibp41b8 spec) {
			if (!((spec is ibp41ct))) {
				throw new System.Exception("KeySpec must be an RSA public key spec.");
			}
			if (((spec is ibp41fl))) {
				return new ibp41dr.RsaCrtPrivateKey((ibp41fl) spec);
			}
			else {
				return new ibp41dr.RsaPrivateKey((ibp41ct) spec);
			}
		}
		
		private class RsaPublicKey : IKeyedValueSource {
			private ibp41fs modulus = null;
			private ibp41fs publicExponent = null;
			internal RsaPublicKey(ibp41cc spec) {
				modulus = spec.a();
				publicExponent = spec.b();
			}
			public ibp41fs a() {
				return publicExponent;
			}
			public ibp41fs bk() {
				return modulus;
			}
			/// <summary>
			/// Builds the algorithm part from the rsaEncryption OID, then writes modulus and
			/// exponent from l() with tag 2 (INTEGER), and finally nests both in the outer
			/// encoding.
			/// </summary>
			public byte[] c2() {
				ibp41de oid = new ibp41de();
				oid.b("1.2.840.113549.1.1.1");
				oid.h();
				byte[] OIDBytes = oid.i();
				oid = new ibp41de();
				oid.b(modulus.l(), 2);
				oid.b(publicExponent.l(), 2);
				oid.u();
				byte[] sequenceData = oid.i();
				//BIT STRING Contents must be prepended with a 0
				byte[] sequenceData2 = new byte[sequenceData.Length + 1];
				System.Array.Copy(sequenceData, 0, sequenceData2, 1, sequenceData.Length);
				// The leading byte is the DER count of unused bits in the last byte, zero here
				// because the content is whole bytes.
				sequenceData2[0] = 0;
				//Wrap them in the public key info SEQUENCE
				oid = new ibp41de();
				// Tag 48 is SEQUENCE and 3 is BIT STRING, giving the SubjectPublicKeyInfo shape of
				// an algorithm SEQUENCE followed by a BIT STRING.
				oid.b(OIDBytes, 48);
				oid.b(sequenceData2, 3);
				oid.u();
				return oid.i();
			}
			public override int GetHashCode() {
				return base.GetHashCode();
			}
			/// <summary>
			/// Matches any IKeyedValueSource whose bk() and a() equal this modulus and exponent, so
			/// keys built by other code can compare equal.
			/// </summary>
			public override bool Equals(object obj) {
				if (!(obj is IKeyedValueSource))
					return false;
				
				IKeyedValueSource Spec = (IKeyedValueSource) obj;
				if (Spec.bk().Equals(modulus) && Spec.a().Equals(publicExponent))
					return true;
				
				return false;
			}
		}
		
		private class RsaPrivateKey : IEntryValueSource {
			private ibp41fs modulus = null;
			private ibp41fs privateExponent = null;
			internal RsaPrivateKey(ibp41ct spec) {
				modulus = spec.g();
				privateExponent = spec.h();
			}
			
			public ibp41fs bj() {
				return privateExponent;
			}

			public ibp41fs bk() {
				return modulus;
			}

			/// <summary>
			/// Callers get null here; only the CRT form produces an encoding.
			/// </summary>
			public byte[] c2() {
				return null;
			}
			public override int GetHashCode() {
				return base.GetHashCode();
			}
			public override bool Equals(object obj) {
				// Equal when modulus and private exponent both match.
				if (!(obj is IEntryValueSource))
					return false;

				IEntryValueSource Spec = (IEntryValueSource) obj;
				if (Spec.bk().Equals(modulus) && Spec.bj().Equals(privateExponent))
					return true;

				return false;
			}
		}
		
		private class RsaCrtPrivateKey : IExtendedValueSource {
			private ibp41fs modulus = null;
			private ibp41fs privateExponent = null;
			private ibp41fs publicExponent = null;
			private ibp41fs primeP = null;
			private ibp41fs primeQ = null;
			private ibp41fs primeExponentP = null;
			private ibp41fs primeExponentQ = null;
			private ibp41fs crtCoefficient = null;
			internal RsaCrtPrivateKey(ibp41fl spec) {
				modulus = spec.g();
				privateExponent = spec.h();
				publicExponent = spec.f();
				primeP = spec.b();
				primeQ = spec.a();
				primeExponentP = spec.d();
				primeExponentQ = spec.e();
				crtCoefficient = spec.c();
			}
			
			public ibp41fs bd() {
				return publicExponent;
			}
			
			public ibp41fs be() {
				return primeP;
			}
			
			public ibp41fs bf() {
				return primeQ;
			}
			
			public ibp41fs bg() {
				return primeExponentP;
			}
			
			public ibp41fs bh() {
				return primeExponentQ;
			}
			
			public ibp41fs bi() {
				return crtCoefficient;
			}
			
			public ibp41fs bj() {
				return privateExponent;
			}
			
			public ibp41fs bk() {
				return modulus;
			}
			
			/// <summary>
			/// After c(0), the eight values are written as INTEGERs in the RSAPrivateKey order n,
			/// e, d, p, q, dP, dQ, qInv.
			/// </summary>
			public byte[] c2() {
				ibp41de oid = new ibp41de();
				oid.b("1.2.840.113549.1.1.1");
				oid.h();
				byte[] OIDBytes = oid.i();
				oid = new ibp41de();
				oid.c(0);
				oid.b(modulus.l(), 2);
				oid.b(publicExponent.l(), 2);
				oid.b(privateExponent.l(), 2);
				oid.b(primeP.l(), 2);
				oid.b(primeQ.l(), 2);
				oid.b(primeExponentP.l(), 2);
				oid.b(primeExponentQ.l(), 2);
				oid.b(crtCoefficient.l(), 2);
				oid.u();
				byte[] sequenceData = oid.i();
				/* The key SEQUENCE is wrapped in an OctetString */
				oid = new ibp41de();
				// The outer encoding also starts with c(0), then the algorithm SEQUENCE, then the
				// key bytes under tag 4 (OCTET STRING), which is the PKCS#8 PrivateKeyInfo layout.
				oid.c(0);
				oid.b(OIDBytes, 48);
				oid.b(sequenceData, 4);
				oid.u();
				return oid.i();
			}
			public override int GetHashCode() {
				return base.GetHashCode();
			}
			public override bool Equals(object obj) {
				if (!(obj is IExtendedValueSource))
					return false;

				IExtendedValueSource Spec = (IExtendedValueSource) obj;
				// All eight values must match; a difference in any one makes the keys unequal.
				if (Spec.bk().Equals(modulus) && Spec.bd().Equals(publicExponent) && Spec.bj().Equals(privateExponent) && Spec.be().Equals(primeP) && Spec.bf().Equals(primeQ) && Spec.bg().Equals(primeExponentP) && Spec.bh().Equals(primeExponentQ) && Spec.bi().Equals(crtCoefficient))
					return true;

				return false;
			}
		}
	}
	
	/// <summary>
	/// DSA public spec: b() is the public value, d() the prime, a() the subprime and c() the
	/// generator.
	/// </summary>
	internal class ibp41ej : ibp41b8 {
		private ibp41fs publicValue = null;
		private ibp41fs prime = null;
		private ibp41fs subprime = null;
		private ibp41fs generator = null;
		public ibp41ej(ibp41fs publicValue, ibp41fs prime, ibp41fs subprime, ibp41fs generator) {
			this.publicValue = publicValue;
			this.prime = prime;
			this.subprime = subprime;
			this.generator = generator;
		}
		public ibp41fs b() {
			return publicValue;
		}
		public ibp41fs d() {
			return prime;
		}
		public ibp41fs a() {
			return subprime;
		}
		public ibp41fs c() {
			return generator;
		}
	}
	
	/// <summary>
	/// DSA private spec with the same accessor layout as ibp41ej, with b() holding the private
	/// value.
	/// </summary>
	internal class ibp41dz : ibp41b8 {
		private ibp41fs privateValue = null;
		private ibp41fs prime = null;
		private ibp41fs subprime = null;
		private ibp41fs generator = null;
		public ibp41dz(ibp41fs privateValue, ibp41fs prime, ibp41fs subprime, ibp41fs generator) {
			this.privateValue = privateValue;
			this.prime = prime;
			this.subprime = subprime;
			this.generator = generator;
		}
		public ibp41fs b() {
			return privateValue;
		}
		public ibp41fs d() {
			return prime;
		}
		public ibp41fs a() {
			return subprime;
		}
		public ibp41fs c() {
			return generator;
		}
	}
	
	internal class ibp41ah : ibp41jl {
		internal ibp41ah(System.String provider) : base(provider) {
		}
		public override ibp41lg c(ibp41b8 spec) {
			if (!((spec is ibp41ej))) {
				throw new System.Exception("KeySpec must be a DSA public key spec.");
			}
			return new ibp41ah.DsaPublicKey((ibp41ej) spec);
		}
		public override ibp41j6 d(ibp41b8 spec) {
			if (!((spec is ibp41dz))) {
				throw new System.Exception("KeySpec must be a DSA public key spec.");
			}
			return new ibp41ah.DsaPrivateKey((ibp41dz) spec);
		}
		/// <summary>
		/// Shared holder for the DSA domain values: cx() is the prime, cy() the subprime and cz()
		/// the generator.
		/// </summary>
		private class DsaParameters : IValueGroup {
			private ibp41fs prime = null;
			private ibp41fs subprime = null;
			private ibp41fs generator = null;
			internal DsaParameters(ibp41fs prime, ibp41fs subprime, ibp41fs generator) {
				this.prime = prime;
				this.subprime = subprime;
				this.generator = generator;
			}
			public ibp41fs cx() {
				return prime;
			}
			public ibp41fs cy() {
				return subprime;
			}
			public ibp41fs cz() {
				return generator;
			}
		}
		private class DsaPublicKey : IGroupedValueSource {
			private ibp41fs publicValue = null;
			private IValueGroup parameters = null;
			internal DsaPublicKey(ibp41ej spec) {
				publicValue = spec.b();
				// Both DSA key types build their parameters from d(), a() and c() in the same
				// order, so Equals can compare them field by field.
				parameters = new ibp41ah.DsaParameters(spec.d(), spec.a(), spec.c());
			}
			public ibp41fs c0() {
				return publicValue;
			}
			public IValueGroup c1() {
				return parameters;
			}
			/// <summary>
			/// The prime, subprime and generator go in as three INTEGERs, and their bytes are then
			/// wrapped as a SEQUENCE placed after the DSA OID.
			/// </summary>
			public byte[] c2() {
				ibp41de der = new ibp41de();
				der.b(parameters.cx().l(), 2);
				der.b(parameters.cy().l(), 2);
				der.b(parameters.cz().l(), 2);
				byte[] paramsBytes = der.i();
				der = new ibp41de();
				der.b("1.2.840.10040.4.1"); //dsaAlgOid
				// Together the OID and this SEQUENCE form the algorithm part, which is itself
				// tagged 48 again in the outer encoding.
				der.b(paramsBytes, 48);
				byte[] OIDBytes = der.i();
				der = new ibp41de();
				// The public value is a single INTEGER, carried as the BIT STRING content.
				der.b(publicValue.l(), 2);
				byte[] BSBytes = der.i();
				//BIT STRING Contents must be prepended with a 0
				byte[] BSBytes2 = new byte[BSBytes.Length + 1];
				System.Array.Copy(BSBytes, 0, BSBytes2, 1, BSBytes.Length);
				BSBytes2[0] = 0;
				//Wrap them in the PublicKeyInfo SEQUENCE
				der = new ibp41de();
				der.b(OIDBytes, 48);
				der.b(BSBytes2, 3);
				der.u();
				return der.i();
			}
			public override int GetHashCode() {
				return base.GetHashCode();
			}
			public override bool Equals(object obj) {
				if (!(obj is IGroupedValueSource))
					return false;
				
				IGroupedValueSource Spec = (IGroupedValueSource) obj;
				IValueGroup Pms = Spec.c1();
				// Equal only when all three parameters and the public value match.
				if (Pms.cx().Equals(parameters.cx()) && Pms.cy().Equals(parameters.cy()) && Pms.cz().Equals(parameters.cz()) && Spec.c0().Equals(publicValue))
					return true;
				
				return false;
			}
		}
		private class DsaPrivateKey : ICompositeValueSource {
			private ibp41fs privateValue = null;
			private IValueGroup parameters = null;
			internal DsaPrivateKey(ibp41dz spec) {
				privateValue = spec.b();
				parameters = new ibp41ah.DsaParameters(spec.d(), spec.a(), spec.c());
			}
			public ibp41fs cn() {
				return privateValue;
			}
			public IValueGroup c1() {
				return parameters;
			}
			/// <summary>
			/// The algorithm part is built the same way as for the public key; the private INTEGER
			/// goes under tag 4 after a leading c(0).
			/// </summary>
			public byte[] c2() {
				ibp41de der = new ibp41de();
				der.b(parameters.cx().l(), 2);
				der.b(parameters.cy().l(), 2);
				der.b(parameters.cz().l(), 2);
				byte[] paramsBytes = der.i();
				der = new ibp41de();
				der.b("1.2.840.10040.4.1"); //dsaAlgOid
				der.b(paramsBytes, 48);
				byte[] OIDBytes = der.i();
				der = new ibp41de();
				der.b(privateValue.l(), 2);
				byte[] OSBytes = der.i();
				/* The private value is wrapped in an OctetString */
				der = new ibp41de();
				der.c(0);
				der.b(OIDBytes, 48);
				der.b(OSBytes, 4);
				der.u();
				return der.i();
			}
			public override int GetHashCode() {
				return base.GetHashCode();
			}
			public override bool Equals(object obj) {
				if (!(obj is ICompositeValueSource))
					return false;
				
				ICompositeValueSource Spec = (ICompositeValueSource) obj;
				IValueGroup Pms = Spec.c1();
				// Equal only when all three parameters and the private value match.
				if (Pms.cx().Equals(parameters.cx()) && Pms.cy().Equals(parameters.cy()) && Pms.cz().Equals(parameters.cz()) && Spec.cn().Equals(privateValue))
					return true;
				
				return false;
			}
		}
	}
}
