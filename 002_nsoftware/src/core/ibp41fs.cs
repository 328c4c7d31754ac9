using System;
using System.Numerics;

namespace nsoftware.core
{
	/**
	 * Immutable arbitrary precision integer. Its callers use the semantics of the Java class:
	 * big-endian two's complement byte arrays, a signum/magnitude constructor, a non-negative
	 * mod, probable prime tests and random probable primes.
	 */
	internal class ibp41fs
	{
		internal static readonly ibp41fs hf = new ibp41fs(BigInteger.Zero); // ZERO
		internal static readonly ibp41fs hg = new ibp41fs(BigInteger.One);  // ONE

		private static readonly int[] smallPrimes = { 3, 5, 7, 11, 13, 17, 19, 23, 29, 31, 37, 41, 43, 47, 53, 59, 61, 67, 71, 73, 79, 83, 89, 97 };

		private readonly BigInteger v;

		private ibp41fs(BigInteger value)
		{
			v = value;
		}

		// two's complement, big-endian
		public ibp41fs(byte[] value)
		{
			byte[] le = (byte[])value.Clone();
			Array.Reverse(le);
			v = new BigInteger(le);
		}

		// sign and unsigned big-endian magnitude
		public ibp41fs(int signum, byte[] magnitude)
		{
			byte[] le = new byte[magnitude.Length + 1];
			for (int i = 0; i < magnitude.Length; i++) le[i] = magnitude[magnitude.Length - 1 - i];
			BigInteger m = new BigInteger(le);
			v = signum < 0 ? -m : m;
		}

		public ibp41fs(string value) : this(value, 10)
		{
		}

		public ibp41fs(string value, int radix)
		{
			bool negative = value.StartsWith("-");
			int start = negative || value.StartsWith("+") ? 1 : 0;
			if (start >= value.Length) throw new FormatException("Zero length number");
			BigInteger result = BigInteger.Zero;
			for (int i = start; i < value.Length; i++)
			{
				char ch = char.ToLowerInvariant(value[i]);
				int digit = ch >= '0' && ch <= '9' ? ch - '0' : (ch >= 'a' && ch <= 'z' ? ch - 'a' + 10 : radix);
				if (digit >= radix) throw new FormatException("Illegal digit " + value[i]);
				result = result * radix + digit;
			}
			v = negative ? -result : result;
		}

		// random probable prime of exactly bitLength bits
		public ibp41fs(int bitLength, int certainty, Random rnd)
		{
			BigInteger top = BigInteger.One << (bitLength - 1);
			BigInteger candidate;
			do
			{
				candidate = RandomBits(bitLength, rnd) | top | BigInteger.One;
			} while (!IsProbablePrime(candidate, certainty, rnd));
			v = candidate;
		}

		private static BigInteger RandomBits(int bits, Random rnd)
		{
			byte[] le = new byte[(bits + 7) / 8 + 1];
			rnd.NextBytes(le);
			le[le.Length - 1] = 0;
			int excess = (le.Length - 1) * 8 - bits;
			if (le.Length > 1) le[le.Length - 2] &= (byte)(0xFF >> excess);
			return new BigInteger(le);
		}

		// Miller-Rabin with ceil(certainty / 2) random bases: error below 2^-certainty
		private static bool IsProbablePrime(BigInteger n, int certainty, Random rnd)
		{
			if (certainty <= 0) return true;
			n = BigInteger.Abs(n);
			if (n == 2) return true;
			if (n < 2 || n.IsEven) return false;
			foreach (int p in smallPrimes)
			{
				if (n == p) return true;
				if (n % p == 0) return false;
			}
			BigInteger nMinusOne = n - 1;
			BigInteger d = nMinusOne;
			int s = 0;
			while (d.IsEven) { d >>= 1; s++; }
			int bits = new ibp41fs(n).j();
			for (int round = 0; round < (certainty + 1) / 2; round++)
			{
				BigInteger a;
				do { a = RandomBits(bits, rnd); } while (a < 2 || a >= nMinusOne);
				BigInteger x = BigInteger.ModPow(a, d, n);
				if (x.IsOne || x == nMinusOne) continue;
				bool composite = true;
				for (int r = 1; r < s && composite; r++)
				{
					x = BigInteger.ModPow(x, 2, n);
					if (x == nMinusOne) composite = false;
				}
				if (composite) return false;
			}
			return true;
		}

