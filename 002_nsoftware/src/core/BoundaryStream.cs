/*
 * Reads an underlying stream through a buffer and reports each occurrence of a separator byte
 * sequence as -2 from the single-byte and block reads, without passing the separator's bytes to
 * the caller. FindBoundary records where the separator next starts in the buffer and the index
 * past which a separator could be cut off by the buffer end. ShiftBuffer moves unread bytes to the
 * front and refills, and GrowBuffer does the same into a larger array. An IOException raised by a
 * refill is stored in k and thrown on the next read.
 */
namespace nsoftware.core {
	internal class BoundaryStream : nsoftware.core.j2cs.StreamConnection {
		
		private nsoftware.core.j2cs.StreamConnection source;
		private byte[] boundary;
		private bool moreData = true;
		private int bufferSize = 20000;
		private int totalRead = 0;
		private int position = 0;
		/// <summary>
		/// Set past the initial buffer length, so no boundary matches before the first FindBoundary
		/// call.
		/// </summary>
		private int boundaryIndex = 20001;
		private int shiftIndex = 0;
		private int filled = 0;
		private byte[] buffer = new byte[20000];
		
		internal System.IO.IOException k = null;
		private bool boundaryReached = false;
		
		internal BoundaryStream(nsoftware.core.j2cs.StreamConnection stream, byte[] separator) {
			source = stream;
			boundary = separator;
		}
		
		private void  FindBoundary() {
			// A separator starting at or after this index may be cut off by the end of the data,
			// so reads refill before reaching it; for example, with 20000 filled bytes and a
			// 10-byte separator the index is 19991.
			shiftIndex = filled - boundary.Length + 1;
			int found = ByteBuffer.b(buffer, boundary, position, filled);
			// When there is no match, filled + 1 is used because position never exceeds filled, so
			// the -2 branches cannot fire.
			boundaryIndex = (found != - 1)?found:filled + 1;
		}
		
		internal void  a(byte[] separator) {
			boundaryReached = false;
			boundary = separator;
			// Refills first when the unread bytes are too few to hold the new separator.
			if (position + separator.Length > filled) {
				ShiftBuffer();
			}
			
			FindBoundary();
		}

		private void  ShiftBuffer() {
			int remaining = filled - position;
			nsoftware.core.j2cs.ibp41o.a(buffer, position, buffer, 0, remaining);
			shiftIndex -= position;
			position = 0;
			try {
				// Fills only the space after the preserved bytes; -1 marks the end of the source
				// and clears moreData.
				int read = source.cb(buffer, remaining, bufferSize - remaining);
				moreData = !(read == - 1);
				if (! moreData) {
					read = 0;
				}
				
				filled = remaining + read;
				totalRead += read;
			}
			catch (System.IO.IOException ex) {
				k = ex;
			}
		}

		//used when buffer is not big enough to hold all fill bytes
		private void  GrowBuffer(int size) {
			int remaining = filled - position;
			byte[] previous = buffer;
			buffer = new byte[bufferSize = size];
			nsoftware.core.j2cs.ibp41o.a(previous, position, buffer, 0, remaining);
			position = 0;
			try {
				int read = source.cb(buffer, remaining, size - remaining);
				moreData = !(read == - 1);
				if (! moreData) {
					read = 0;
				}
				
				filled = remaining + read;
				totalRead += read;
			}
			catch (System.IO.IOException ex) {
				k = ex;
			}
		}
		
		public override int ca() {
			if (k != null)
				throw k;
			
			if (! moreData) {
				// Once the source is exhausted, the remaining bytes are returned without any
				// separator check.
				return (position >= filled) ? - 1 : buffer[position++];
			}
			else if (position == boundaryIndex) {
				position += boundary.Length;
				FindBoundary();
				boundaryReached = true;
				// The separator is skipped and -2 is returned in place of a byte.
				return - 2;
			}
			else if (position >= shiftIndex) {
				ShiftBuffer();
				FindBoundary();
				return ca();
			}
			else
				return buffer[position++];
		}
		
		public override int cb(byte[] target, int offset, int count) {
			
			if (k != null)
				throw k;
			
			if (! moreData) {
				int available = (count < (filled - position)) ? count : (filled - position);
				if (available == 0)
					return - 1;
				nsoftware.core.j2cs.ibp41o.a(buffer, position, target, offset, available);
				
				position += available;
				return available;
			}
			else if (position == boundaryIndex) {
				//skip past the boundary
				position += boundary.Length;
				FindBoundary();
				boundaryReached = true;
				return - 2;
			}
			//read upto boundary index
			else if ((position + count) >= boundaryIndex && boundaryIndex < filled) {
				int available = boundaryIndex - position;
				nsoftware.core.j2cs.ibp41o.a(buffer, position, target, offset, available);
				position = boundaryIndex;
				return available;
			}
			//grow the buffer
			else if (position + count + boundary.Length > filled) {
				// Sizes the buffer to hold the request plus a possible separator, then retries.
				GrowBuffer(count + boundary.Length);
				FindBoundary();
				return cb(target, offset, count);
			}
			//shift the buffer
			else if (position + count > shiftIndex) {
				ShiftBuffer();
				FindBoundary();
				return cb(target, offset, count);
			}
			
			nsoftware.core.j2cs.ibp41o.a(buffer, position, target, offset, count);
			position += count;
			return count;
		}
		
		internal string a(ibp41ft encoding) {
			byte[] chunk = new byte[20000];
			ByteBuffer collected = new ByteBuffer();
			try {
				int read;
				while ((read = b8(chunk)) >= 0) {
					collected.c(chunk, 0, read);
				}
				return encoding.a(collected.f());
			}
			catch (System.IO.IOException ex) {
				throw new LibraryException(ex);
			}
		}
		
		internal byte[] g() {
			byte[] chunk = new byte[20000];
			ByteBuffer collected = new ByteBuffer();
			try {
				int read;
				while ((read = b8(chunk)) >= 0)
					collected.c(chunk, 0, read);
				return collected.f();
			}
			catch (System.IO.IOException ex) {
				throw new LibraryException(ex);
			}
		}
		
		internal long f() {
			// The number of bytes consumed from the source, minus those still buffered and unread.
			return totalRead - (filled - position);
		}
		
		internal long e() {
			return totalRead;
		}
		
		internal bool d() {
			byte[] chunk = new byte[20000];
			int read;
			try {
				do {
					read = b8(chunk);
				}
				while (read >= 0);
			}
			catch (System.IO.IOException) {
				throw new LibraryException(305, "Could not read file.");
			}
			
			// The loop ends on the first negative result, so this is true when it stopped at a
			// separator rather than at the end of the data.
			return (read == - 2);
		}
		
		public override void  cl() {
			source.cl();
		}
	}
}
