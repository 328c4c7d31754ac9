using System;
using System.Collections;

namespace nsoftware.core 
{
    // Enumerator that passes every item of an inner enumerator through a converter.
    internal class MappingEnumerator : IEnumerator {
        // Converts the items returned by the inner enumerator.
        private ObjectHandler converter;
        // MoveNext and Reset are delegated to the inner enumerator.
        private IEnumerator inner = null;
        internal MappingEnumerator( IEnumerator source, ObjectHandler itemConverter ) {
            inner = source;
            converter = itemConverter;
        }
        protected Object ConvertItem( Object item ) {
            return item == null ? null : converter( item );
        }
        public Object Current {
            get {
                return ConvertItem( inner.Current );
            }
        }
        public bool MoveNext() {
            return inner.MoveNext();
        }
        public void Reset() {
            inner.Reset();
        }
    }
}
