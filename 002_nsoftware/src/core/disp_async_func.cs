using System;
using System.Runtime;
using System.Runtime.CompilerServices;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using nsoftware.Sys.Internal.Public;

namespace nsoftware.core
{
#pragma warning disable CS1591

	delegate Object ObjectHandler(Object param);

	interface IDataReceiver {
		int cp(byte[] buffer, int offset, int count);
		void cq(byte[] buffer, int offset, int count, int flags, int position);
		void cr(byte[] data);
		void cs(LibraryException listener);
		void ct();
		void cu();
		void cv();
	}

	interface IResultCallback {
		void a(int code);
		void a(int code, string text, byte[] data);
	}

	interface ICompositeValueSource : IValueGroupSource, ibp41j6 {

		ibp41fs cn(); // private value x
	} // ICompositeValueSource

	interface IItemStore {

		ibp41km[] di(); // ListItems
		RecordData c9(string name, byte[] data); // OpenItem
		ibp41km[] dh(string filter); // FindItems
		IntPtr dj(); // GetHandle
		string dd(string name, string defaultValue); // GetValue
		bool de(string name); // Contains
		string df(string name); // Resolve
		ibp41j6 da(string name, string value); // CreateEntry
		string dc(string name, byte[] data); // Describe
		ibp41lg db(string name, byte[] data); // CreateFromData
		void c8(int format, byte[] data, string options); // Import
		int dg(); // GetCount
		void dk(IntPtr handle); // SetHandle
	}

	interface IClientEvents {
		void a(int code, string text);
		void a(string name, int code, string text);
		void b(int code, string text);
		void a(int code);
		void c(int code, string text);
		void a(string name, string value);
		void a(String name, Boolean[] result);
		void a(string first, string second, string third, string fourth, string fifth, bool flag);
		void b(string name, int code, string text);
		void b(int code);
		void a(int direction, long total, int percent, byte[] data);
	}

	interface ISecureEvents {
		void a9(string text);
		void ba(byte[] data, string subject, string issuer, string status, bool[] accept);
	}

	interface IContentHandler {

		void aa(byte[] data);
		void af(string text);
		void y(string space, string name, string fullName, bool flag);
		void ac(string text);
		void ad(int code, string text);
		void ae(string name, string[] values);
		void ag(string text);
		void ah(string text);
		void ab(string text);
		void ai(string name, string value);
		void z(string space, string name, string fullName, bool flag);
		void aj(string name, string value);
	}

	interface IMessageHandler {
		void ad(int code, string text);
	}

	interface IEntryValueSource : ibp41j6, IValueSource {

		ibp41fs bj(); // private exponent
	} // IEntryValueSource

	interface ISessionEvents {

		void a(int code, string text);
		void a(string name, int code, string text);
		void b(int code, string text);
		void a(string name, string value);
		void a(string name, bool[] result);
		void a(string first, string second, string third, string fourth, string fifth, bool flag);
		void a(int code);
		void a(int direction, long total, int percent, byte[] data);
		void b(int code);
		void c(int code, string text);
	}

	interface IMessageSecureEvents : ISecureEvents {
		void a(int code, string text);
	}

	interface ITransferEvents {
		void b0(byte[] data, string first, string second, string third, int start, int end); // OnBlock
		void b1(byte[] data, string first, string second, string third, bool flag); // OnItem
		void b2(int code, string text); // OnMessage
		void b3(string text); // OnText
	}

	interface IStatusSink {
		void v(int code);
	}

	interface IValueGroup {

		ibp41fs cx(); // p
		ibp41fs cy(); // q
		ibp41fs cz(); // g
	}

	interface IByteSource {

		byte[] c2(); // encoded key
	}

	interface IRequestChannel {

		void p(byte[] buffer, int offset, int count);
		void q(byte[] buffer, int offset, int count, int flags);
		Object j();
		void o(IDataReceiver pfuncAddData);
		void g(string address);
		void f(string option);
		void h(bool enabled);
		void i(ibp41km item);
		void k(Object state);
		void l(int timeout);
		void m(SessionCache httpCallback);
		void n(ISecureEvents sastCallback);
		void r();
	}

	interface IStreamControl {

		void dq(bool value);
		void dr(byte[] buffer, int offset, int count);
		void ds(int value);
		void dt();
		void du();
	}

	interface IBufferedSink {
		void t(byte[] buffer, int offset, int count);
		byte[] v();
		long u();
	}

	interface IKeyedValueSource : ibp41lg, IValueSource {

		ibp41fs a(); // public exponent
	} // IKeyedValueSource

	interface IDataEvents {
		void a(int code, string text);
		void a(string name, int code, string text);
		void a(byte[] data, bool last);
		void b(int code, string text);
		void c(int code, string text);
		void a();
	}
	
	interface IExtendedValueSource : IEntryValueSource {

		ibp41fs bd(); // public exponent
		ibp41fs be(); // prime p
		ibp41fs bf(); // prime q
		ibp41fs bg(); // exponent p
		ibp41fs bh(); // exponent q
		ibp41fs bi(); // CRT coefficient
	} // IExtendedValueSource

	interface IByteWriter {
		void a(byte[] buffer, int offset, int count);
	}

	interface IStringListSource {
		String[] a();
		bool b();
	}

	interface IConnectionSettings {
		void bd(string name);
		String cr();
		void a0(int value);
		int a1();
		void a2(int value);
		int a3();
		void a4(int value);
		int a5();
		bool at();
		bool au();
		bool cj();
		void aw(ibp41km item);
		ibp41km av();
	}

	interface IValueGroupSource {

		IValueGroup c1(); // domain parameters
	} // IValueGroupSource

	interface IRawDataEvents : ISecureEvents {
		void a(byte[] data);
		void b(byte[] data);
		void a(string first, string second, string third);
	}

	interface IGroupedValueSource : IValueGroupSource, ibp41lg {

		ibp41fs c0(); // public value y
	} // IGroupedValueSource

	interface IValueSource {

		ibp41fs bk(); // modulus
	} // IValueSource

	// implemented by the socket client (ibp41gf); no member is called through it
	interface ibp41ls {
	}

	interface INameSource {
		string GetName();
	}

#pragma warning restore CS1591
} // nsoftware.core
