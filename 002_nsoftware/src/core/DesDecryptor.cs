/*
 * Decrypts DES blocks by filling a 32-entry key schedule from the key once at construction and
 * applying it to each block through ibp41f4.
 */
using System.Security.Cryptography;

namespace nsoftware.core {
	/// <summary>
	///  Implements a DES decryptor.
	/// </summary>
	internal class DesDecryptor : ibp41ho {
		#region Private Members

		private uint[] keySchedule = new uint[32];

		#endregion

		#region Public Methods

		internal DesDecryptor(byte[] A_0, byte[] A_1, CipherMode A_2, PaddingMode A_3) : base(A_1, 8, 8, A_2, A_3) {
			// Generate key schedule.
			ibp41f4.a(A_0, 0, keySchedule);

			// Set flags.
			ga = true;
			gb = true;
		}

		#endregion

		#region TransformState Member

		protected override void @do() {
			// CFB and OFB decrypt through the same routine DesEncryptor.e uses, since both modes
			// run the block cipher forward in either direction.
			if ((g == CipherMode.CFB) || (g == CipherMode.OFB)) {
				ibp41f4.b(ge, keySchedule);
			} else {
				ibp41f4.a(ge, keySchedule);
			}
		}

		#endregion
	}
}
