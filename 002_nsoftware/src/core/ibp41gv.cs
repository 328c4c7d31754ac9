using System;
using System.Security.Cryptography;

namespace nsoftware.core {

	/// <summary>
	///  Base of the DES family: the Key and IV properties go through the overridable
	///  setters bb (key) and c (IV), so that subclasses can check the key they are given.
	/// </summary>
	internal abstract class ibp41gv : SymmetricAlgorithm {

		public override byte[] Key {
			get {
				if (KeyValue == null) GenerateKey();
				return (byte[])KeyValue.Clone();
			}
			set { bb(value); }
		}

		public override byte[] IV {
			get {
				if (IVValue == null) GenerateIV();
				return (byte[])IVValue.Clone();
			}
			set { c(value); }
		}

		/// <summary>
		///  Sets the secret key.
		/// </summary>
		public virtual void bb(byte[] A_0) {
			if (A_0 == null) throw new ArgumentNullException("value");
			if (!ValidKeySize(A_0.Length * 8)) throw new CryptographicException("Specified key is not a valid size for this algorithm.");
			KeyValue = (byte[])A_0.Clone();
			KeySizeValue = A_0.Length * 8;
		}

		/// <summary>
		///  Sets the initialization vector.
		/// </summary>
		public virtual void c(byte[] A_0) {
			if (A_0 == null) throw new ArgumentNullException("value");
			if (A_0.Length != BlockSizeValue / 8) throw new CryptographicException("Specified initialization vector (IV) does not match the block size for this algorithm.");
			IVValue = (byte[])A_0.Clone();
		}
	}
}
