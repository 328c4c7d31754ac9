using System;
using System.Runtime.CompilerServices;
using System.Security.Cryptography;

namespace nsoftware.core {

	/// <summary>
	///  The DES block primitive used by the DES and triple DES transforms, computed by the
	///  framework's DES provider. The "key schedule" array holds the 8 key bytes in its first two
	///  words; blocks are two little-endian words or 8 bytes, transformed in place.
	/// </summary>
	internal static class ibp41f4 {

		private static readonly ConditionalWeakTable<uint[], ICryptoTransform[]> transforms = new ConditionalWeakTable<uint[], ICryptoTransform[]>();

		/// <summary>
		///  Prepares the key schedule for the 8 key bytes at the given offset.
		/// </summary>
		internal static void a(byte[] key, int offset, uint[] schedule) {
			schedule[0] = ToWord(key, offset);
			schedule[1] = ToWord(key, offset + 4);
			transforms.Remove(schedule);
		}

		/// <summary>
		///  Decrypts one block.
		/// </summary>
		internal static void a(uint[] block, uint[] schedule) {
			Transform(block, schedule, 1);
		}

		/// <summary>
		///  Encrypts one block.
		/// </summary>
		internal static void b(uint[] block, uint[] schedule) {
			Transform(block, schedule, 0);
		}

		/// <summary>
		///  Decrypts the first 8 bytes of the block.
		/// </summary>
		internal static void a(byte[] block, uint[] schedule) {
			Transform(block, schedule, 1);
		}

		/// <summary>
		///  Encrypts the first 8 bytes of the block.
		/// </summary>
		internal static void b(byte[] block, uint[] schedule) {
			Transform(block, schedule, 0);
		}

		private static void Transform(uint[] block, uint[] schedule, int direction) {
			byte[] data = new byte[8];
			FromWord(block[0], data, 0);
			FromWord(block[1], data, 4);
			Transform(data, schedule, direction);
			block[0] = ToWord(data, 0);
			block[1] = ToWord(data, 4);
		}

		private static void Transform(byte[] block, uint[] schedule, int direction) {
			ICryptoTransform[] pair = transforms.GetValue(schedule, CreateTransforms);
			pair[direction].TransformBlock(block, 0, 8, block, 0);
		}

		private static ICryptoTransform[] CreateTransforms(uint[] schedule) {
			byte[] key = new byte[8];
			FromWord(schedule[0], key, 0);
			FromWord(schedule[1], key, 4);
			DES des = new DESCryptoServiceProvider();
			des.Mode = CipherMode.ECB;
			des.Padding = PaddingMode.None;
			return new ICryptoTransform[] { des.CreateEncryptor(key, new byte[8]), des.CreateDecryptor(key, new byte[8]) };
		}

		private static uint ToWord(byte[] data, int offset) {
			return (uint)(data[offset] | data[offset + 1] << 8 | data[offset + 2] << 16 | data[offset + 3] << 24);
		}

		private static void FromWord(uint word, byte[] data, int offset) {
			data[offset] = (byte)word;
			data[offset + 1] = (byte)(word >> 8);
			data[offset + 2] = (byte)(word >> 16);
			data[offset + 3] = (byte)(word >> 24);
		}
	}
}
