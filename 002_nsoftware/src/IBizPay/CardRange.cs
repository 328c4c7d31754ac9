using System;                                            
using System.Collections;                                
using System.Collections.Generic;                        
using System.ComponentModel;                             
using System.Drawing.Design;  
using System.Windows.Forms;
using System.Windows.Forms.Design;                       
using nsoftware.core;

namespace nsoftware.IBizPay {
	#pragma warning disable 1591

    ///<summary>
    ///Structure for identifying credit cards within a batch.
    ///</summary>
    ///<remarks><para>
    ///This structure is used to define a collection of CardRange items, which represent a range of account numbers or card numbers that will be process for updates, authorizations, or sales.
    ///</para></remarks>
	[TypeConverterAttribute(typeof(ExpandableObjectConverter))]
	public class CardRange : ICloneable, IDisposable, IStringListSource {
		private ibp41ht obj = null;

		/// <summary>
        /// CardRange class.
		/// </summary>
		public CardRange () 
		{
			obj = new ibp41ht();
		}

		internal CardRange(ibp41ht obj) {
			this.obj = obj;
		}

		internal ibp41ht Unwrap() {
			return obj;
		}
		
		/// <summary>
		///The action to be performed during a batch card processing request.
		/// </summary>
		/// <remarks>
        /// The Action field is used to specify an Add, Update, or Delete action to carry out in a batch.
        /// </remarks>
		[DefaultValue("")]
		public string Action 
		{
			get { return obj.b(); }
		}
		
		/// <summary>
		///The beginning range value to be verified.
		/// </summary>
		/// <remarks>
        /// The Begin field is used to specify the beginning value for a batch verification that uses a card range.
        /// </remarks>
		[DefaultValue("")]
		public string Begin 
		{
			get { return obj.c(); }
		}
		
		/// <summary>
		///The ending range value to be verified.
		/// </summary>
		/// <remarks>
        /// The End field is used to specify the ending value fol a batch verification that uses a card range.
        /// </remarks>
		[DefaultValue("")]
		public string End 
		{
			get { return obj.a(); }
		}
		
		/// <summary>
		/// Clean up the CardRange Record.
		/// </summary>
		/// <remarks>
        /// Clean up the CardRange Record.
        /// </remarks>
		public void Dispose() {
			if (!(obj == null) && (obj is IDisposable))
				((IDisposable)obj).Dispose();
			obj = null;
		}

		/// <summary>
		/// Copy this CardRange object.
		/// </summary>
		/// <remarks>
        /// Copy this CardRange object. Use this method to create a clone of the CardRange object.
        /// </remarks>
		public object Clone() {
			return new CardRange((ibp41ht)obj.Clone());
		}

		string[] IStringListSource.a() 
		{
			if (obj is IStringListSource) return ((IStringListSource)obj).a ();
			return new string[] {};
		}
		
		bool IStringListSource.b() {
			if (obj is IStringListSource) return ((IStringListSource)obj).b();
			return false;
		}
	}

	///<summary>
	///A dynamically allocatable array of CardRange structures.
	///</summary>
	///<remarks><para>This class is used as a list of CardRange structures,CardRanges.
	///
    /// This structure is used to define a collection of CardRange items, which represent a range of account numbers or card numbers that will be process for updates, authorizations, or sales.
    ///</para></remarks>
	public sealed class CardRangeList : ICloneable, IList<CardRange>, IList {
		private IList m_List = null;
		private bool readOnly = false;

		internal CardRangeList(IList list, bool readOnly) {
			m_List = list;
			this.readOnly = readOnly;
		}

		/// <summary>
		/// Add a CardRange object to the list.
		/// </summary>
		/// <remarks>
        /// Add a CardRange object to the list. Use this method to append a CardRange object to the list.
        /// </remarks>
        /// <param name="value"> New value to be inserted.</param>
		public void Add(CardRange value) { 
			if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
			m_List.Add(UnwrapHelper(value)); 
		}
		
		/// <summary>
		/// Indicates whether or not a CardRange object is present in the list.
		/// </summary>
		/// <remarks>
        /// Indicates whether or not a CardRange object is present in the list. Returns true if the specified CardRange object is present in the list.
        /// </remarks>
        /// <param name="value"> The value to be located in the collection.</param>
		public bool Contains(CardRange value) { 
			return m_List.Contains(UnwrapHelper(value)); 
		}

