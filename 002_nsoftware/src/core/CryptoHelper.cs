/*
 * Wraps property setters and getters of the .NET cryptography classes in static methods, and
 * creates and drives hash and public-key algorithm objects from a name and a flag. The last bool
 * passed to the create, sign, verify, encrypt and decrypt methods selects the
 * CryptoServiceProvider classes when true and ManagedRsa or ManagedDsa when false. Every
 * public-key method builds a fresh algorithm object through CreateAsymmetricAlgorithm and imports
 * the given parameters before use. Key parameters arrive as an Object and are dispatched on
 * whether they box RSAParameters or DSAParameters, while the short a and b overloads forward
 * unchanged to the named methods.
 */
using System;
using System.Security.Cryptography;

namespace nsoftware.core {
	/// <summary>
	///  A set of static helper methods wrapping common operations on the .NET cryptography classes.
	/// </summary>
	internal class CryptoHelper {
		#region Static Operator Methods

		// Unsigned right-shift.
		// Names as the callers use them.
		public static void a(SymmetricAlgorithm A_0, CipherMode A_1) { SetMode(A_0, A_1); }
		public static void a(SymmetricAlgorithm A_0, PaddingMode A_1) { SetPadding(A_0, A_1); }
		/// <summary>
		/// b with these parameter types sets the IV, while a with the same types on the next line
		/// sets the key; the two differ only by name, so a mixed-up call still compiles and swaps
		/// key and IV.
		/// </summary>
		public static void b(SymmetricAlgorithm A_0, byte[] A_1) { SetIV(A_0, A_1); }
		public static void a(SymmetricAlgorithm A_0, byte[] A_1) { SetKey(A_0, A_1); }
		public static void a(KeyedHashAlgorithm A_0, byte[] A_1) { SetKey(A_0, A_1); }
		public static void a(AsymmetricAlgorithm A_0, int A_1) { SetKeySize(A_0, A_1); }
		public static int b(HashAlgorithm A_0) { return GetHashSize(A_0); }
		public static byte[] a(HashAlgorithm A_0) { return GetHash(A_0); }
		public static HashAlgorithm b(string A_0, bool A_1) { return CreateHashAlgorithm(A_0, A_1); }
		public static AsymmetricAlgorithm a(string A_0, bool A_1) { return CreateAsymmetricAlgorithm(A_0, A_1); }
		public static byte[] a(Object A_0, byte[] A_1, string A_2, bool A_3) { return SignHash(A_0, A_1, A_2, A_3); }
		public static bool a(Object A_0, byte[] A_1, byte[] A_2, string A_3, bool A_4) { return VerifyHash(A_0, A_1, A_2, A_3, A_4); }
		public static byte[] a(Object A_0, byte[] A_1, bool A_2) { return Encrypt(A_0, A_1, A_2); }
		public static byte[] a(Object A_0, byte[] A_1, bool A_2, bool A_3) { return Decrypt(A_0, A_1, A_2, A_3); }
		public static byte[] a(ibp41fs A_0) { return GetKeyBytes(A_0); }
		public static bool a(KeySizes[] A_0, int A_1) { return IsLegalSize(A_0, A_1); }
		public static void a(KeySizes[] A_0) { ThrowInvalidSize(A_0); }

		/// <summary>
		/// Casting to uint makes &gt;&gt; fill with zero bits instead of copying the sign bit:
		/// UnsignedShiftRight(-8, 1) shifts 0xFFFFFFF8 to 0x7FFFFFFC, giving 2147483644 where -8
		/// &gt;&gt; 1 gives -4. As with any C# int shift, only the low five bits of A_1 count.
		/// </summary>
		public static int UnsignedShiftRight(int A_0, int A_1) {
			return (int)(((uint)A_0) >> A_1);
		}

		// Unsigned right-shift.
		public static long UnsignedShiftRight(long A_0, int A_1) {
			// The same zero-filling shift on 64 bits; only the low six bits of A_1 count, so a
			// shift of 64 returns A_0 unchanged.
			return (long)(((ulong)A_0) >> A_1);
		}

		#endregion

		#region Emulation Methods for SymmetricAlgorithm

		public static void SetMode(SymmetricAlgorithm A_0, CipherMode A_1) {
			A_0.Mode = A_1;
		}

		public static void SetPadding(SymmetricAlgorithm A_0, PaddingMode A_1) {
			A_0.Padding = A_1;
		}

