/*
 * Adds timeout, thread and recording handling to its base component. ai() starts an operation by
 * restarting the timer. c5() turns timeoutStart, timeout and timeoutUnit into a remaining amount
 * and hands it to @as, which throws once that amount is negative and otherwise lets GUI messages
 * run and waits a short slice. Named settings are read and written through cw. When RecordToFile
 * names a file, c0() opens a recorder, Record writes traffic to it as an expect script, and c2()
 * closes it.
 */
namespace nsoftware.core {
	using System;
	using System.Threading;
	using System.IO;
	
	
	using IBizPay;
	
	internal class TimedComponent : ibp41d4, IStatusSink {
		protected internal ibp41jq transport = null;
		protected internal int timeout = 0;
		protected internal long timeoutStart = 0;
		protected internal bool absoluteTimeout = false;
		/// <summary>
		/// Multiplier for timeout: 1000 by default, 1 when TimeoutInMilliseconds is on.
		/// </summary>
		protected internal int timeoutUnit = 1000;
		protected internal Thread currentThread = null;
		/// <summary>
		/// Holds the threads displaced by PushThread; b5() restores them in reverse order.
		/// </summary>
		private j2cs.ibp41d threadStack = new j2cs.ibp41d();
		protected internal bool synchronizeEvents = false;
		private bool useMasterThread = true;
		private bool guiAvailable = false;
		private String recordFile = ibp41d4.hx;
		private j2cs.ibp41j recorder = null;
		private static bool defaultGuiAvailable = true;

