/*
 * Exposes a typed, optionally read-only list of EPBank values over an untyped IList that stores
 * the unwrapped ibp41ab objects. Values are unwrapped on every write or lookup and wrapped on
 * every read, so callers only see EPBank while the inner list keeps internal objects. Enumeration
 * goes through EPBankEnumerator, which is handed the same Wrap function and converts each element
 * as it is read.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using nsoftware.core;
using nsoftware.core.j2cs;
namespace nsoftware.IBizPay {
public sealed class EPBankList : ICloneable, IList<EPBank>, IList {
	/// <summary>
	/// The IList given to the constructor is kept by reference, so changes made here and changes
	/// made to it elsewhere show up in both.
	/// </summary>
	private IList m_List = null;
	/// <summary>
	/// Fixed at construction; only mutating members check it, so Contains, IndexOf, reads and
	/// CopyTo still work on a read-only list.
	/// </summary>
	private bool readOnly = false;
	internal EPBankList(IList list, bool readOnly) {
		m_List = list;
		this.readOnly = readOnly;
	}
	public void Add(EPBank value) {
		if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
		m_List.Add(UnwrapHelper(value));
	}
	public bool Contains(EPBank value) {
		return m_List.Contains(UnwrapHelper(value));
	}
	public int IndexOf(EPBank value) {
		return m_List.IndexOf(UnwrapHelper(value));
	}
	public void Insert(int index, EPBank value) {
		if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
		m_List.Insert(index, UnwrapHelper(value));
	}
	/// <summary>
	/// The result reports whether the value was present before removal, since IList.Remove returns
	/// nothing.
	/// </summary>
	public bool Remove(EPBank value) {
		if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
		bool exists = m_List.Contains(UnwrapHelper(value));
		m_List.Remove(UnwrapHelper(value));
		return exists;
	}
	/// <summary>
	/// Copying stops silently at the end of the array instead of throwing; for example 5 items
	/// copied from index 1 into a length-3 array fill slots 1 and 2 only.
	/// </summary>
	public void CopyTo(EPBank[] array, int index) {
		IEnumerator enumerator = GetEnumerator();
		while (enumerator.MoveNext() && index < array.Length) array.SetValue(WrapHelper(enumerator.Current), index++);
	}
	public IEnumerator<EPBank> GetEnumerator() {
		// The enumerator receives Wrap, so each element is turned into an EPBank when Current is
		// read, not up front.
		return new EPBankEnumerator(m_List.GetEnumerator(), new ObjectHandler(Wrap));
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
	/// Uses the inner enumerator directly, so wrapping is applied here to each element.
	/// </summary>
	public void CopyTo(System.Array array, int index) {
		IEnumerator enumerator = m_List.GetEnumerator();
		while (enumerator.MoveNext() && index < array.Length) array.SetValue(WrapHelper(enumerator.Current), index++);
	}
	/// <summary>
	/// Each read of a stored ibp41ab builds a new EPBank around it; an EPBank passes through
	/// unchanged.
	/// </summary>
	static private Object Wrap(Object o) { if (o is EPBank) return o; else return new EPBank((ibp41ab)o); }
	/// <summary>
	/// Accepts either form, so an ibp41ab can be stored as is; any other type fails the EPBank
	/// cast.
	/// </summary>
	static private Object Unwrap(Object o) { if (o is ibp41ab) return o; else return ((EPBank)o).Unwrap(); }
	/// <summary>
	/// Null passes through both helpers, so null elements can be stored and read back.
	/// </summary>
	private Object WrapHelper(Object o) { return o == null ? null : Wrap(o); }
	private Object UnwrapHelper(Object o) { return o == null ? null : Unwrap(o); }
	public int Count { get { return m_List.Count; } }
	public bool IsSynchronized { get { return m_List.IsSynchronized; } }
	public Object SyncRoot { get { return m_List.SyncRoot; } }
	/// <summary>
	/// Adds clones rather than the caller's objects, and throws through Add when this list is
	/// read-only.
	/// </summary>
	public void AddRange(EPBankList coll) { foreach (EPBank i in coll) Add((EPBank)i.Clone()); }
	public void Clear() { if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
	                      m_List.Clear(); }
	public bool IsFixedSize { get { return m_List.IsFixedSize; } }
	public bool IsReadOnly { get { return readOnly; } }
	public void RemoveAt(int index) { if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
	                                  m_List.RemoveAt(index); }
	public EPBank this[int index] {
		get { return (EPBank)WrapHelper(m_List[index]); }
		set { if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
		      m_List[index] = UnwrapHelper(value); }
	}
	IEnumerator IEnumerable.GetEnumerator() {
		return new MappingEnumerator(m_List.GetEnumerator(), new ObjectHandler(Wrap));
	}
	/// <summary>
	/// Clones every element into a fresh inner list, so the copy shares no elements with this one
	/// but keeps the same read-only flag.
	/// </summary>
	public object Clone() {
		ibp41d l = new ibp41d();
		for (int i = 0; i < Count; i++) l.Add(UnwrapHelper(this[i].Clone()));
		return new EPBankList(l, readOnly);
	}
}
public class EPBankEnumerator : IEnumerator<EPBank> {
	ObjectHandler Wrap = null;
	private IEnumerator m_Enumerator = null;
	/// <summary>
	/// Holds the inner list's enumerator and the conversion passed in by EPBankList.
	/// </summary>
	internal EPBankEnumerator(IEnumerator enumerator, ObjectHandler wrap) { m_Enumerator = enumerator; Wrap = wrap; }
	protected object WrapHelper(Object o) { return o == null ? null : Wrap(o); }
	public EPBank Current { get { return (EPBank)WrapHelper(m_Enumerator.Current); } }
	Object IEnumerator.Current { get { return WrapHelper(m_Enumerator.Current); } }
	public bool MoveNext() { return m_Enumerator.MoveNext(); }
	public void Reset() { m_Enumerator.Reset(); }
	public void Dispose() { this.m_Enumerator=null; }
}
}
