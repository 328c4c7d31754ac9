/*
 * Exposes an ibp41bw object through get-only properties, so outside code can read its values but
 * cannot set them. Disposal and cloning follow the same forwarding pattern as the other wrappers.
 */
using System;
using System.ComponentModel;
using nsoftware.core;
namespace nsoftware.IBizPay {
[TypeConverter(typeof(ExpandableObjectConverter))]
public class EPResponse : ICloneable, IDisposable, IStringListSource {
	private ibp41bw obj = null;
	/// <summary>
	/// A public instance wraps a new ibp41bw. With no setters, only the internal constructor can
	/// bring in an object that already holds values.
	/// </summary>
	public EPResponse() { obj = new ibp41bw(); }
	internal EPResponse(ibp41bw obj) { this.obj = obj; }
	internal ibp41bw Unwrap() { return obj; }
	[DefaultValue("")]
	public string ApprovalCode {
		get {
			return obj.j();
		}
	}
	[DefaultValue(false)]
	public bool Approved {
		get {
			return obj.i();
		}
	}
	[DefaultValue("")]
	public string AVSResult {
		get {
			return obj.c();
		}
	}
	[DefaultValue("")]
	public string Code {
		get {
			return obj.b();
		}
	}
	[DefaultValue("")]
	public string CVVResult {
		get {
			return obj.h();
		}
	}
	[DefaultValue("")]
	public string Data {
		get {
			return obj.f();
		}
	}
	[DefaultValue("")]
	public string ErrorCode {
		get {
			return obj.g();
		}
	}
	[DefaultValue("")]
	public string ErrorText {
		get {
			return obj.k();
		}
	}
	[DefaultValue("")]
	public string InvoiceNumber {
		get {
			return obj.l();
		}
	}
	[DefaultValue("")]
	public string ProcessorCode {
		get {
			return obj.e();
		}
	}
	[DefaultValue("")]
	public string Text {
		get {
			return obj.m();
		}
	}
	[DefaultValue("")]
	public string TransactionId {
		get {
			return obj.a();
		}
	}
	/// <summary>
	/// After this call obj is null, so reading any property throws NullReferenceException.
	/// </summary>
	public void Dispose() { if (obj != null && obj is IDisposable) ((IDisposable)obj).Dispose(); obj = null; }
	/// <summary>
	/// The clone wraps what obj.o() returns, cast to ibp41bw.
	/// </summary>
	public object Clone() { return new EPResponse((ibp41bw)obj.o()); }
	string[] IStringListSource.a() { if (obj is IStringListSource) return ((IStringListSource)obj).a(); else return new string[0]; }
	bool IStringListSource.b() { if (obj is IStringListSource) return ((IStringListSource)obj).b(); else return false; }
}
}
