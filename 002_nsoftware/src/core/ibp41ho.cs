using System;
using System.Security.Cryptography;

namespace nsoftware.core {

	/// <summary>
	///  Block-mode decryptor: the subclass decrypts ge in @do() (encrypts it in CFB and OFB modes).
	///  With a removable padding the last block is held back until the final block.
	/// </summary>
	internal abstract class ibp41ho : BlockModeTransform {

		private byte[] held = null;

		protected ibp41ho(byte[] A_0, int A_1, int A_2, CipherMode A_3, PaddingMode A_4) : base(A_0, A_1, A_2, A_3, A_4) {
		}

		protected abstract void @do();

		protected override void Cipher() {
			@do();
		}

		private bool HoldsBack {
			get { return padding == PaddingMode.PKCS7 || padding == PaddingMode.ANSIX923 || padding == PaddingMode.ISO10126; }
		}

		protected override void TransformOne(byte[] input, int inputOffset, byte[] output, int outputOffset) {
			if (g == CipherMode.CFB || g == CipherMode.OFB) {
				TransformStream(input, inputOffset, output, outputOffset, false);
				return;
			}
			Array.Copy(input, inputOffset, ge, 0, blockSize);
			@do();
			for (int i = 0; i < blockSize; i++) {
				byte chained = g == CipherMode.CBC ? register[i] : (byte)0;
				if (g == CipherMode.CBC) register[i] = input[inputOffset + i];
				output[outputOffset + i] = (byte)(ge[i] ^ chained);
			}
		}

		public override int TransformBlock(byte[] inputBuffer, int inputOffset, int inputCount, byte[] outputBuffer, int outputOffset) {
			if (!HoldsBack || inputCount == 0) return base.TransformBlock(inputBuffer, inputOffset, inputCount, outputBuffer, outputOffset);
			if (inputCount % blockSize != 0) throw new CryptographicException("Length of the data to decrypt is invalid.");
			int written = 0;
			if (held != null) {
				TransformOne(held, 0, outputBuffer, outputOffset);
				written = blockSize;
			}
			written += base.TransformBlock(inputBuffer, inputOffset, inputCount - blockSize, outputBuffer, outputOffset + written);
			held = new byte[blockSize];
			Array.Copy(inputBuffer, inputOffset + inputCount - blockSize, held, 0, blockSize);
			return written;
		}

		public override byte[] TransformFinalBlock(byte[] inputBuffer, int inputOffset, int inputCount) {
			if (inputCount % blockSize != 0) throw new CryptographicException("Length of the data to decrypt is invalid.");
			int heldLength = held == null ? 0 : blockSize;
			byte[] data = new byte[heldLength + inputCount];
			if (held != null) Array.Copy(held, 0, data, 0, blockSize);
			Array.Copy(inputBuffer, inputOffset, data, heldLength, inputCount);
			held = null;
			byte[] output = new byte[data.Length];
			base.TransformBlock(data, 0, data.Length, output, 0);
			Reset();
			int pad = 0;
			if (HoldsBack) {
				pad = output.Length == 0 ? 0 : output[output.Length - 1];
				if (output.Length == 0 || pad < 1 || pad > blockSize) throw new CryptographicException("Padding is invalid and cannot be removed.");
				for (int i = output.Length - pad; padding == PaddingMode.PKCS7 && i < output.Length; i++) {
					if (output[i] != pad) throw new CryptographicException("Padding is invalid and cannot be removed.");
				}
			}
			byte[] result = new byte[output.Length - pad];
			Array.Copy(output, 0, result, 0, result.Length);
			return result;
		}
	}
}