		/// <summary>
		/// Returns the index of a CardRange object in the list.
		/// </summary>
		/// <remarks>
        /// Returns the index of a CardRange object in the list. Use this method to retrieve the index of a CardRange object in the list.
		///
        /// </remarks>
        /// <param name="value"> The value to be located in the collection.</param>
		public int IndexOf (CardRange value) { 
			return m_List.IndexOf(UnwrapHelper(value)); 
		}

		/// <summary>
		/// Insert a CardRange object into the list.
		/// </summary>
		/// <remarks>
        /// Insert a CardRange object into the list. Use this method to insert a CardRange object into the list.
        /// </remarks>
        /// <param name="index"> Position at which to add the new value.</param>
        /// <param name="value"> New value to be inserted.</param>
		public void Insert (int index, CardRange value) {
			if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
			m_List.Insert(index, UnwrapHelper(value)); 
		}

		/// <summary>
		/// Removes a CardRange object from the list.
		/// </summary>
		/// <remarks>
        /// Removes a CardRange object from the list. Use this method to remove a CardRange object from the list.
        /// </remarks>
        /// <param name="value"> The value to be removed from the collection.</param>
		public bool Remove (CardRange value) {
			if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
			bool retVal = m_List.Contains(UnwrapHelper(value));
			m_List.Remove(UnwrapHelper(value));
			return retVal;
		}		
		
		/// <summary>
		/// Copies a list of CardRange objects to an array.
		/// </summary>
		/// <remarks>
        /// Copies a list of CardRange objects to an array. Use this method to retrieve the list of CardRange objects.
        /// </remarks>
        /// <param name="array"> The array to which the collection will be copied.</param>
        /// <param name="index"> The starting index of the target array.</param>
		public void CopyTo (CardRange[] array, int index) {
			IEnumerator e = GetEnumerator();
			while (e.MoveNext() && index < array.Length)
				array.SetValue(WrapHelper(e.Current), index++);
		}
		#region IList<CardRange> Members
		/// <summary>
		/// Returns an enumerator for a CardRangeList object.
		/// </summary>
		/// <remarks>
        /// Returns an enumerator for a CardRangeList object. Use this method to retrieve an enumerator for the CardRangeList object.
		///
		/// <para><b>Example:</b></para>
        /// <code>
        /// //-- C#
        /// //Assume cardrangeList has been instantiated
        ///  
        /// IEnumerator&lt;CardRange&gt; en = cardrangeList.GetEnumerator();
        /// while (en.MoveNext())
        ///     Console.WriteLine(en.Current.ToString());
        /// 
        /// -- VB.NET
        /// 'Assume cardrangeList has been instantiated
        /// 
        /// Dim en As IEnumerator(Of CardRange) = cardrangeList.GetEnumerator()
        /// While en.MoveNext()
        ///     Console.WriteLine(en.Current.ToString())
        /// End While
        /// 
        /// </code>
        /// </remarks>
		public IEnumerator<CardRange> GetEnumerator() {
			return new CardRangeEnumerator(m_List.GetEnumerator(), new ObjectHandler(Wrap));
		}
		#endregion
		#region IList Members

		public int Add (object value) { 
			if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
			return m_List.Add(UnwrapHelper(value)); 
		}

		public bool Contains (object value) { 
			return m_List.Contains(UnwrapHelper(value)); 
		}

		public int IndexOf (object value) { 
			return m_List.IndexOf(UnwrapHelper(value)); 
		}

		public void Insert (int index, object value) { 
			if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
			m_List.Insert(index, UnwrapHelper(value)); 
		}

		object IList.this[int index] { // apparently can't satisfy a get/set of interface w/a non-object x-face
			get { return WrapHelper(m_List[index]); }
			set { 
				if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
				m_List[index] = UnwrapHelper(value); }
		}

		public void Remove (object value) { 
			if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
			m_List.Remove(UnwrapHelper(value)); 
		}

		public void CopyTo (Array array, int index) {
			IEnumerator e = m_List.GetEnumerator();
			while (e.MoveNext() && index < array.Length)
				array.SetValue(WrapHelper(e.Current), index++);
		}	

