/*
 * Provides DES as a SymmetricAlgorithm-style class with a 64-bit key and block, CBC mode and no
 * padding by default, and rejects keys that equal rows of two fixed tables. Keys set through bb,
 * including those made by GenerateKey, pass CheckKey before reaching the base class.
 * CreateEncryptor and CreateDecryptor hand the key, IV and current mode and padding to
 * DesEncryptor and DesDecryptor.
 */
using System;
using System.Security.Cryptography;

namespace nsoftware.core {

	/// <summary>
	///  An implementation of the DES (Data Encryption Standard).
	/// </summary>
	internal class DesAlgorithm : ibp41gv {

		#region Private Members

		/// <summary>
		/// Compared byte for byte against eight bytes of a key by IsWeakKey; a key must equal a row
		/// exactly to match.
		/// </summary>
		private static byte[][] WeakKeys = new byte[][] {
			new byte[] { 1, 1, 1, 1, 1, 1, 1, 1 },
			new byte[] { 254, 254, 254, 254, 254, 254, 254, 254 },
			new byte[] { 31, 31, 31, 31, 31, 31, 31, 31 },
			new byte[] { 224, 224, 224, 224, 224, 224, 224, 224 }
		};

		/// <summary>
		/// Searched the same way by IsSemiWeakKey; each row is eight bytes long, which the fixed
		/// inner loop bound of 8 relies on.
		/// </summary>
		private static byte[][] SemiWeakKeys = new byte[][] {
			new byte[] { 1, 254, 1, 254, 1, 254, 1, 254 },
			new byte[] { 254, 1, 254, 1, 254, 1, 254, 1 },
			new byte[] { 31, 224, 31, 224, 14, 241, 14, 241 },
			new byte[] { 224, 31, 224, 31, 241, 14, 241, 14 },
			new byte[] { 1, 224, 1, 224, 1, 241, 1, 241 },
			new byte[] { 224, 1, 224, 1, 241, 1, 241, 1 },
			new byte[] { 31, 254, 31, 254, 14, 254, 14, 254 },
			new byte[] { 254, 31, 254, 31, 254, 14, 254, 14 },
			new byte[] { 1, 31, 1, 31, 1, 14, 1, 14 },
			new byte[] { 31, 1, 31, 1, 14, 1, 14, 1 },
			new byte[] { 224, 254, 224, 254, 241, 254, 241, 254 },
			new byte[] { 254, 224, 254, 224, 254, 241, 254, 241 }
		};

		#endregion

		#region Public Members

		/// <summary>
		///  Constructs a new DesAlgorithm object for using the DES algorithm.
		/// </summary>
		public DesAlgorithm() {
			#region Constructor Members

			// Fill in common symmetric settings.
			this.LegalKeySizesValue = new KeySizes[1] { new KeySizes(64,64,0) };
			// Minimum and maximum are both 64 bits, so 64 is the only legal block size, as with
			// the key sizes above.
			this.LegalBlockSizesValue = new KeySizes[1] { new KeySizes(64,64,0) };
			// BlockSizeValue and FeedbackSizeValue are both 64 bits, so GenerateIV allocates 64 /
			// 8 = 8 bytes.
			this.BlockSizeValue = 64;
			this.FeedbackSizeValue = 64;
			// Fill in DES specific-information.
			this.KeySizeValue = 64;
			// CreateEncryptor and CreateDecryptor read ModeValue and PaddingValue when called, so
			// mode and padding changes made before those calls take effect.
			this.ModeValue = CipherMode.CBC;
			this.PaddingValue = PaddingMode.None;

			#endregion Constructor Members
		}

		#region SymmetricAlgorithm Override Methods

		/// <summary>
		///  Creates a symmetric decryptor object using the specified key and initialization
		///  vector (IV).
		/// </summary>
		/// <param name="rgbKey">  Byte array containing key. </param>
		/// <param name="rgbIV">   Byte array containing IV. </param>
		public override ICryptoTransform CreateDecryptor(byte[] rgbKey, byte[] rgbIV) {
			#region CreateDecryptor Members

			// Create decryption class.
			return new DesDecryptor(
				rgbKey, rgbIV, this.ModeValue, this.PaddingValue);

			#endregion CreateDecryptor Members
		}

		/// <summary>
		///  Creates a symmetric encyrptor object using the specified key and initialization
		///  vector (IV). 
		/// </summary>
		/// <param name="rgbKey">  Byte array containing key. </param>
		/// <param name="rgbIV">   Byte array containing IV. </param>
		public override ICryptoTransform CreateEncryptor(byte[] rgbKey, byte[] rgbIV) {
			#region CreateEncryptor Members

			// Create encryption class.
			return new DesEncryptor(
				rgbKey, rgbIV, this.ModeValue, this.PaddingValue);

			#endregion CreateEncryptor Members
		}