		internal TimedComponent(Object owner) : base(owner) {
			// Applies the default GUI setting; a failure here does not stop construction.
			try {
				bp(defaultGuiAvailable);
			} catch (LibraryException) {
			}
		}
		protected internal void SetUseMasterThread(bool value) {
			useMasterThread = value;
		}
		protected internal bool GetUseMasterThread() {
			return useMasterThread;
		}
		protected internal void SetSynchronizeEvents(bool value) {
			synchronizeEvents = value;
		}
		protected internal bool GetSynchronizeEvents() {
			return synchronizeEvents;
		}
		internal void SyncToMasterThread() {
			if (useMasterThread) {
				PushThread(SystemHelper.a());
			}
		}
		internal void PushThread(Thread thread) {
			// Pushing the thread that is already current does nothing, so only real switches are
			// stacked and undone by b5().
			if (currentThread != thread) {
				threadStack.a(currentThread);
				currentThread = thread;
			}
		}
		internal void b5() {
			if (threadStack.c() > 0) {
				currentThread = (Thread) threadStack.b(threadStack.c()-1);
				threadStack.a(threadStack.c() - 1);
			} else {
				currentThread = null;
			}
		}
		protected internal override String cw(ConfigSetting config) {
			if (config.a("AbsoluteTimeout")) {
				// When config.a() is true, the current value is returned as text; otherwise the
				// setting's value is applied and hx is returned.
				if (config.a()) {
					return ibp41d4.hx + c7().ToString();
				} 
				r(config.d());
			} else if (config.a("UseMasterThread")) {
				if (config.a()) {
					return ibp41d4.hx + GetUseMasterThread().ToString();
				}
				SetUseMasterThread(config.d());
			} else if (config.a("SynchronizeEvents")) {
				if (config.a()) {
					return ibp41d4.hx + GetSynchronizeEvents().ToString();
				}
				SetSynchronizeEvents(config.d());
			} else if (config.a("TimeoutInMilliseconds")) {
				if (config.a()) {
					return ibp41d4.hx + (timeoutUnit == 1).ToString();
				}
				timeoutUnit = config.d() ? 1 : 1000;
			} else if (config.a("GuiAvailable")) {
				if (config.a()) {
					return ibp41d4.hx + c3().ToString();
				}
				bp(config.d());
			} else if (config.a("RecordToFile")) {
				if (config.a()) {
					return c6();
				}
				bh(config.f());
			} else {
				return base.cw(config);
			}
			return ibp41d4.hx;
		}
		virtual public void r(bool value) {
			absoluteTimeout = value;
		}
		virtual public bool c7() {
			return absoluteTimeout;
		}
		public void bh(String fileName) {
			recordFile = fileName;
		}
		public String c6() {
			return recordFile;
		}
		virtual public void a7(int value) {
			lock (x) {
				timeout = value;
				SystemHelper.a(x);
			}
		}
		public int c4() {
			return timeout;
		}
		internal void ai() {
			lock (x) {
				if (synchronizeEvents) {
					SyncToMasterThread();
				}
				RestartTimer();
				u = null;
			}
		}
		virtual internal void RestartTimer() {
			// A timeout of 0 stores 0, which c5() treats as having no deadline.
			timeoutStart = (timeout == 0 ? 0 : j2cs.ibp41o.a());
		}
		virtual public void a8() {
			Interrupt();
		}
		virtual internal void Interrupt() {
			lock (x) {
				d(new LibraryException(301, "Interrupted."));
				SystemHelper.a(x);
			}
		}
		private Object GetHttpContext() {
			return System.Web.HttpContext.Current;
		}
		private Object TryGetHttpContext() {
			try {
				return this.GetHttpContext();
			} catch {
				return null;
			}
		}
		public override void c7(bool value) {
			Interrupt();
		}
		public override void bp(bool value) {
			lock (x) {
				guiAvailable = value;
				if (value) {
					// A requested true stays true only when there is no HttpContext.Current; if
					// reading it throws, the context counts as absent.
					guiAvailable = (TryGetHttpContext() == null);
				}
			}
		}
		public bool c3() {
			return guiAvailable;
		}
		public void v(int value) {
			// With AbsoluteTimeout off, each call restarts a running timer, so the deadline counts
			// from the latest call; with it on, the deadline stays where ai() set it.
			if (!absoluteTimeout && timeoutStart != 0) {
				RestartTimer();
			}
		}
		internal void c5() {
			// With no deadline the amount is 100. Otherwise it is timeoutStart + timeout *
			// timeoutUnit minus the j2cs.ibp41o.a() value: timeout 5, unit 1000 and 1200 elapsed
			// give 3800.
			int t = (timeoutStart == 0 ? 100 : (int) (timeoutStart + (timeout * timeoutUnit) - j2cs.ibp41o.a()));
			@as(t);
		}
		virtual internal void @as(int remaining) {
			lock (x) {
				// A negative amount means the deadline has passed, so error 201 is raised before
				// any waiting.
				if (remaining < 0) {
					throw new LibraryException(201, "Timeout.");
				}
				dh();
				if (guiAvailable) {
					if (System.Windows.Forms.Application.MessageLoop) {
						System.Windows.Forms.Application.DoEvents();
					}
				}
				if (remaining > 0) {
					// The amount passed is capped at 20: 3800 passes 20, 7 passes 7, and 0 skips
					// the call.
					SystemHelper.a(x, ((remaining > 20 ? 20 : remaining)));
				}
				dh();
			}
		}
		internal void c0() {
			// Any earlier recorder is closed first, ignoring close errors. An empty RecordToFile
			// leaves recording off.
			if (recorder != null) {
				try {
					recorder.cl();
				} catch (IOException) {
				}
				recorder = null;
			}
			if (recordFile.Length > 0) {
				try {
					recorder = new j2cs.ibp41j(recordFile, true);
				} catch (IOException) {
					throw new LibraryException(303, "Error opening file to record.");
				}
			}
		}
		internal void c2() {
			if (recorder != null) {
				try {
					recorder.cl();
				} catch (IOException) {
				}
			}
		}
		internal void a(int direction, byte[] data, int offset, int count) {
			// Empty chunks are not recorded.
			if (count > 0) {
				Record(direction, TextUtil.d(data, offset, count), "");
			}
		}
		internal void Record(int direction, String text, String extra) {
			if (recorder != null && (text.Length > 0 || extra.Length > 0)) {
				try {
					// Direction 0 becomes an expect line and direction 1 a send line; any other
					// direction writes nothing.
					switch (direction) {
						case 0:
							recorder.ci(TextUtil.f("\r\nexpect -exact \""));
							WriteEscaped(text);
							WriteEscaped(extra);
							recorder.ci(TextUtil.f("\"\r\n"));

							break;
						case 1:
							recorder.ci(TextUtil.f("\r\nsend -nonewline \""));
							WriteEscaped(text);
							WriteEscaped(extra);
							recorder.ci(TextUtil.f("\"\r\n"));

							break;
					}
				} catch (IOException) {
					throw new LibraryException(304, "Error writing recorded data to file.");
				}
			}
		}

		internal void WriteEscaped(String text) {
			try {
				for (int t = 0; t < text.Length; t++) {
					char ch = text[t];
					// Backslash-escapes the characters that are special inside a double-quoted
					// expect string, so a"b is written as a\"b.
					if (ch == '\\' || ch == '$' || ch == '"' || ch == '{' || ch == '}' || ch == '[' || ch == ']') {
						recorder.ci(TextUtil.f("\\"));
					}
					recorder.ch(ch);
				}
			} catch (IOException) {
				throw new LibraryException(304, "Error writing recorded data to file.");
			}
		}
		internal void c1() {
			Interrupt();
		}
		internal bool da() {
			return GetUseMasterThread();
		}
		protected internal int d {
			get { return timeout; }
		}
		protected internal long e {
			get { return timeoutStart; }
			set { timeoutStart = value; }
		}
		protected internal Thread h {
			get { return currentThread; }
		}
		protected internal bool j {
			get { return synchronizeEvents; }
		}
		static internal String[] RecordSourceNames = new String[]{"CLIENT", "SERVER", "INFO"};
	}
}
