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

	interface ibp41b7 {
		int cp(byte[] buffer, int offset, int count);
		void cq(byte[] buffer, int offset, int count, int flags, int position);
		void cr(byte[] data);
		void cs(ibp41gl listener);
		void ct();
		void cu();
		void cv();
	}

	interface ibp41bd {
		void a(int code);
		void a(int code, string text, byte[] data);
	}

	interface ICompositeValueSource : IValueGroupSource, ibp41j6 {

		ibp41fs GetCompositeValue();
	} // ICompositeValueSource

	interface IItemStore {

		ibp41km[] ListItems();
		ibp41k7 OpenItem(string name, byte[] data);
		ibp41km[] FindItems(string filter);
		IntPtr GetHandle();
		string GetValue(string name, string defaultValue);
		bool Contains(string name);
		string Resolve(string name);
		ibp41j6 CreateEntry(string name, string value);
		string Describe(string name, byte[] data);
		ibp41lg CreateFromData(string name, byte[] data);
		void Import(int format, byte[] data, string options);
		int GetCount();
		void SetHandle(IntPtr handle);
	}

	interface ibp41ch {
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
		void OnNotice(string text);
		void OnValidate(byte[] data, string subject, string issuer, string status, bool[] accept);
	}

	interface IContentHandler {

		void HandleBytes(byte[] data);
		void HandleText(string text);
		void HandleOpen(string space, string name, string fullName, bool flag);
		void HandleLine(string text);
		void HandleMessage(int code, string text);
		void HandleList(string name, string[] values);
		void HandleSection(string text);
		void HandleInstruction(string text);
		void HandleComment(string text);
		void HandlePair(string name, string value);
		void HandleClose(string space, string name, string fullName, bool flag);
		void HandleAttribute(string name, string value);
	}

	interface IMessageHandler {
		void HandleMessage(int code, string text);
	}

	interface IEntryValueSource : ibp41j6, IValueSource {

		ibp41fs GetEntryValue();
	} // IEntryValueSource

	interface ibp41ei {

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
		void OnMessage(int code, string text);
	}

	interface ITransferEvents {
		void OnBlock(byte[] data, string first, string second, string third, int start, int end);
		void OnItem(byte[] data, string first, string second, string third, bool flag);
		void OnMessage(int code, string text);
		void OnText(string text);
	}

	interface ibp41hr {
		void v(int code);
	}

	interface IValueGroup {

		ibp41fs GetFirst();
		ibp41fs GetSecond();
		ibp41fs GetThird();
	}

	interface IByteSource {

		byte[] GetBytes();
	}

	interface ibp41go {

		void p(byte[] buffer, int offset, int count);
		void q(byte[] buffer, int offset, int count, int flags);
		Object j();
		void o(ibp41b7 pfuncAddData);
		void g(string address);
		void f(string option);
		void h(bool enabled);
		void i(ibp41km item);
		void k(Object state);
		void l(int timeout);
		void m(ibp41gb httpCallback);
		void n(ibp41ci sastCallback);
		void r();
	}

	interface IStreamControl {

		void dq(bool value);
		void dr(byte[] buffer, int offset, int count);
		void ds(int value);
		void dt();
		void du();
	}

	interface ibp41hq {
		void t(byte[] buffer, int offset, int count);
		byte[] v();
		long u();
	}

	interface IKeyedValueSource : ibp41lg, IValueSource {

		ibp41fs GetKeyedValue();
	} // IKeyedValueSource

	interface ibp41j5 {
		void a(int code, string text);
		void a(string name, int code, string text);
		void a(byte[] data, bool last);
		void b(int code, string text);
		void c(int code, string text);
		void a();
	}
	
	interface IExtendedValueSource : IEntryValueSource {

		ibp41fs GetFirstValue();
		ibp41fs GetSecondValue();
		ibp41fs GetThirdValue();
		ibp41fs GetFourthValue();
		ibp41fs GetFifthValue();
		ibp41fs GetSixthValue();
	} // IExtendedValueSource

	interface ibp41jg {
		void a(byte[] buffer, int offset, int count);
	}

	interface IStringListSource {
		String[] GetItems();
		bool HasItems();
	}

	interface ibp41k3 {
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

		IValueGroup GetValueGroup();
	} // IValueGroupSource

	interface IRawDataEvents : ISecureEvents {
		void OnIncoming(byte[] data);
		void OnOutgoing(byte[] data);
		void OnEntry(string first, string second, string third);
	}

	interface IGroupedValueSource : IValueGroupSource, ibp41lg {

		ibp41fs GetGroupedValue();
	} // IGroupedValueSource

	interface IValueSource {

		ibp41fs GetValue();
	} // IValueSource

	// implemented by the socket client (ibp41gf); no member is called through it
	interface ibp41ls {
	}

	interface INameSource {
		string GetName();
	}

#pragma warning restore CS1591
} // nsoftware.core
