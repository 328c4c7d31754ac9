using nsoftware.core.j2cs;

namespace nsoftware.core
{
	internal class RsaDecryptor
	{
		public static byte[] a(byte[] data, byte[] modulus, byte[] exponent) { return Decrypt(data, modulus, exponent); }

		public static byte[] Decrypt(byte[] data, byte[] modulus, byte[] exponent)
		{
			return Decrypt(data, new ibp41fs(1, modulus), new ibp41fs(1, exponent));
		}

		private static byte[] Decrypt(byte[] data, ibp41fs modulus, ibp41fs exponent)
		{
			int modulusLength = (modulus.j() + 7) / 8;
			ibp41fs input = new ibp41fs(1, data);
			if (input.b(modulus) != - 1) throw new LibraryException(220, "RSA Error: Encrypted data is greater than modulus.");
			ibp41fs result = input.b(exponent, modulus);
			byte[] block = result.l();
			if (block.Length != modulusLength - 1) 
			{
				if (block.Length > modulusLength - 11) throw new LibraryException(220, "RSA Error: Inadequate amount of padding in encrypted message.");
				return block;
			}
			if (block[0] > 2) throw new LibraryException(220, "RSA Error: Incorrect encryption-block formatting.");
			int index = 1;
			while (index < block.Length && block[index] != 0) 
			{
				index++;
			}
			if (index < 9) throw new LibraryException(220, "RSA Error: Inadequate amount of padding in encrypted message.");
			if (index == block.Length) throw new LibraryException(220, "RSA Error: No delimiter between padding and encrypted data found.");
			byte[] output = new byte[block.Length - index - 1];
            ibp41o.a(block, index + 1, output, 0, output.Length);
			return output;
		}
	}
}
