/*
 * Collects name/value form variables and, on action 1, encodes them in the way chosen by h: a
 * URL-encoded query passed to d, multipart parts built through an ibp41e2, or a query appended to
 * b1() and passed to a4. Perform serialises actions with the lock object x and currentAction, so
 * starting an action while another runs throws error 143. When the owner implements
 * ISessionEvents, the event overrides forward callbacks to it.
 */
using System;
namespace nsoftware.core {
	
	internal class ibp41gm : ibp41hu {
		
		/// <summary>
		/// Zero means idle; it is set under lock x and reset in Perform's finally block.
		/// </summary>
		private int currentAction = 0;
		private int method = 0; //used to store method
		private nsoftware.core.j2cs.ibp41d formVars = new nsoftware.core.j2cs.ibp41d();
		private ibp41e2 multipart = null;
		private ISessionEvents events = null;
		
		public ibp41gm(object owner, object lockObject) : base(owner, lockObject) {
			if (owner is ISessionEvents) {
				events = (ISessionEvents) owner;
			}
			
			multipart = new ibp41e2(null, lockObject);
			multipart.b(- 1);
		}
		
		public void  f(string name, string value) {
			formVars.Add((object) new ibp41e6(name, value));
		}
		
		public void  ar() {
			e(0);
		}
		
		public void  @as() {
			e(1);
		}
		
		private String BuildQuery() {
			nsoftware.core.j2cs.ibp41a StringBuffer = new nsoftware.core.j2cs.ibp41a();
			// For example, vars (a,1) and (b,2) give "a=1&b=2" if ibp41k.a leaves them unchanged.
			// '&' goes only between entries, so an empty list gives "".
			for (int index = 0; index < ap(); index++) {
				//append var name
				ibp41e6 formVar = k(index);
				StringBuffer.a(nsoftware.core.j2cs.ibp41k.a(formVar.m()));
				StringBuffer.a('=');
				StringBuffer.a(nsoftware.core.j2cs.ibp41k.a(formVar.a()));
				if (index < (ap() - 1))
					StringBuffer.a('&');
			}
			return StringBuffer.b();
		}
		
		public void  e(int action) {
			Perform(action);
		}
		
		private void  Perform(int action) {
			// Action 0 calls c1 without the lock or the busy check.
			if (action == 0) {
				c1();
			}
			else {
				lock(x) {
					// The check and the assignment share one lock, so two threads cannot both
					// pass.
					if (currentAction != 0) throw new LibraryException(143, "Busy performing other action.");
					ai();
					currentAction = action;
				}
				try {
					// Clears the vars and sets method 0 through h, then returns before the switch;
					// the finally block still resets currentAction.
					if (action == 2) {
						formVars.Clear();
						h(0);
						multipart.f(5);
						base.e(4);
						return ;
					}
					
					switch (method) {
						case 0: 
							d(TextUtil.f(BuildQuery()));
							base.e(2);
							break;
						
						case 1: 
							multipart.f(5);
							nsoftware.core.j2cs.ibp41d parts = multipart.j();
							for (int i = 0; i < ap(); i++) {
								ibp41e6 formVar = k(i);
								// The ibp41e6 objects stored in formVars are changed in place and
								// also added to parts, so both lists hold the same objects.
								formVar.a(TextUtil.f(formVar.a()));
								formVar.a(0);
								formVar.j("Content-Disposition: form-data; name=\"" + formVar.m() + "\"" + ibp41d4.hz);
								parts.Add((object) formVar);
							}
							multipart.f(4);
							// The quoted boundary from multipart.e() replaces the string h passed
							// to a1.
							a1("multipart/form-data; boundary=\"" + multipart.e() + "\"");
							d(multipart.c());
							base.e(2);
							break;
						
						case 2: 
							// For example, b1() "/p" with var x=1 gives "/p?x=1".
							a4(b1() + "?" + BuildQuery());
							base.e(1);
							break;
						}
				}
				
				finally {
					lock(x) {
						currentAction = 0;
					}
				}
			}
		}
		
		/// <summary>
		/// Method values outside 0–2 are stored, but a1 is not called.
		/// </summary>
		public void  h(int value) {
			//set method
			method = value;
			switch (method) {
				
				case 0: 
					a1("application/x-www-form-urlencoded");
					break;
				
				case 1: 
					a1("multipart/form-data");
					break;
				
				case 2: 
					a1("");
					break;
				}
		}

		public ibp41e6 k(int index) {
			j(index);
			return (ibp41e6) formVars.b(index);
		}
		
		/// <summary>
		/// Valid indexes run from 0 to count-1. An empty slot gets a new empty ibp41e6 before k
		/// reads it.
		/// </summary>
		internal void  j(int index) {
			if (index < 0 || index >= formVars.c()) {
				throw new LibraryException(202, "Invalid FormVarIndex.");
			}
			
			if (formVars.b(index) == null)
				formVars.a((object) new ibp41e6(), index);
		}
		
		public nsoftware.core.j2cs.ibp41d aw() {
			return formVars;
		}

		public int ap() {
			return formVars.c();
		}

		public void  i(int count) {
			if (count < 0) {
				throw new LibraryException(202, "Invalid FormVarCount.");
			}
			formVars.c(count);
		}
		
		public override void  br(int code, System.String text) {
			if (events != null)
				events.a(code, text);
		}
		
		public override void  bs(System.String name, int code, System.String text, System.String extra) {
			if (events != null)
				events.a(name, code, text);
		}
		
		public override void  bn(System.String text, bool[] flags) {
			if (events != null)
				events.a(text, flags);
		}
		
		public override void  bt(int code, System.String text) {
			base.bt(code, text);
			if (events != null) {
				events.b(code, text);
			}
		}
		
		public override void  bc(System.String name, System.String value) {
			// Forwarded only while u is null.
			if (events != null && u == null)
				events.a(name, value);
		}
		
		public override void  bo(System.String name, System.String value, System.String expires, System.String domain, System.String path, bool secure) {
			if (events != null && u == null)
				events.a(name, value, expires, domain, path, secure);
		}
		
		public override void  bu(int direction) {
			if (direction == 1)
				if (events != null)
					events.a(direction);
		}
		
		public override void  co(int direction, long bytes, byte[] text) {
			if (direction == 1)
				if (events != null)
					events.a(direction, bytes, ((ProtocolClient)this).n[direction].a(bytes), text);
		}
		
		public override void  bw(int direction) {
			if (direction == 1)
				if (events != null)
					events.b(direction);
		}
		
		public override void  bz(int code, System.String text) {
			if (events != null)
				events.c(code, text);
		}
	}
}