		public static void SetIV(SymmetricAlgorithm A_0, byte[] A_1) {
			A_0.IV = A_1;
		}

		public static void SetKey(SymmetricAlgorithm A_0, byte[] A_1) {
			A_0.Key = A_1;
		}

		#endregion

		#region Emulation Methods for AsymmetricAlgorithm

		public static void SetKeySize(AsymmetricAlgorithm A_0, int A_1) {
			A_0.KeySize = A_1;
		}

		#endregion

		public static int GetHashSize(HashAlgorithm A_0) {
			return A_0.HashSize;
		}

		public static byte[] GetHash(HashAlgorithm A_0) {
			return A_0.Hash;
		}

		#region Emulation Methods for KeyedHashAlgorithm

		public static void SetKey(KeyedHashAlgorithm A_0, byte[] A_1) {
			A_0.Key = A_1;
		}

		#endregion

		#region Methods for Hash Algorithms

		public static HashAlgorithm CreateHashAlgorithm(string A_0, bool A_1) {
			// Lowercasing makes the name case-insensitive, so "SHA1" and "sha1" both match; a null
			// name throws NullReferenceException here.
			string l_Type = A_0.ToLower();
			// With A_1 true only sha1 is accepted, and its provider class is loaded by type name
			// through reflection rather than constructed directly; every other name throws
			// CryptographicException.
			if (A_1) {
				if (l_Type.Equals("sha1")) {
					return (HashAlgorithm)Activator.CreateInstance(Type.GetType("System.Security.Cryptography.SHA1CryptoServiceProvider"));
				} else {
					throw new CryptographicException("Hash algorithm \"" + A_0 + "\" is not supported in FIPS compliance mode.");
				}
			} else {
				if (l_Type.Equals("sha1")) {
					return new SHA1CryptoServiceProvider();
				} else if (l_Type.Equals("md2")) {
					return new ibp41ij();
				} else if (l_Type.Equals("md4")) {
					return new Md4();
				} else if (l_Type.Equals("md5")) {
					return new MD5CryptoServiceProvider();
				} else if (l_Type.Equals("md5sha1")) {
					return new Md5Sha1();
				} else {
					// Unknown names without the flag throw LibraryException with code 202 rather
					// than CryptographicException, so the exception type a caller must catch
					// depends on A_1.
					throw new LibraryException(202, "Hash algorithm \"" + A_0 + "\" is not supported.");
				}
			}
		}

		#endregion

		#region Methods for Asymmetric Algorithms

		/// <summary>
		/// The flag picks the implementation family, and SignHash, VerifyHash, Encrypt and Decrypt
		/// branch on the runtime type of the object returned here, so each call must keep returning
		/// one of these four classes.
		/// </summary>
		public static AsymmetricAlgorithm CreateAsymmetricAlgorithm(string A_0, bool A_1) {
			string l_Type = A_0.ToLower();
			if (A_1) {
				if (l_Type.Equals("rsa")) {
					return new RSACryptoServiceProvider();
				} else if (l_Type.Equals("dsa")) {
					return new DSACryptoServiceProvider();
				} else {
					throw new CryptographicException("Asymmetric algorithm \"" + A_0 + "\" is not supported in FIPS compliance mode.");
				}
			} else {
				if (l_Type.Equals("rsa")) {
					return new ManagedRsa(false);
				} else if (l_Type.Equals("dsa")) {
					return new ManagedDsa(false);
				} else {
					throw new CryptographicException("Asymmetric algorithm \"" + A_0 + "\" is not supported.");
				}
			}
		}

		#endregion

		#region Methods for Asymmetric Encryption and Decryption

