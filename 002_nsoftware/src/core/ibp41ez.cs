/*
 * Forwards each socket callback that the base class raises straight to a method on the owning
 * ibp41gf object, passing the exception, data and flag unchanged and adding no logic of its own.
 */
using System;
namespace nsoftware.core{
	///<summary>
	/// Internal socket callback helper class.
	///</summary>
	internal class ibp41ez : ibp41kh {
		public ibp41ez(ibp41gf owner, System.Net.Sockets.Socket s, Object value) : base(owner, s, value) {
			this.owner = owner;
		}
		public override void ak(LibraryException e) { owner.f(e); }
		public override void al(LibraryException e) { owner.d(e); }
		public override void am(byte[] e, bool a) { owner.d(e, a); }
		public override void an(LibraryException e) { owner.b(e); }
		public override void ao() { owner.cy(); }
		public override void ap(int e, byte[] a) { owner.bv(e, a); }

		ibp41gf owner;
	}

}
