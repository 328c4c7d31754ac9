/*
 * Exposes an ibp41ac object through EPCardType, whose typed properties each forward a read or a
 * write to it, and exposes collections of such objects through EPCardTypeList. The list stores
 * only inner ibp41ac objects. Values coming in are unwrapped, and values read out get an
 * EPCardType wrapper around the stored object, so a wrapper and its list element share state.
 * EPCardTypeEnumerator applies the list's Wrap delegate during generic enumeration. Setters turn a
 * LibraryException into an IBizPayException.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using nsoftware.core;
using nsoftware.core.j2cs;
namespace nsoftware.IBizPay {
/// <summary>
/// ExpandableObjectConverter lets a designer grid expand an instance into its properties. Each
/// DefaultValue attribute below only tells designers and serializers the default; it does not set
/// anything.
/// </summary>
[TypeConverter(typeof(ExpandableObjectConverter))]
public class EPCardType : ICloneable, IDisposable, IStringListSource {
	/// <summary>
	/// This is the only state. Dispose sets it to null, and after that any property access or Clone
	/// throws NullReferenceException.
	/// </summary>
	private ibp41ac obj = null;
	public EPCardType() { obj = new ibp41ac(); }
	/// <summary>
	/// Arguments go straight to the ibp41ac constructor, and this class checks none of them itself.
	/// </summary>
	public EPCardType(string cardNumber, int expMonth, int expYear) { obj = new ibp41ac(cardNumber, expMonth, expYear); }
	public EPCardType(string cardNumber, int expMonth, int expYear, string CVV2Data) { obj = new ibp41ac(cardNumber, expMonth, expYear, CVV2Data); }
	internal EPCardType(ibp41ac obj) { this.obj = obj; }
	internal ibp41ac Unwrap() { return obj; }
	[DefaultValue("")]
	public string Aggregate {
		// Reads use c() and writes use a(string). For most properties the read and write members
		// differ, so check both when changing either one.
		get {
			return obj.c();
		}
		set {
			// A LibraryException is rethrown as an IBizPayException built from it, and other
			// exception types pass through unchanged. No getter translates exceptions.
			try {
				obj.a(value);
			} catch(LibraryException ex) {
				throw new IBizPayException(ex);
			}
		}
	}
	[DefaultValue(TCardTypes.ctUnknown)]
	public TCardTypes CardType {
		get {
			// The int is cast without a range check, so a value with no named TCardTypes member
			// comes back as that raw number instead of throwing.
			return (TCardTypes)obj.d();
		}
		set {
			try {
				obj.c((int)value);
			} catch(LibraryException ex) {
				throw new IBizPayException(ex);
			}
		}
	}
	[DefaultValue("")]
	public string CVV2Data {
		get {
			return obj.h();
		}
		set {
			try {
				obj.c(value);
			} catch(LibraryException ex) {
				throw new IBizPayException(ex);
			}
		}
	}
	[DefaultValue(TCVVIndicators.cvNotSet)]
	public TCVVIndicators CVVIndicator {
		get {
			return (TCVVIndicators)obj.f();
		}
		set {
			try {
				obj.b((int)value);
			} catch(LibraryException ex) {
				throw new IBizPayException(ex);
			}
		}
	}
	[DefaultValue(1)]
	public int ExpMonth {
		get {
			return obj.a();
		}
		set {
			try {
				obj.a(value);
			} catch(LibraryException ex) {
				throw new IBizPayException(ex);
			}
		}
	}
	[DefaultValue(0)]
	public int ExpYear {
		get {
			return obj.b();
		}
		set {
			try {
				obj.d(value);
			} catch(LibraryException ex) {
				throw new IBizPayException(ex);
			}
		}
	}
	[DefaultValue("")]
	public string Number {
		get {
			return obj.e();
		}
		set {
			try {
				obj.b(value);
			} catch(LibraryException ex) {
				throw new IBizPayException(ex);
			}
		}
	}
	/// <summary>
	/// A second call finds obj null and does nothing. The inner object is disposed only if it
	/// implements IDisposable.
	/// </summary>
	public void Dispose() { if (obj != null && obj is IDisposable) ((IDisposable)obj).Dispose(); obj = null; }
	public object Clone() { return new EPCardType((ibp41ac)obj.g()); }
	string[] IStringListSource.a() { if (obj is IStringListSource) return ((IStringListSource)obj).a(); else return new string[0]; }
	bool IStringListSource.b() { if (obj is IStringListSource) return ((IStringListSource)obj).b(); else return false; }
}
/// <summary>
/// Every mutating member throws NotSupportedException when readOnly is true, while reads stay
/// allowed. Elements live in m_List as inner objects, not as wrappers.
/// </summary>
public sealed class EPCardTypeList : ICloneable, IList<EPCardType>, IList {
	private IList m_List = null;
	private bool readOnly = false;
	internal EPCardTypeList(IList list, bool readOnly) {
		m_List = list;
		this.readOnly = readOnly;
	}
	public void Add(EPCardType value) {
		if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
		m_List.Add(UnwrapHelper(value));
	}
	/// <summary>
	/// Matching runs on the unwrapped inner objects, so the underlying list's comparison of those
	/// objects decides the result, not the identity of the wrapper passed in.
	/// </summary>
	public bool Contains(EPCardType value) {
		return m_List.Contains(UnwrapHelper(value));
	}
	public int IndexOf(EPCardType value) {
		return m_List.IndexOf(UnwrapHelper(value));
	}
	public void Insert(int index, EPCardType value) {
		if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
		m_List.Insert(index, UnwrapHelper(value));
	}
	/// <summary>
	/// IList.Remove returns nothing, so presence is checked first. Removing an absent card leaves
	/// the list unchanged and returns false.
	/// </summary>
	public bool Remove(EPCardType value) {
		if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
		bool exists = m_List.Contains(UnwrapHelper(value));
		m_List.Remove(UnwrapHelper(value));
		return exists;
	}
	/// <summary>
	/// Copying starts at the given array index and stops at the array's end without throwing. For
	/// example, with five elements, a length-3 array and index 1, only the first two elements land,
	/// in slots 1 and 2.
	/// </summary>
	public void CopyTo(EPCardType[] array, int index) {
		IEnumerator enumerator = GetEnumerator();
		while (enumerator.MoveNext() && index < array.Length) array.SetValue(WrapHelper(enumerator.Current), index++);
	}
	public IEnumerator<EPCardType> GetEnumerator() {
		return new EPCardTypeEnumerator(m_List.GetEnumerator(), new ObjectHandler(Wrap));
	}
	public int Add(Object value) {
		if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
		return m_List.Add(UnwrapHelper(value));
	}
	public bool Contains(Object value) {
		return m_List.Contains(UnwrapHelper(value));
	}
	public int IndexOf(Object value) {
		return m_List.IndexOf(UnwrapHelper(value));
	}
	public void Insert(int index, Object value) {
		if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
		m_List.Insert(index, UnwrapHelper(value));
	}
	Object IList.this[int index] {
		get { return WrapHelper(m_List[index]); }
		set { if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
		      m_List[index] = UnwrapHelper(value); }
	}
	public void Remove(Object value) {
		if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
		m_List.Remove(UnwrapHelper(value));
	}
	public void CopyTo(System.Array array, int index) {
		IEnumerator enumerator = m_List.GetEnumerator();
		while (enumerator.MoveNext() && index < array.Length) array.SetValue(WrapHelper(enumerator.Current), index++);
	}
	static private Object Wrap(Object o) { if (o is EPCardType) return o; else return new EPCardType((ibp41ac)o); }
	static private Object Unwrap(Object o) { if (o is ibp41ac) return o; else return ((EPCardType)o).Unwrap(); }
	private Object WrapHelper(Object o) { return o == null ? null : Wrap(o); }
	private Object UnwrapHelper(Object o) { return o == null ? null : Unwrap(o); }
	public int Count { get { return m_List.Count; } }
	public bool IsSynchronized { get { return m_List.IsSynchronized; } }
	public Object SyncRoot { get { return m_List.SyncRoot; } }
	public void AddRange(EPCardTypeList coll) { foreach (EPCardType i in coll) Add((EPCardType)i.Clone()); }
	public void Clear() { if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
	                      m_List.Clear(); }
	public bool IsFixedSize { get { return m_List.IsFixedSize; } }
	public bool IsReadOnly { get { return readOnly; } }
	public void RemoveAt(int index) { if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
	                                  m_List.RemoveAt(index); }
	/// <summary>
	/// Each read builds a new wrapper, so two reads give distinct EPCardType objects over one inner
	/// object. Setting their properties changes the stored element even when the list is read-only.
	/// </summary>
	public EPCardType this[int index] {
		get { return (EPCardType)WrapHelper(m_List[index]); }
		set { if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
		      m_List[index] = UnwrapHelper(value); }
	}
	IEnumerator IEnumerable.GetEnumerator() {
		return new MappingEnumerator(m_List.GetEnumerator(), new ObjectHandler(Wrap));
	}
	/// <summary>
	/// Each element is copied by Clone into a new ibp41d, and the readOnly flag is kept, so a clone
	/// of a read-only list is read-only too.
	/// </summary>
	public object Clone() {
		ibp41d l = new ibp41d();
		for (int i = 0; i < Count; i++) l.Add(UnwrapHelper(this[i].Clone()));
		return new EPCardTypeList(l, readOnly);
	}
}
/// <summary>
/// Wraps elements through the given delegate only when Current is read. MoveNext and Reset go
/// straight to the inner enumerator.
/// </summary>
public class EPCardTypeEnumerator : IEnumerator<EPCardType> {
	ObjectHandler Wrap = null;
	private IEnumerator m_Enumerator = null;
	internal EPCardTypeEnumerator(IEnumerator enumerator, ObjectHandler wrap) { m_Enumerator = enumerator; Wrap = wrap; }
	protected object WrapHelper(Object o) { return o == null ? null : Wrap(o); }
	public EPCardType Current { get { return (EPCardType)WrapHelper(m_Enumerator.Current); } }
	Object IEnumerator.Current { get { return WrapHelper(m_Enumerator.Current); } }
	public bool MoveNext() { return m_Enumerator.MoveNext(); }
	public void Reset() { m_Enumerator.Reset(); }
	public void Dispose() { this.m_Enumerator=null; }
}
}
