/*
 * Records one call to the owner together with its arguments, so that it can be made later through
 * b(). Each setter overwrites the kind code and only the fields that its call uses.
 */
using System;

namespace nsoftware.core {
	///<summary>
	/// Internal class holding one pending call to its owner.
	///</summary>
	internal class ibp41i1 {
		internal ibp41i1(ibp41gf owner) {
			this.owner = owner;
		}

		internal void a(LibraryException e) {
			pending = PendingCall.EventE;
			target = e;
		}

		internal void a(String s, LibraryException e) {
			pending = PendingCall.TextEvent;
			text = s;
			target = e;
		}

		internal void b(LibraryException e) {
			pending = PendingCall.EventC;
			target = e;
		}

		internal void a(byte[] data, String s, String s1, String s2, bool[] a) {
			pending = PendingCall.Bytes;
			buffer = data;
			first = s;
			second = s1;
			third = s2;
			flags = a;
		}

		internal void a(String s) {
			pending = PendingCall.Text;
			third = s;
		}

		internal void a(LibraryException e, Object data, Object s) {
			pending = PendingCall.Objects;
			target = e;
			data1 = data;
			data2 = s;
		}
		
		/// <summary>
		/// Also drops the object references kept by an earlier Objects call. The Reset replay
		/// itself passes only the exception.
		/// </summary>
		internal void c(LibraryException e) {
			pending = PendingCall.Reset;
			target = e;
			data1 = null;
			data2 = null;
		}

		internal void b() {
			// The kind is cleared before the dispatch, so a call that the owner records while
			// handling this one stays pending and is not wiped.
			int m = pending;
			pending = 0;
			// None or an unknown kind does nothing. Argument fields are never cleared here.
			switch (m) {
				case PendingCall.Text:
					owner.bf(third);
					break;
				case PendingCall.Bytes:
					owner.a(buffer, first, second, third, flags);
					break;
				case PendingCall.Objects:
					owner.a(target, data1, data2);
					break;
				case PendingCall.Reset:
					owner.a(target);
					break;
				case PendingCall.EventE:
					owner.e(target);
					break;
				case PendingCall.TextEvent:
					owner.a(text, target);
					break;
				case PendingCall.EventC:
					owner.c(target);
					break;
			}
		}

		internal bool a() { return pending == PendingCall.None; }

		ibp41gf owner;

		private int pending;
		private LibraryException target;
		private String text;
		private Object data1;
		private Object data2;
		private byte[] buffer;
		private String first;
		private String second;
		private String third;
		private bool[] flags;

	}

	/// <summary>
	/// None (0) matches the field's default, so a new ibp41i1 reports nothing pending.
	/// </summary>
	internal class PendingCall {
		private PendingCall() {}
		internal const int None = 0;
		internal const int Bytes = 3;
		internal const int EventC = 5;
		internal const int TextEvent = 7;
		internal const int EventE = 4;
		internal const int Text = 2;
		internal const int Objects = 6;
		internal const int Reset = 8;
	}

}