		/// <summary>
		///  Generates a random key.
		/// </summary>
		public override void GenerateKey() {
			#region GenerateKey Members

			// Allocate bytes for key.
			byte[] tmpKey = new byte[this.KeySizeValue / 8];
			// Create secure random number generator.
			RandomNumberGenerator rngSecure = RandomNumberGenerator.Create();
			// Fill in key.
			rngSecure.GetBytes(tmpKey);

			// Assign key.
			this.bb(tmpKey);

			#endregion GenerateKey Members
		}

		/// <summary>
		///  Generates a random initialization vector (IV).
		/// </summary>
		public override void GenerateIV() {
			#region GenerateIV Members

			// Allocate bytes for IV.
			byte[] tmpIV = new byte[this.FeedbackSizeValue / 8];
			// Create secure random number generator.
			RandomNumberGenerator rngSecure = RandomNumberGenerator.Create();
			// Fill in IV.
			rngSecure.GetBytes(tmpIV);

			// Assign IV.
			this.c(tmpIV);

			#endregion GenerateIV Members
		}

		/// <summary>
		///  Sets the secret key (symmetric key) to be used.
		/// </summary>
		/// <param name="A_0">    Secret key. </param>
		public override void bb(byte[] A_0) {
			#region KeyValue Member

			// Check for weak and semi-weak keys.
			CheckKey(A_0, 0);

			// Invoke base-class method.
			base.bb(A_0);

			#endregion KeyValue Member
		}

		#endregion

		#region Key Validation Methods

		/// <summary>
		/// A_1 is the offset of the eight key bytes within A_0, so a key stored at offset 8 in a
		/// 24-byte buffer is checked with A_1 = 8; A_0 must hold A_1 + 8 bytes or a matching prefix
		/// runs past its end. Weak keys are tested first, which only decides which message is
		/// thrown.
		/// </summary>
		protected static void CheckKey(byte[] A_0, int A_1) {
			#region Member

			if (IsWeakKey(A_0, A_1)) {
				throw new CryptographicException("Attempt to set key with weak key");
			}
			if (IsSemiWeakKey(A_0, A_1)) {
				throw new CryptographicException("Attempt to set key with semi weak key");
			}

			#endregion Member
		}

		public static bool IsSemiWeakKey(byte[] A_0) {
			#region Member

			// Invoke other.
			return IsSemiWeakKey(A_0, 0);

			#endregion Member
		}

		/// <summary>
		/// Scans the rows in order and returns true on the first full match; a key matching no row
		/// returns false after all twelve rows.
		/// </summary>
		public static bool IsSemiWeakKey(byte[] A_0, int A_1) {
			#region Member

			// Loop through sets.
			for (int l_Idx = 0; l_Idx < SemiWeakKeys.Length; l_Idx++) {
				// Loop through individual bytes, while they are equal.
				int l_InnerIdx;
				// The loop stops at the first differing byte, so l_InnerIdx reaches 8 only when
				// all eight bytes match; a key that equals a row in its first four bytes but
				// differs at the fifth leaves l_InnerIdx at 4.
				for (l_InnerIdx = 0; l_InnerIdx < 8; l_InnerIdx++) {
					if (SemiWeakKeys[l_Idx][l_InnerIdx] != A_0[l_InnerIdx + A_1]) {
						break;
					}
				}

				// If all matched, it's a semi-weak key.
				if (l_InnerIdx == 8) {
					return true;
				}
			}
			return false;
			#endregion Member
		}

		public static bool IsWeakKey(byte[] A_0) {
			#region Member

			// Invoke other.
			return IsWeakKey(A_0, 0);

			#endregion Member
		}

		/// <summary>
		/// The same scan as IsSemiWeakKey, over the four rows of WeakKeys, reading A_0 from offset
		/// A_1.
		/// </summary>
		public static bool IsWeakKey(byte[] A_0, int A_1) {
			#region Member

			// Loop through sets.
			for (int l_Idx = 0; l_Idx < WeakKeys.Length; l_Idx++) {
				// Loop through individual bytes, while they are equal.
				int l_InnerIdx;
				for (l_InnerIdx = 0; l_InnerIdx < 8; l_InnerIdx++) {
					if (WeakKeys[l_Idx][l_InnerIdx] != A_0[l_InnerIdx + A_1]) {
						break;
					}
				}

				// If all matched, it's a weak key.
				if (l_InnerIdx == 8) {
					return true;
				}
			}
			return false;
			#endregion Member
		}
		#endregion

		#endregion
	}
}
