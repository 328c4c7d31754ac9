/*
 * EPCustomer exposes an ibp41ki object as a set of string properties, each of which reads or
 * writes that object. EPCustomerList keeps ibp41ki objects in an IList supplied by internal code.
 * It unwraps arguments before storing or searching them, and wraps stored objects on every read.
 * EPCustomerEnumerator performs that wrapping lazily as enumeration reaches each element. A
 * read-only flag set at construction blocks all changes made through the list itself.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using nsoftware.core;
using nsoftware.core.j2cs;
namespace nsoftware.IBizPay {
[TypeConverter(typeof(ExpandableObjectConverter))]
public class EPCustomer : ICloneable, IDisposable, IStringListSource {
	/// <summary>
	/// This field is set by the constructors and nulled by Dispose, and every property goes through
	/// it.
	/// </summary>
	private ibp41ki obj = null;
	public EPCustomer() { obj = new ibp41ki(); }
	/// <summary>
	/// This wrapper shares the given object rather than copying it. It is how list reads hand out
	/// elements whose edits reach the stored data.
	/// </summary>
	internal EPCustomer(ibp41ki obj) { this.obj = obj; }
	internal ibp41ki Unwrap() { return obj; }
	[DefaultValue("")]
	public string Address {
		// Address reads through b() but writes through k(string). Only State uses the same member
		// name for both, so check both sides when editing a property.
		get {
			return obj.b();
		}
		set {
			// The inner LibraryException is not exposed directly; callers see an IBizPayException
			// built from it.
			try {
				obj.k(value);
			} catch(LibraryException ex) {
				throw new IBizPayException(ex);
			}
		}
	}
	[DefaultValue("")]
	public string Aggregate {
		get {
			return obj.d();
		}
		set {
			try {
				obj.n(value);
			} catch(LibraryException ex) {
				throw new IBizPayException(ex);
			}
		}
	}
	[DefaultValue("")]
	public string City {
		get {
			return obj.n();
		}
		set {
			try {
				obj.b(value);
			} catch(LibraryException ex) {
				throw new IBizPayException(ex);
			}
		}
	}
	[DefaultValue("")]
	public string Country {
		get {
			return obj.l();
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
	public string Email {
		get {
			return obj.k();
		}
		set {
			try {
				obj.g(value);
			} catch(LibraryException ex) {
				throw new IBizPayException(ex);
			}
		}
	}
	[DefaultValue("")]
	public string Fax {
		get {
			return obj.g();
		}
		set {
			try {
				obj.c(value);
			} catch(LibraryException ex) {
				throw new IBizPayException(ex);
			}
		}
	}
	[DefaultValue("")]
	public string FirstName {
		get {
			return obj.c();
		}
		set {
			try {
				obj.m(value);
			} catch(LibraryException ex) {
				throw new IBizPayException(ex);
			}
		}
	}
	[DefaultValue("")]
	public string FullName {
		get {
			return obj.f();
		}
		set {
			try {
				obj.a(value);
			} catch(LibraryException ex) {
				throw new IBizPayException(ex);
			}
		}
	}
	[DefaultValue("")]
	public string Id {
		get {
			return obj.m();
		}
		set {
			try {
				obj.l(value);
			} catch(LibraryException ex) {
				throw new IBizPayException(ex);
			}
		}
	}
	[DefaultValue("")]
	public string LastName {
		get {
			return obj.o();
		}
		set {
			try {
				obj.i(value);
			} catch(LibraryException ex) {
				throw new IBizPayException(ex);
			}
		}
	}
	[DefaultValue("")]
	public string Phone {
		get {
			return obj.a();
		}
		set {
			try {
				obj.e(value);
			} catch(LibraryException ex) {
				throw new IBizPayException(ex);
			}
		}
	}
	[DefaultValue("")]
	public string State {
		get {
			return obj.h();
		}
		set {
			try {
				obj.h(value);
			} catch(LibraryException ex) {
				throw new IBizPayException(ex);
			}
		}
	}
	[DefaultValue("")]
	public string Zip {
		get {
			return obj.e();
		}
		set {
			try {
				obj.j(value);
			} catch(LibraryException ex) {
				throw new IBizPayException(ex);
			}
		}
	}
	/// <summary>
	/// The inner object is disposed only when it implements IDisposable, and obj becomes null
	/// either way. Repeated calls skip the first branch.
	/// </summary>
	public void Dispose() { if (obj != null && obj is IDisposable) ((IDisposable)obj).Dispose(); obj = null; }
	/// <summary>
	/// The result wraps whatever obj.i() returns after a cast to ibp41ki. If that value is another
	/// type, the cast throws InvalidCastException.
	/// </summary>
	public object Clone() { return new EPCustomer((ibp41ki)obj.i()); }
	/// <summary>
	/// Both members forward to the inner object when it implements IStringListSource. Otherwise
	/// they report an empty array and false.
	/// </summary>
	string[] IStringListSource.a() { if (obj is IStringListSource) return ((IStringListSource)obj).a(); else return new string[0]; }
	bool IStringListSource.b() { if (obj is IStringListSource) return ((IStringListSource)obj).b(); else return false; }
}
public sealed class EPCustomerList : ICloneable, IList<EPCustomer>, IList {
	private IList m_List = null;
	private bool readOnly = false;
	/// <summary>
	/// The list is kept by reference, so later changes to it, by this class or its creator, show
	/// through here.
	/// </summary>
	internal EPCustomerList(IList list, bool readOnly) {
		m_List = list;
		this.readOnly = readOnly;
	}
	public void Add(EPCustomer value) {
		if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
		m_List.Add(UnwrapHelper(value));
	}
	public bool Contains(EPCustomer value) {
		return m_List.Contains(UnwrapHelper(value));
	}
	public int IndexOf(EPCustomer value) {
		return m_List.IndexOf(UnwrapHelper(value));
	}
	public void Insert(int index, EPCustomer value) {
		if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
		m_List.Insert(index, UnwrapHelper(value));
	}
	public bool Remove(EPCustomer value) {
		if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
		bool exists = m_List.Contains(UnwrapHelper(value));
		m_List.Remove(UnwrapHelper(value));
		return exists;
	}
	/// <summary>
	/// The generic enumerator already yields EPCustomer objects, so WrapHelper passes them through
	/// unchanged. Copying ends quietly when the array fills.
	/// </summary>
	public void CopyTo(EPCustomer[] array, int index) {
		IEnumerator enumerator = GetEnumerator();
		while (enumerator.MoveNext() && index < array.Length) array.SetValue(WrapHelper(enumerator.Current), index++);
	}
	public IEnumerator<EPCustomer> GetEnumerator() {
		return new EPCustomerEnumerator(m_List.GetEnumerator(), new ObjectHandler(Wrap));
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
	/// <summary>
	/// This walks the raw stored objects and wraps each one. Array.SetValue throws
	/// InvalidCastException if the array's element type cannot hold an EPCustomer.
	/// </summary>
	public void CopyTo(System.Array array, int index) {
		IEnumerator enumerator = m_List.GetEnumerator();
		while (enumerator.MoveNext() && index < array.Length) array.SetValue(WrapHelper(enumerator.Current), index++);
	}
	/// <summary>
	/// Unwrap casts anything that is not an ibp41ki to EPCustomer, so passing some other type
	/// throws InvalidCastException. The Helper variants map null to null before either call.
	/// </summary>
	static private Object Wrap(Object o) { if (o is EPCustomer) return o; else return new EPCustomer((ibp41ki)o); }
	static private Object Unwrap(Object o) { if (o is ibp41ki) return o; else return ((EPCustomer)o).Unwrap(); }
	private Object WrapHelper(Object o) { return o == null ? null : Wrap(o); }
	private Object UnwrapHelper(Object o) { return o == null ? null : Unwrap(o); }
	public int Count { get { return m_List.Count; } }
	public bool IsSynchronized { get { return m_List.IsSynchronized; } }
	public Object SyncRoot { get { return m_List.SyncRoot; } }
	/// <summary>
	/// Each element is cloned before Add, so later edits to coll's customers don't reach this list.
	/// A read-only target still throws on the first Add.
	/// </summary>
	public void AddRange(EPCustomerList coll) { foreach (EPCustomer i in coll) Add((EPCustomer)i.Clone()); }
	public void Clear() { if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
	                      m_List.Clear(); }
	public bool IsFixedSize { get { return m_List.IsFixedSize; } }
	/// <summary>
	/// This reports the wrapper's own flag, which can be true while m_List itself would accept
	/// changes.
	/// </summary>
	public bool IsReadOnly { get { return readOnly; } }
	public void RemoveAt(int index) { if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
	                                  m_List.RemoveAt(index); }
	/// <summary>
	/// Each get returns a fresh EPCustomer over the stored ibp41ki, so reference comparisons
	/// between two reads of one index are false.
	/// </summary>
	public EPCustomer this[int index] {
		get { return (EPCustomer)WrapHelper(m_List[index]); }
		set { if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
		      m_List[index] = UnwrapHelper(value); }
	}
	IEnumerator IEnumerable.GetEnumerator() {
		return new MappingEnumerator(m_List.GetEnumerator(), new ObjectHandler(Wrap));
	}
	/// <summary>
	/// For three customers, the result holds three new inner objects inside a new ibp41d. Each
	/// comes from cloning an element and unwrapping the clone back to ibp41ki.
	/// </summary>
	public object Clone() {
		ibp41d l = new ibp41d();
		for (int i = 0; i < Count; i++) l.Add(UnwrapHelper(this[i].Clone()));
		return new EPCustomerList(l, readOnly);
	}
}
public class EPCustomerEnumerator : IEnumerator<EPCustomer> {
	ObjectHandler Wrap = null;
	private IEnumerator m_Enumerator = null;
	internal EPCustomerEnumerator(IEnumerator enumerator, ObjectHandler wrap) { m_Enumerator = enumerator; Wrap = wrap; }
	protected object WrapHelper(Object o) { return o == null ? null : Wrap(o); }
	public EPCustomer Current { get { return (EPCustomer)WrapHelper(m_Enumerator.Current); } }
	Object IEnumerator.Current { get { return WrapHelper(m_Enumerator.Current); } }
	public bool MoveNext() { return m_Enumerator.MoveNext(); }
	public void Reset() { m_Enumerator.Reset(); }
	/// <summary>
	/// Only the reference to the inner enumerator is dropped; that enumerator is not disposed.
	/// Current or MoveNext afterwards throws NullReferenceException.
	/// </summary>
	public void Dispose() { this.m_Enumerator=null; }
}
}
