/*
 * Wraps a StreamConnection and counts the bytes read through it. Now and then it calls d on an
 * ibp41e2, under the given lock, with a value scaled from start to end over the total length.
 */
namespace nsoftware.core {
	internal class ibp41jd : nsoftware.core.j2cs.StreamConnection {
		
		private nsoftware.core.j2cs.StreamConnection source;
		private long totalLength;
		private int startProgress;
		private int endProgress;
		private long reportInterval;
		private object syncRoot;
		private ibp41e2 progress;
		
		private long bytesRead = 0;
		private long lastReported = 0;
		
		internal ibp41jd(nsoftware.core.j2cs.StreamConnection stream, long length, int start, int end, ibp41e2 target, object lockObject) {
			source = stream;
			totalLength = length;
			startProgress = start;
			endProgress = end;
			progress = target;
			syncRoot = lockObject;
			// For example, length 1,000,000 with start 10 and end 60 gives 20,000 bytes, about one
			// report per step. If end is not above start, the interval is fixed at 1,000,000.
			reportInterval = end > start ? totalLength / (end - start) : 1000000L;
		}
		
		private void  Advance(int count) {
			bytesRead += count;
			// The test is strict, so more than one interval must pass. At 500,000 of 1,000,000
			// bytes the report is 10 + 500000*50/1000000 = 35.
			if ((bytesRead - lastReported) > reportInterval) {
				lock(syncRoot) {
					progress.d(startProgress + (int) (bytesRead * ((long) (endProgress - startProgress)) / totalLength));
					lastReported = bytesRead;
				}
			}
		}

		
		public override int ca() {
			int result = source.ca();
			Advance(1);
			return result;
		}

		
		public override int b8(byte[] buffer) {
			int result = source.b8(buffer);
			Advance(result);
			return result;
		}

		
		public override int cb(byte[] buffer, int offset, int count) {
			int result = source.cb(buffer, offset, count);
			Advance(result);
			return result;
		}

		
		public override long b9(long count) {
			long result = source.b9(count);
			// Adds the requested count rather than the result and reports nothing; the next read's
			// Advance can report.
			bytesRead += count;
			return result;
		}
		
		public override void  cl() {
			source.cl();
		}
	}
}
