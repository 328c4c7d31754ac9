/*
 * Keeps a growable byte array plus a count of live bytes, so data can be set, appended, removed
 * and searched in place. Only the first length bytes are content; the rest of the array is spare
 * capacity or leftover data. Append paths grow the array through EnsureCapacity before writing,
 * and text goes in and out using the encoding name held by the instance. The instance searches
 * call the static helpers with the live range, and the short-named and lower-case methods at the
 * end only forward to the named ones.
 */
namespace nsoftware.core {
	using System;
	using System.Text;
	using IBizPay;
	using Microsoft.Win32;
	
	
	internal class ByteBuffer {
		/// <summary>
		/// Can be longer than length, so readers must stop at GetLength() rather than
		/// buffer.Length.
		/// </summary>
		private byte[] buffer;
		private int length;
		private int fixedSize;
		/// <summary>
		/// Encoding name used by Append(String) and a(); d() converts without it.
		/// </summary>
		private String encoding = Encoding.Default.WebName;
		private bool collectGarbage = false;

		internal ByteBuffer() : base() {
			buffer = new byte[256];
			fixedSize = -1;
		}
		internal ByteBuffer SetEncoding(string encodingName) {
			encoding = encodingName;
			return this;
		}
		internal void Reset() {
			// Only the count is cleared; old bytes stay in the array until later appends overwrite
			// them.
			length = 0;
			if (fixedSize != -1 && buffer.Length != fixedSize)
				buffer = new byte[fixedSize];
		}
		internal ByteBuffer Set(byte[] data, int offset, int count) {
			buffer = TextUtil.h(data, offset, count);
			length = count;
			return this;
		}
		internal ByteBuffer Set(byte[] data, int count) {
			return this.Set(data, 0, count);
		}
		internal ByteBuffer Set(byte[] data) {
			return this.Set(data, data.Length);
		}
		internal ByteBuffer SetOrAppend(byte[] data) {
			return (length == 0) ? this.Set(data) : Append(data);
		}
		internal ByteBuffer SetOrAppend(byte[] data, int start, int end) {
			// end is exclusive, so Set gets the count end - start: start 4 and end 10 set 6 bytes.
			return (length == 0) ? this.Set(data, start, end - start) : this.Append(data, start, end);
		}
		internal ByteBuffer Append(String text) {
			return Append(TextUtil.a(text, encoding));
		}
		internal ByteBuffer Append(byte[] data) {
			return this.Append(data, 0, data.Length);
		}
		internal ByteBuffer Append(byte[] data, int start, int end) {
			// A null array is ignored and the buffer is returned unchanged.
			if (data != null) {
				int
				l = end - start;
				this.EnsureCapacity(l);
				j2cs.ibp41o.a(data, start, buffer, length, l);
				length += l;
			}
			return this;
		}
		internal ByteBuffer AppendNumber(int value) {
			return Append(TextUtil.c(value));
		}
		internal ByteBuffer AppendByte(byte value) {
			this.EnsureCapacity(1);
			buffer[length++] = value;
			return this;
		}
		internal ByteBuffer Remove(int start, int end) {
			// Invalid or empty ranges are ignored. Otherwise the bytes after end slide down to
			// start: with length 10, Remove(2, 5) leaves 7 bytes, with the old bytes 5..9 now at
			// 2..6.
			if (0 <= start && start < end && end <= length) {
				j2cs.ibp41o.a(buffer, end, buffer, start, (length - end));
				length -= (end - start);
			}
			return this;
		}
		internal ByteBuffer Truncate(int start) {
			// Keeps the bytes before start; a start equal to length is a no-op because the range
			// is empty.
			return this.Remove(start, length);
		}
		private void EnsureCapacity(int count) {
			int
			l = length + count;
			byte[] t;
			if (buffer.Length < l) {
				// Grows only when needed, to a quarter more than required so that a run of appends
				// does not reallocate each time: a full 256-byte array plus one byte gives l = 257
				// and a 321-byte array.
				t = new byte[l + l / 4];
				j2cs.ibp41o.a(buffer, 0, t, 0, length);
				buffer = t;
				if (collectGarbage)
					System.GC.Collect();
			}
		}
		internal static bool StartsWith(byte[] data, byte[] prefix) {
			int
			l;
			if (data.Length < prefix.Length) {
				return false;
			}
			for (l = 0; l < prefix.Length; l++) {
				if (data[l] != prefix[l])
					return false;
			}
			return true;
		}
		internal static bool EndsWith(byte[] data, byte[] suffix) {
			int
			l;
			if (data.Length < suffix.Length)
				return false;
			// Walks backwards from the last byte of both arrays, with l counting from the end.
			for (l = 1; l <= suffix.Length; l++) {
				if (data[data.Length - l] != suffix[suffix.Length - l]) {
					return false;
				}
			}
			return true;
		}
		internal static int IndexOf(byte[] data, byte[] pattern, int start, int end) {
			int
			l;
			int
			t, u;
			// end is exclusive, so the last possible match start is end - pattern.Length: end 10
			// with a 3-byte pattern tries starts up to 7. An empty pattern, or a pattern longer
			// than the range, gives -1.
			end = end - pattern.Length + 1;
			if (pattern.Length == 0 || end < 0)
				return -1;
			t = pattern[0];
			for (l = start; l < end; l++) {
				if (data[l] == t) {
					for (u = 1; u < pattern.Length && data[l + u] == pattern[u]; u++) {
					} ;
					if (u == pattern.Length)
						return l;
				}
			}
			return -1;
		}
		internal int IndexOf(byte[] pattern, int start) {
			return ByteBuffer.IndexOf(buffer, pattern, start, length);
		}
		internal int IndexOf(byte[] pattern) {
			return ByteBuffer.IndexOf(buffer, pattern, 0, length);
		}
		internal static int LastIndexOf(byte[] data, byte[] pattern, int start, int stop) {
			// start is the last byte a match may cover, so the first candidate moves back by
			// pattern.Length - 1; stop is exclusive and the scan runs downward.
			start -= (pattern.Length - 1);
			if (start < 0) {
				return -1;
			}
			int
			l;
			int
			t, u;
			t = pattern[0];
			for (l = start; l > stop; l--) {
				if (data[l] == t) {
					for (u = 1; u < pattern.Length && data[l + u] == pattern[u]; u++) {
					} ;
					if (u == pattern.Length)
						return l;
				}
			}
			return -1;
		}
		internal int LastIndexOf(byte[] pattern) {
			// Covers the whole live range: length 10 with a 2-byte pattern first tries index 8,
			// then works down to 0.
			return ByteBuffer.LastIndexOf(buffer, pattern, length - 1, -1);
		}
		internal byte ByteAt(int index) {
			return buffer[index];
		}
		internal byte[] ToArray() {
			byte[] t = new byte[length];
			j2cs.ibp41o.a(buffer, 0, t, 0, length);
			return t;
		}
		internal byte[] ToArray(int start, int end) {
			byte[] t = new byte[end - start];
			j2cs.ibp41o.a(buffer, start, t, 0, (end - start));
			return t;
		}
		internal byte[] ToArray(int start) {
			return this.ToArray(start, length);
		}
		internal int GetLength() {
			return length;
		}
		internal byte[] GetBuffer() {
			// Returns the internal array itself, including the spare bytes beyond GetLength().
			return buffer;
		}
		internal static bool AreEqual(byte[] first, byte[] second) {
			int
			l;
			// Two null arrays count as unequal here.
			if (first == null || second == null || first.Length != second.Length)
				return false;
			for (l = 0; l < first.Length; l++) {
				if (first[l] != second[l])
					return false;
			}
			return true;
		}
		public String d() {
			return TextUtil.d(buffer, 0, length);
		}
		public String a() {
			return TextUtil.a(buffer, 0, length, encoding);
		}