		/// <summary>
		/// A_0 must box RSAParameters or DSAParameters; A_1 is the hash to sign and A_2 is handed
		/// on as the hash algorithm string. Each call creates and discards its own key object.
		/// </summary>
		public static byte[] SignHash(Object A_0, byte[] A_1, string A_2, bool A_3) {
			if (A_0 is RSAParameters) {
				RSA l_Key = (RSA)CreateAsymmetricAlgorithm("RSA", A_3);
				// Importing through the RSA base class serves both families, so the import comes
				// before the type check; the DSA branch below imports on the concrete type
				// instead.
				l_Key.ImportParameters((RSAParameters)A_0);
				if (l_Key is RSACryptoServiceProvider) {
					return ((RSACryptoServiceProvider)l_Key).SignHash(A_1, A_2);
				} else {
					return ((ManagedRsa)l_Key).a(A_1, A_2);
				}
			} else if (A_0 is DSAParameters) {
				AsymmetricAlgorithm l_Key = CreateAsymmetricAlgorithm("DSA", A_3);
				if (l_Key is DSACryptoServiceProvider) {
					DSACryptoServiceProvider l_DSAKey = (DSACryptoServiceProvider)l_Key;
					l_DSAKey.ImportParameters((DSAParameters)A_0);
					return l_DSAKey.SignHash(A_1, A_2);
				} else {
					ManagedDsa l_DSAKey = (ManagedDsa)l_Key;
					l_DSAKey.ImportParameters((DSAParameters)A_0);
					return l_DSAKey.a(A_1, A_2);
				}
			} else {
				// A null A_0 fails both type tests and throws NullReferenceException from ToString
				// instead of this CryptographicException.
				throw new CryptographicException("Cannot use \"" + A_0.ToString() + "\" algorithm for data signing.");
			}
		}

		/// <summary>
		/// A_1 is the signature and A_2 the hash, so they are passed swapped into VerifyHash(hash,
		/// name, signature). Any CryptographicException, such as from unusable key parameters,
		/// becomes false instead of propagating.
		/// </summary>
		public static bool VerifyHash(Object A_0, byte[] A_1, byte[] A_2, string A_3, bool A_4) {
			try {
				if (A_0 is RSAParameters) {
					RSA l_Key = (RSA)CreateAsymmetricAlgorithm("RSA", A_4);
					l_Key.ImportParameters((RSAParameters)A_0);
					if (l_Key is RSACryptoServiceProvider) {
						return ((RSACryptoServiceProvider)l_Key).VerifyHash(A_2, A_3, A_1);
					} else {
						return ((ManagedRsa)l_Key).a(A_2, A_3, A_1);
					}
				} else {
					// Every A_0 that is not RSAParameters takes this branch and is cast to
					// DSAParameters; an object of another type fails that cast with
					// InvalidCastException, which the catch below does not turn into false.
					AsymmetricAlgorithm l_Key = CreateAsymmetricAlgorithm("DSA", A_4);
					if (l_Key is DSACryptoServiceProvider) {
						DSACryptoServiceProvider l_DSAKey = (DSACryptoServiceProvider)l_Key;
						l_DSAKey.ImportParameters((DSAParameters)A_0);
						return l_DSAKey.VerifyHash(A_2, A_3, A_1);
					} else {
						ManagedDsa l_DSAKey = (ManagedDsa)l_Key;
						l_DSAKey.ImportParameters((DSAParameters)A_0);
						return l_DSAKey.a(A_2, A_3, A_1);
					}
				}
			} catch (CryptographicException) {
				return false;
			}
		}

		public static byte[] Encrypt(Object A_0, byte[] A_1, bool A_2) {
			string l_Type = "UNKNOWN";
			if (A_0 is RSAParameters) {
				l_Type = "RSA";
				RSA l_Key = (RSA)CreateAsymmetricAlgorithm(l_Type, A_2);
				l_Key.ImportParameters((RSAParameters)A_0);
				if (l_Key is RSACryptoServiceProvider) {
					// The false argument selects PKCS #1 v1.5 padding rather than OAEP on the
					// provider path; the managed path passes the input to EncryptValue.
					return ((RSACryptoServiceProvider)l_Key).Encrypt(A_1, false);
				} else {
					return ((ManagedRsa)l_Key).EncryptValue(A_1);
				}
			} else {
				if (A_0 is DSAParameters) {
					l_Type = "DSA";
				}
				// l_Type only feeds the message: DSAParameters report "DSA" and anything else
				// "UNKNOWN", and both throw.
				throw new CryptographicException("Algorithm \"" + l_Type + "\" cannot be used to for public-key data encryption.");
			}
		}