		// encapsulation/unencapsulation helpers - use 'em for functions that work in
		// terms of list-type objects, e.g. ObjectCollection
		private static object Wrap(object o) {
			if (o is CardRange) return o;
			return new CardRange((ibp41ht)o);
		}

		private static object Unwrap(object o) {
			if (o is ibp41ht) return o;
			return ((CardRange)o).Unwrap();
		}

		// each of these simply deal w/'common' list wrapping and unwrapping operations
		// given an object that may or might not be a wrapper around ibp41 object - 
		// remember that nulls need to pass unimpeded
		private object WrapHelper(object o) { return o == null ? null : Wrap(o); }
		private object UnwrapHelper(object o) { return o == null ? null : Unwrap(o); }
		#endregion
		#region ICollection Members

		/// <include file='../../../nsoftware/docs/IBizPay.xml' path='docs/internalclass/IList/Count/*' />
		public int Count { get { return m_List.Count; } }

		/// <include file='../../../nsoftware/docs/IBizPay.xml' path='docs/internalclass/IList/IsSynchronized/*' />
		public bool IsSynchronized { get { return m_List.IsSynchronized; } }

		/// <include file='../../../nsoftware/docs/IBizPay.xml' path='docs/internalclass/IList/SyncRoot/*' />
		public object SyncRoot { get { return m_List.SyncRoot; } }
		#endregion

		/// <include file='../../../nsoftware/docs/IBizPay.xml' path='docs/internalclass/IList/AddRange/*' />
		public void AddRange(CardRangeList coll) {
			foreach (CardRange u in coll) {
				Add((CardRange)u.Clone());
			}
		}
		/// <include file='../../../nsoftware/docs/IBizPay.xml' path='docs/internalclass/IList/Clear/*' />
		public void Clear () { 
			if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
			m_List.Clear(); 
		}
		#region IList Members

		/// <include file='../../../nsoftware/docs/IBizPay.xml' path='docs/internalclass/IList/IsFixedSize/*' />
		public bool IsFixedSize { get { return m_List.IsFixedSize; } }

		/// <include file='../../../nsoftware/docs/IBizPay.xml' path='docs/internalclass/IList/IsReadOnly/*' />
		public bool IsReadOnly { get { return readOnly; } }

		/// <include file='../../../nsoftware/docs/IBizPay.xml' path='docs/internalclass/IList/RemoveAt/*' />
		public void RemoveAt (int index) { 
			if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
			m_List.RemoveAt(index); 
		}
		/// <include file='../../../nsoftware/docs/IBizPay.xml' path='docs/internalclass/IList/Indexer/*' />
		public CardRange this [int index] {
			get { return (CardRange)WrapHelper(m_List[index]); }
			set { 
				if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
				m_List[index] = UnwrapHelper(value); }
		}
		#endregion		
		#region IEnumerable Members

		IEnumerator IEnumerable.GetEnumerator() {
			return new MappingEnumerator(m_List.GetEnumerator(), new ObjectHandler(Wrap));
		}

		#endregion
		#region ICloneable Members
		/// <include file='../../../nsoftware/docs/IBizPay.xml' path='docs/internalclass/IList/Clone/*' />
		public object Clone() {
			core.j2cs.ibp41d retCol = new core.j2cs.ibp41d();
			for (int i = 0; i < Count; ++i) {
				retCol.Add(UnwrapHelper(this[i].Clone()));
			}
			return new CardRangeList(retCol, readOnly);
		}
		#endregion
	}
    public class CardRangeEnumerator : IEnumerator<CardRange> {
        private ObjectHandler Wrap;
		private IEnumerator m_Enumerator = null;
		internal CardRangeEnumerator(IEnumerator enumerator, ObjectHandler wrap) {
			m_Enumerator = enumerator;
			Wrap = wrap;
		}
		protected object WrapHelper(object o) { return o == null ? null: Wrap(o); }
		public CardRange Current 
		{
			get { return (CardRange) WrapHelper(m_Enumerator.Current); }
        }
		object IEnumerator.Current 
 		{
			get { return WrapHelper(m_Enumerator.Current); }
		}
		public bool MoveNext() { return m_Enumerator.MoveNext(); }
		public void Reset() { m_Enumerator.Reset(); }
        public void Dispose() { m_Enumerator = null; }
	}
 	#pragma warning restore 1591
}
