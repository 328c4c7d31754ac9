using System;
using System.Runtime;
using System.Runtime.CompilerServices;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using nsoftware.Sys.Internal.Public;
using ISecureEvents = nsoftware.core.ibp41ci;

namespace nsoftware.core
{
#pragma warning disable CS1591

	delegate Object ibp41al(Object param);

	interface IDataReceiver {
		int Read(byte[] buffer, int offset, int count);
		void Write(byte[] buffer, int offset, int count, int flags, int position);
		void Write(byte[] data);
		void SetListener(ibp41gl listener);
		void Begin();
		void End();
		void Abort();
	}

	interface IResultCallback {
		void Notify(int code);
		void Notify(int code, string text, byte[] data);
	}

	interface ICompositeValueSource : IValueGroupSource, ibp41j6 {

		ibp41fs cn(); // private value x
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

	interface IClientEvents {
		void OnMessage(int code, string text);
		void OnMessage(string name, int code, string text);
		void OnWarning(int code, string text);
		void OnCode(int code);
		void OnStatus(int code, string text);
		void OnPair(string name, string value);
		void OnQuery(String name, Boolean[] result);
		void OnRecord(string first, string second, string third, string fourth, string fifth, bool flag);
		void OnWarning(string name, int code, string text);
		void OnComplete(int code);
		void OnTransfer(int direction, long total, int percent, byte[] data);
	}

	interface ibp41ci {
		void a9(string text);
		void ba(byte[] data, string subject, string issuer, string status, bool[] accept);
	}

	interface ibp41d8 {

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

	interface ibp41e7 {
		void ad(int code, string text);
	}

	interface IEntryValueSource : ibp41j6, IValueSource {

		ibp41fs bj(); // private exponent
	} // IEntryValueSource

	interface ISessionEvents {

		void OnMessage(int code, string text);
		void OnMessage(string name, int code, string text);
		void OnWarning(int code, string text);
		void OnPair(string name, string value);
		void OnQuery(string name, bool[] result);
		void OnRecord(string first, string second, string third, string fourth, string fifth, bool flag);
		void OnCode(int code);
		void OnTransfer(int direction, long total, int percent, byte[] data);
		void OnComplete(int code);
		void OnStatus(int code, string text);
	}

	interface ibp41ep : ibp41ci {
		void a(int code, string text);
	}

	interface ITransferEvents {
		void OnBlock(byte[] data, string first, string second, string third, int start, int end);
		void OnItem(byte[] data, string first, string second, string third, bool flag);
		void OnMessage(int code, string text);
		void OnText(string text);
	}

	interface IStatusSink {
		void SetStatus(int code);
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

		void Write(byte[] buffer, int offset, int count);
		void Write(byte[] buffer, int offset, int count, int flags);
		Object GetState();
		void SetDataReceiver(IDataReceiver pfuncAddData);
		void SetAddress(string address);
		void SetOption(string option);
		void SetEnabled(bool enabled);
		void SetItem(ibp41km item);
		void SetState(Object state);
		void SetTimeout(int timeout);
		void SetHttpCallback(ibp41gb httpCallback);
		void SetSecureCallback(ISecureEvents sastCallback);
		void Reset();
	}

	interface IStreamControl {

		void SetActive(bool active);
		void Send(byte[] buffer, int offset, int count);
		void SetLimit(int limit);
		void Open();
		void Close();
	}

	interface IBufferedSink {
		void Append(byte[] buffer, int offset, int count);
		byte[] ToArray();
		long GetLength();
	}

	interface IKeyedValueSource : ibp41lg, IValueSource {

		ibp41fs a(); // public exponent
	} // IKeyedValueSource

	interface IDataEvents {
		void OnMessage(int code, string text);
		void OnMessage(string name, int code, string text);
		void OnData(byte[] data, bool last);
		void OnWarning(int code, string text);
		void OnStatus(int code, string text);
		void OnReset();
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
		void Write(byte[] buffer, int offset, int count);
	}

	interface ibp41jx {
		String[] a();
		bool b();
	}

	interface IConnectionSettings {
		void SetName(string name);
		String GetName();
		void SetFirstValue(int value);
		int GetFirstValue();
		void SetSecondValue(int value);
		int GetSecondValue();
		void SetThirdValue(int value);
		int GetThirdValue();
		bool IsFirstFlagSet();
		bool IsSecondFlagSet();
		bool IsThirdFlagSet();
		void SetItem(ibp41km item);
		ibp41km GetItem();
	}

	interface IValueGroupSource {

		IValueGroup c1(); // domain parameters
	} // IValueGroupSource

	interface ibp41kj : ibp41ci {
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

	interface INameSource {
		string GetName();
	}

#pragma warning restore CS1591
} // nsoftware.core
