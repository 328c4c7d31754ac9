using System;
using System.Security.Cryptography;

namespace nsoftware.core {

	/// <summary>
	///  Common state of the block-mode encryptor (ibp41jm) and decryptor (ibp41ho): the subclass
	///  transforms the block "ge" in place, this class chains the blocks (ECB, CBC, CFB, OFB)
	///  and adds or removes the padding.
	/// </summary>
	internal abstract class BlockModeTransform : ICryptoTransform {
		/// <summary> Cipher mode. </summary>
		protected CipherMode g;
		/// <summary> CanReuseTransform. </summary>
		protected bool ga;
		/// <summary> CanTransformMultipleBlocks. </summary>
		protected bool gb;
		/// <summary> The block the subclass transforms in place. </summary>
		protected byte[] ge;

		protected readonly PaddingMode padding;
		protected readonly int blockSize;
		protected readonly int feedbackSize;
		private readonly byte[] iv;
		/// <summary> Chaining value: the previous cipher block (CBC, CFB) or key stream (OFB). </summary>
		protected byte[] register;

		protected BlockModeTransform(byte[] A_0, int A_1, int A_2, CipherMode A_3, PaddingMode A_4) {
			blockSize = A_1;
			feedbackSize = A_2;
			g = A_3;
			padding = A_4;
			if (g != CipherMode.ECB && g != CipherMode.CBC && g != CipherMode.CFB && g != CipherMode.OFB)
				throw new CryptographicException("Specified cipher mode is not valid for this algorithm.");
			iv = new byte[blockSize];
			if (A_0 != null) Array.Copy(A_0, 0, iv, 0, Math.Min(A_0.Length, blockSize));
			ge = new byte[blockSize];
			register = (byte[])iv.Clone();
		}

		public int InputBlockSize { get { return blockSize; } }
		public int OutputBlockSize { get { return blockSize; } }
		public bool CanTransformMultipleBlocks { get { return gb; } }
		public bool CanReuseTransform { get { return ga; } }

		/// <summary> Transforms one block of blockSize bytes. </summary>
		protected abstract void TransformOne(byte[] input, int inputOffset, byte[] output, int outputOffset);

		public virtual int TransformBlock(byte[] inputBuffer, int inputOffset, int inputCount, byte[] outputBuffer, int outputOffset) {
			if (inputCount % blockSize != 0) throw new CryptographicException("Length of the data to transform is invalid.");
			for (int done = 0; done < inputCount; done += blockSize)
				TransformOne(inputBuffer, inputOffset + done, outputBuffer, outputOffset + done);
			return inputCount;
		}

		public abstract byte[] TransformFinalBlock(byte[] inputBuffer, int inputOffset, int inputCount);

		/// <summary> Starts again from the initialization vector, after a final block. </summary>
		protected void Reset() {
			register = (byte[])iv.Clone();
		}

		/// <summary> CFB and OFB: runs the cipher over the register and combines the result with the input. </summary>
		protected void TransformStream(byte[] input, int inputOffset, byte[] output, int outputOffset, bool encrypting) {
			for (int done = 0; done < blockSize; done += feedbackSize) {
				Array.Copy(register, 0, ge, 0, blockSize);
				Cipher();
				byte[] feedback = new byte[feedbackSize];
				for (int i = 0; i < feedbackSize; i++) {
					byte inByte = input[inputOffset + done + i];
					output[outputOffset + done + i] = (byte)(inByte ^ ge[i]);
					feedback[i] = g == CipherMode.OFB ? ge[i] : (encrypting ? output[outputOffset + done + i] : inByte);
				}
				Array.Copy(register, feedbackSize, register, 0, blockSize - feedbackSize);
				Array.Copy(feedback, 0, register, blockSize - feedbackSize, feedbackSize);
			}
		}

		/// <summary> The subclass's block operation on ge. </summary>
		protected abstract void Cipher();

		public void Dispose() {
			Array.Clear(ge, 0, ge.Length);
			Array.Clear(register, 0, register.Length);
		}
	}

	/// <summary>
	///  Block-mode encryptor: the subclass encrypts ge in e().
	/// </summary>
	internal abstract class ibp41jm : BlockModeTransform {

		protected ibp41jm(byte[] A_0, int A_1, int A_2, CipherMode A_3, PaddingMode A_4) : base(A_0, A_1, A_2, A_3, A_4) {
		}

		protected abstract void e();

		protected override void Cipher() {
			e();
		}

		protected override void TransformOne(byte[] input, int inputOffset, byte[] output, int outputOffset) {
			if (g == CipherMode.CFB || g == CipherMode.OFB) {
				TransformStream(input, inputOffset, output, outputOffset, true);
				return;
			}
			for (int i = 0; i < blockSize; i++)
				ge[i] = (byte)(input[inputOffset + i] ^ (g == CipherMode.CBC ? register[i] : 0));
			e();
			Array.Copy(ge, 0, output, outputOffset, blockSize);
			if (g == CipherMode.CBC) Array.Copy(ge, 0, register, 0, blockSize);
		}

		public override byte[] TransformFinalBlock(byte[] inputBuffer, int inputOffset, int inputCount) {
			int rest = inputCount % blockSize;
			int pad = 0;
			if (padding == PaddingMode.PKCS7 || padding == PaddingMode.ANSIX923 || padding == PaddingMode.ISO10126) pad = blockSize - rest;
			else if (padding == PaddingMode.Zeros && rest != 0) pad = blockSize - rest;
			else if (rest != 0) throw new CryptographicException("Length of the data to encrypt is invalid.");
			byte[] data = new byte[inputCount + pad];
			Array.Copy(inputBuffer, inputOffset, data, 0, inputCount);
			if (padding == PaddingMode.ISO10126) {
				byte[] random = new byte[pad];
				RandomNumberGenerator.Create().GetBytes(random);
				Array.Copy(random, 0, data, inputCount, pad);
			}
			for (int i = inputCount; i < data.Length; i++) {
				if (padding == PaddingMode.PKCS7 || i == data.Length - 1 && padding != PaddingMode.Zeros) data[i] = (byte)pad;
			}
			byte[] output = new byte[data.Length];
			TransformBlock(data, 0, data.Length, output, 0);
			Reset();
			return output;
		}
	}
}
