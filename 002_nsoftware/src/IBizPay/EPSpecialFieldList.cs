/*
 * Exposes an untyped inner IList holding ibp41gz objects as a typed list of EPSpecialField.
 * Inbound values are unwrapped to their ibp41gz object before they reach the inner list, so
 * entries added through this class are ibp41gz objects or null, and outbound ones are wrapped. The
 * non-generic IList members reuse the same helpers, and EPSpecialFieldEnumerator wraps lazily as
 * it advances. A readOnly flag set at construction blocks every mutation with
 * NotSupportedException.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace nsoftware.IBizPay{
    public sealed class EPSpecialFieldList: IList<EPSpecialField>, IList, ICloneable{
        private IList m_List = null;
        /// <summary>
        /// IsReadOnly reports this flag alone, independent of the inner list's own read-only state.
        /// </summary>
        private bool readOnly = false;
    
        internal EPSpecialFieldList(IList list, bool readOnly){
            m_List = list;
            this.readOnly = readOnly;
        }
    
        public void Add(EPSpecialField value) {
           if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
           m_List.Add(UnwrapHelper(value));
        }
        
        /// <summary>
        /// Membership is decided on the unwrapped ibp41gz, so a wrapper built separately around the
        /// same inner object still matches.
        /// </summary>
        public bool Contains(EPSpecialField value) { return m_List.Contains(UnwrapHelper(value)); }
        
        public int IndexOf(EPSpecialField value) { return m_List.IndexOf(UnwrapHelper(value)); }
        
        public void Insert(int index, EPSpecialField value) {
           if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
           m_List.Insert(index, UnwrapHelper(value));
        }
        
        public bool Remove(EPSpecialField value) {
           if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
           // Captured before removal because the inner IList.Remove returns void.
           bool bRemoved = m_List.Contains(UnwrapHelper(value));
           m_List.Remove(UnwrapHelper(value));
           return bRemoved;
        }
        
        /// <summary>
        /// Copies until either the list or the array runs out; with index 1 and a 3-slot array, a
        /// list of five items puts its first two in slots 1 and 2.
        /// </summary>
        public void CopyTo(EPSpecialField[] array, int index) {
          IEnumerator enumerator = GetEnumerator();
          while (enumerator.MoveNext() && index < array.Length) array.SetValue(WrapHelper(enumerator.Current), index++);
        }
        
        public IEnumerator<EPSpecialField> GetEnumerator() {
          return new EPSpecialFieldEnumerator(m_List.GetEnumerator(), new nsoftware.core.ObjectHandler(Wrap));
        }
        
        /// <summary>
        /// Returns whatever position the inner list's Add reports.
        /// </summary>
        public int Add(object value) {
          if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
          return m_List.Add(UnwrapHelper(value));
        }
        
        public bool Contains(object value) { return m_List.Contains(UnwrapHelper(value)); }
        
        public int IndexOf(object value) { return m_List.IndexOf(UnwrapHelper(value)); }
          
        public void Insert(int index, object value) {
          if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
          m_List.Insert(index, UnwrapHelper(value));
        }
        
        object System.Collections.IList.this [int index] {
          get {
            return WrapHelper(m_List[index]);
          }
          set { 
           if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
           m_List[index] = UnwrapHelper(value); 
          }
        }
        
        public void Remove(object value) {
          if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
          m_List.Remove(UnwrapHelper(value));
        }
        
        public void CopyTo(Array array, int index) {
          IEnumerator enumerator = m_List.GetEnumerator();
          while (enumerator.MoveNext() && index < array.Length) array.SetValue(WrapHelper(enumerator.Current), index++);
        }
    
        /// <summary>
        /// Elements already of type EPSpecialField are returned as they are. An ibp41gz is given a
        /// fresh wrapper each time, so the same index read twice may yield unequal references.
        /// </summary>
        private static object Wrap(object o) {
          if (o is EPSpecialField) return o;
          else return new EPSpecialField((nsoftware.core.ibp41gz)o);
        }
        
        /// <summary>
        /// Any value that is neither ibp41gz nor EPSpecialField ends in InvalidCastException from
        /// the cast.
        /// </summary>
        private static object Unwrap(object o) {
          if (o is nsoftware.core.ibp41gz) return o;
          else return ((EPSpecialField)o).Unwrap();
        }
    
        private object WrapHelper(object o) {          
          return o == null ? null : Wrap(o);
        }
        
        /// <summary>
        /// Null passes through unchanged instead of reaching Unwrap.
        /// </summary>
        private object UnwrapHelper(object o) {
          return o == null ? null : Unwrap(o);
        }
        
        public int Count { get { return m_List.Count; } }
        
        public bool IsSynchronized { get { return m_List.IsSynchronized; } }
        
        public object SyncRoot { get { return m_List.SyncRoot; } }
        
        /// <summary>
        /// Each item is cloned before being added, so the two lists do not share wrapper objects; a
        /// read-only target throws on the first Add.
        /// </summary>
        public void AddRange(EPSpecialFieldList coll) {
          foreach (EPSpecialField obj in coll)
              Add((EPSpecialField)obj.Clone());
        }
        
        public void Clear() {
          if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
          m_List.Clear(); 
        }
        
        public bool IsFixedSize { get { return m_List.IsFixedSize; } }
        
        public bool IsReadOnly { get { return readOnly; } }
        
        public void RemoveAt(int index) {
          if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
          m_List.RemoveAt(index); 
        }
        
        public EPSpecialField this[int index] {
          get {
            return (EPSpecialField)WrapHelper(m_List[index]);
          }
          set { 
            if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
              m_List[index] = UnwrapHelper(value); 
          }
        }
                
        IEnumerator IEnumerable.GetEnumerator() {
          return new nsoftware.core.MappingEnumerator(m_List.GetEnumerator(), new nsoftware.core.ObjectHandler(Wrap));
        }
        
        /// <summary>
        /// Each element is read through the indexer, cloned and unwrapped into a new ibp41d; the
        /// copy keeps this list's readOnly setting.
        /// </summary>
        public object Clone() {
          nsoftware.core.j2cs.ibp41d newColl = new nsoftware.core.j2cs.ibp41d();
          for (int i = 0; i < Count; ++i)
          {
              newColl.Add(UnwrapHelper(this[i].Clone()));
          }
          return new EPSpecialFieldList(newColl, readOnly);
        }
    }
    /// <summary>
    /// Holds the Wrap delegate from the list and applies it on each Current read; MoveNext and
    /// Reset go straight to the inner enumerator.
    /// </summary>
    public class EPSpecialFieldEnumerator : IEnumerator<EPSpecialField> {
       private nsoftware.core.ObjectHandler Wrap;
       private IEnumerator m_Enumerator = null;
       
       internal EPSpecialFieldEnumerator(IEnumerator enumerator, nsoftware.core.ObjectHandler wrap) { 
           m_Enumerator = enumerator;
           Wrap = wrap;
       }
       
       protected object WrapHelper(object o) {          
         return o == null ? null : Wrap(o);
       }
       
       public EPSpecialField Current { get { return (EPSpecialField)WrapHelper(m_Enumerator.Current); } }
       
       object IEnumerator.Current { get { return WrapHelper(m_Enumerator.Current); } }
       
       public bool MoveNext() { return m_Enumerator.MoveNext(); }
       
       public void Reset() { m_Enumerator.Reset(); }
       
       /// <summary>
       /// Only drops the reference to the inner enumerator; nothing on it is disposed.
       /// </summary>
       public void Dispose() { m_Enumerator = null; }
    }       
}