		// valueOf
		public static ibp41fs a(long value)
		{
			return new ibp41fs(new BigInteger(value));
		}

		// modInverse
		public ibp41fs a(ibp41fs m)
		{
			BigInteger r0 = m.v, r1 = Mod(v, m.v), t0 = BigInteger.Zero, t1 = BigInteger.One;
			while (!r1.IsZero)
			{
				BigInteger q = BigInteger.DivRem(r0, r1, out BigInteger rem);
				r0 = r1; r1 = rem;
				BigInteger t = t0 - q * t1;
				t0 = t1; t1 = t;
			}
			if (!r0.IsOne) throw new ArithmeticException("BigInteger not invertible.");
			return new ibp41fs(Mod(t0, m.v));
		}

		// modPow
		public ibp41fs b(ibp41fs exponent, ibp41fs m)
		{
			if (exponent.v.Sign < 0) return a(m).b(new ibp41fs(-exponent.v), m);
			return new ibp41fs(Mod(BigInteger.ModPow(v, exponent.v, m.v), m.v));
		}

		// compareTo
		public int b(ibp41fs other)
		{
			return v.CompareTo(other.v);
		}

		// mod, always non-negative
		public ibp41fs c(ibp41fs m)
		{
			return new ibp41fs(Mod(v, m.v));
		}

		private static BigInteger Mod(BigInteger value, BigInteger m)
		{
			BigInteger r = BigInteger.Remainder(value, m);
			return r.Sign < 0 ? r + m : r;
		}

		// multiply
		public ibp41fs d(ibp41fs other)
		{
			return new ibp41fs(v * other.v);
		}

		// add
		public ibp41fs e(ibp41fs other)
		{
			return new ibp41fs(v + other.v);
		}

		// divide
		public ibp41fs f(ibp41fs other)
		{
			return new ibp41fs(BigInteger.Divide(v, other.v));
		}

		// subtract
		public ibp41fs h(ibp41fs other)
		{
			return new ibp41fs(v - other.v);
		}

		// pow (TWO.h(160) is TWO_POW_160 in the DSA parameter generation)
		public ibp41fs h(int exponent)
		{
			return new ibp41fs(BigInteger.Pow(v, exponent));
		}

		// isProbablePrime
		public bool i(int certainty)
		{
			return IsProbablePrime(v, certainty, new Random());
		}

		// intValue: the low 32 bits
		public int i()
		{
			return unchecked((int)(uint)(v & uint.MaxValue));
		}

		// bitLength: bits of the minimal two's complement form, sign bit excluded
		public int j()
		{
			byte[] le = (v.Sign < 0 ? -(v + 1) : v).ToByteArray();
			int top = le.Length - 1;
			while (top >= 0 && le[top] == 0) top--;
			if (top < 0) return 0;
			int bits = top * 8;
			for (int b = le[top]; b != 0; b >>= 1) bits++;
			return bits;
		}

		// bitLength, as the key size checks call it
		public int m()
		{
			return j();
		}

		// toString(radix)
		public string k(int radix)
		{
			if (v.IsZero) return "0";
			BigInteger x = BigInteger.Abs(v);
			System.Text.StringBuilder digits = new System.Text.StringBuilder();
			while (!x.IsZero)
			{
				x = BigInteger.DivRem(x, radix, out BigInteger digit);
				digits.Insert(0, "0123456789abcdefghijklmnopqrstuvwxyz"[(int)digit]);
			}
			if (v.Sign < 0) digits.Insert(0, '-');
			return digits.ToString();
		}

		// toByteArray: two's complement, big-endian, minimal (sign byte kept)
		public byte[] l()
		{
			byte[] be = v.ToByteArray();
			Array.Reverse(be);
			return be;
		}

		public override bool Equals(object obj)
		{
			return obj is ibp41fs && ((ibp41fs)obj).v.Equals(v);
		}

		public override int GetHashCode()
		{
			return v.GetHashCode();
		}

		public override string ToString()
		{
			return k(10);
		}
	}
}