		/// <summary>
		/// A_2 is the OAEP flag on the provider path and is passed on to ManagedRsa.a on the
		/// managed path; A_3 selects the implementation family.
		/// </summary>
		public static byte[] Decrypt(Object A_0, byte[] A_1, bool A_2, bool A_3) {
			string l_Type = "UNKNOWN";
			if (A_0 is RSAParameters) {
				l_Type = "RSA";
				RSA l_Key = (RSA)CreateAsymmetricAlgorithm(l_Type, A_3);
				l_Key.ImportParameters((RSAParameters)A_0);
				if (l_Key is RSACryptoServiceProvider) {
					return ((RSACryptoServiceProvider)l_Key).Decrypt(A_1, A_2);
				} else {
					return ((ManagedRsa)l_Key).a(A_1, A_2);
				}
			} else {
				if (A_0 is DSAParameters) {
					l_Type = "DSA";
				}
				throw new CryptographicException("Algorithm \"" + l_Type + "\" cannot be used to for public-key data decryption.");
			}
		}

		#endregion

		#region Export/Import BigInteger Value Methods

		// Returns the value held by the given ibp41fs object,
		// without a leading zero byte.
		public static byte[] GetKeyBytes(ibp41fs A_0) {
			return TrimLeadingZero(A_0.l());
		}

		// Removes a single leading zero byte from the given value.
		public static byte[] TrimLeadingZero(byte[] A_0) {
			// Requires a non-empty array, as A_0[0] on an empty one throws
			// IndexOutOfRangeException. Only one zero is removed: { 0, 0, 5 } becomes { 0, 5 }.
			if (A_0[0] == 0x00) {
				byte[] l_Value = new byte[A_0.Length - 1];
				Array.Copy(A_0, 1, l_Value, 0, l_Value.Length);
				return l_Value;
			}
			// Without a leading zero the same array instance is returned, not a copy, so changes
			// made by the caller reach the array passed in.
			return (byte[])A_0;
		}

		#endregion

		#region Static Methods for KeySizes Arrays

		public static int GetMinSize(KeySizes A_0) {
			return A_0.MinSize;
		}

		public static int GetMaxSize(KeySizes A_0) {
			return A_0.MaxSize;
		}

		public static int GetSkipSize(KeySizes A_0) {
			return A_0.SkipSize;
		}

		/// <summary>
		/// A size is legal if any range contains it and it lies on that range's step from MinSize;
		/// a SkipSize of 0 accepts every size in range. With (512, 1024, 64), 576 gives 64 % 64 ==
		/// 0 and is legal, while 600 gives 88 % 64 == 24 and is not. An empty array returns false.
		/// </summary>
		public static bool IsLegalSize(KeySizes[] A_0, int A_1) {
			for (int l_Idx = 0; l_Idx < A_0.Length; l_Idx++) {
				KeySizes l_KS = (KeySizes)A_0[l_Idx];
				if ((A_1 >= GetMinSize(l_KS)) && (A_1 <= GetMaxSize(l_KS))) {
					int l_Size = A_1 - GetMinSize(l_KS);
					// Testing SkipSize == 0 first keeps the modulo from dividing by zero.
					if ((GetSkipSize(l_KS) == 0) || ((l_Size % GetSkipSize(l_KS)) == 0)) {
						return true;
					}
				}
			}
			return false;
		}

		/// <summary>
		/// Always throws, merging all ranges into one message: smallest MinSize, largest MaxSize
		/// and the first nonzero SkipSize in array order. For { (64, 64, 0) } it reports a multiple
		/// of 0 bits between 64 and 64; for an empty array all three values are 0.
		/// </summary>
		public static void ThrowInvalidSize(KeySizes[] A_0) {
			int l_MinSize = 0;
			int l_MaxSize = 0;
			int l_SkipSize = 0;
			for (int l_Idx = 0; l_Idx < A_0.Length; l_Idx++) {
				KeySizes l_KS = (KeySizes)A_0[l_Idx];
				// Zero doubles as "not yet set", so a range whose MinSize is 0 is overwritten by
				// the next range's MinSize.
				if ((l_MinSize == 0) || (GetMinSize(l_KS) < l_MinSize)) {
					l_MinSize = GetMinSize(l_KS);
				}
				if ((l_MaxSize == 0) || (GetMaxSize(l_KS) > l_MaxSize)) {
					l_MaxSize = GetMaxSize(l_KS);
				}
				if (l_SkipSize == 0) {
					l_SkipSize = GetSkipSize(l_KS);
				}
			}
			throw new CryptographicException("Invalid key size: must be a multiple of " + l_SkipSize + " bits between " + l_MinSize + " and " + l_MaxSize + ".");
		}

		#endregion
	}
}