		// Names the callers use.
		internal ByteBuffer a(byte[] data) {
			return Set(data);
		}
		internal ByteBuffer a(byte[] data, int offset, int count) {
			return Set(data, offset, count);
		}
		internal ByteBuffer a(byte value) {
			return AppendByte(value);
		}
		internal int b() {
			return GetLength();
		}
		internal int b(byte[] pattern) {
			return LastIndexOf(pattern);
		}
		internal int b(byte[] pattern, int start) {
			return IndexOf(pattern, start);
		}
		internal ByteBuffer b(int start) {
			return Truncate(start);
		}
		internal byte[] b(int start, int end) {
			return ToArray(start, end);
		}
		internal ByteBuffer b(byte[] data, int start, int end) {
			return Append(data, start, end);
		}
		internal ByteBuffer b(string text) {
			return Append(text);
		}
		internal void c() {
			Reset();
		}
		internal byte c(int index) {
			return ByteAt(index);
		}
		internal ByteBuffer c(byte[] data) {
			return SetOrAppend(data);
		}
		internal ByteBuffer c(byte[] data, int start, int end) {
			return SetOrAppend(data, start, end);
		}
		internal int d(byte[] pattern) {
			return IndexOf(pattern);
		}
		internal byte[] d(int start) {
			return ToArray(start);
		}
		internal ByteBuffer e(byte[] data) {
			return Append(data);
		}
		internal ByteBuffer e(int value) {
			// Keeps only the low 8 bits, so 300 becomes 44.
			return AppendByte((byte)value);
		}
		internal byte[] f() {
			return ToArray();
		}
		internal static bool a(byte[] first, byte[] second) {
			return AreEqual(first, second);
		}
		internal static bool b(byte[] data, byte[] suffix) {
			return EndsWith(data, suffix);
		}
		internal static bool c(byte[] data, byte[] prefix) {
			return StartsWith(data, prefix);
		}
		internal static int b(byte[] data, byte[] pattern, int start, int end) {
			return IndexOf(data, pattern, start, end);
		}
		internal static int a(byte[] data, byte[] pattern, int start, int stop) {
			return LastIndexOf(data, pattern, start, stop);
		}
		internal ByteBuffer append(byte[] data) {
			return Append(data);
		}
		internal ByteBuffer append(int value) {
			return AppendByte((byte)value);
		}
		internal ByteBuffer setSourceCharset(string encodingName) {
			return SetEncoding(encodingName);
		}
		internal string toString() {
			return a();
		}
	}
}
