/*
 * Wraps a StreamConnection so that reads return at most a set number of bytes from it, after first
 * calling its b9 with a starting offset. A failure in that call is not thrown by the constructor;
 * it is stored and thrown from the first read instead. A length of -1 removes the byte limit.
 */
namespace nsoftware.core {
	internal class ibp41af : nsoftware.core.j2cs.StreamConnection {
		
		private nsoftware.core.j2cs.StreamConnection source;
		private long remaining;
		private System.IO.IOException error = null;
		private bool closeSource = true;
		
		internal ibp41af(nsoftware.core.j2cs.StreamConnection stream, long offset, long length, bool closeStream) {
			source = stream;
			try {
				if (stream.b9(offset) != offset) {
					error = new System.IO.IOException();
				}
			}
			catch (System.IO.IOException ex) {
				error = ex;
			}
			
			remaining = length;
			closeSource = closeStream;
		}
		
		public override int cb(byte[] buffer, int offset, int count) {
			// Shrinks count so the copy stops at the end of buffer.
			if (((offset + count) > buffer.Length?true:false)) {
				count = buffer.Length - offset;
			}

			int read = 0;
			// Reads byte by byte through ca so the limit and any stored error apply here too;
			// stops early on -1 and returns the number copied, which can be 0.
			while((read < count)) {
				int value = ca();
				if (value == - 1) {
					break;
				}
				buffer[offset++] = (byte) value;
				read++;
			}
			return read;
		}
		
		public override int ca() {
			if (error != null)
				throw error;
			
			if (remaining == - 1) {
				return source.ca();
			}
			else if (remaining > 0) {
				remaining--;
				return source.ca();
			}
			else {
				return - 1;
			}
		}
		
		public override void  cl() {
			// The source is closed only if closeStream was true at construction.
			if (closeSource)
				source.cl();
		}
	}
}
