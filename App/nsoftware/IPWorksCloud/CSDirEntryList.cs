/*
 * Shows an untyped IList of DirListItem objects as a typed list of CSDirEntry. Incoming values are
 * unwrapped to their DirListItem before reaching the inner list, and outgoing ones are wrapped in
 * a new CSDirEntry that shares the stored item, with null passed through untouched. The inner list
 * is held by reference rather than copied. A read-only flag fixed at construction makes every
 * mutating member throw NotSupportedException, while reads, lookups and Count still forward to the
 * inner list.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using App.Uploads;

namespace nsoftware.IPWorksCloud{
  // An ICloneable version of the collection available in System.Collections.Generic.IList
  public sealed class CSDirEntryList : ICloneable, IList<CSDirEntry>, IList {

        private IList m_List = null;
        /// <summary>
        /// Set once by the internal constructor; IsReadOnly reports this flag and not the inner
        /// list's.
        /// </summary>
        private bool readOnly = false;

        internal CSDirEntryList(IList list, bool readOnly) {
            m_List = list;
            this.readOnly = readOnly;
        }

        // IList<T> and ICollection<T> implementation
        public void Add(CSDirEntry value) {
            if (readOnly)
                throw new NotSupportedException("Operation prohibited: list is read-only.");
            m_List.Add(UnwrapHelper(value));
        }

        public bool Contains(CSDirEntry value) {
            // Because CSDirEntry.Unwrap returns its DirListItem, any CSDirEntry over the same item
            // as a stored element is found, not only the instance that was added.
            return m_List.Contains(UnwrapHelper(value));
        }
        public int IndexOf(CSDirEntry value) {
            return m_List.IndexOf(UnwrapHelper(value));
        }
        public void Insert(int index, CSDirEntry value) {
            if (readOnly)
                throw new NotSupportedException("Operation prohibited: list is read-only.");
            m_List.Insert(index, UnwrapHelper(value));
        }
        public bool Remove(CSDirEntry value) {
            if (readOnly)
                throw new NotSupportedException("Operation prohibited: list is read-only.");
            // The presence test supplies the bool result, since IList.Remove returns nothing.
            bool contained = m_List.Contains(UnwrapHelper(value));
            m_List.Remove(UnwrapHelper(value));
            return contained;
        }

        public void CopyTo(CSDirEntry[] array, int index) {
            // The typed enumerator already yields CSDirEntry objects, which WrapHelper returns as
            // they are. Copying ends quietly when the array is full: with four items, index 0 and
            // a two-slot array, items 0 and 1 are copied and items 2 and 3 are skipped.
            IEnumerator ie = GetEnumerator();
            while (ie.MoveNext() && index < array.Length)
                array.SetValue(WrapHelper(ie.Current), index++);
        }
        
        public IEnumerator<CSDirEntry> GetEnumerator() {
            return new CSDirEntryEnumerator(m_List.GetEnumerator(), new ItemWrapper(Wrap));
        }
        
        // IList and ICollection implementation

        public int Add(object value) {
            if (readOnly)
                throw new NotSupportedException("Operation prohibited: list is read-only.");
            return m_List.Add(UnwrapHelper(value));
        }
        public bool Contains(object value) {
            return m_List.Contains(UnwrapHelper(value));
        }
        public int IndexOf(object value) {
            return m_List.IndexOf(UnwrapHelper(value));
        }
        public void Insert(int index, object value) {
            if (readOnly)
                throw new NotSupportedException("Operation prohibited: list is read-only.");
            m_List.Insert(index, UnwrapHelper(value));
        }

        object System.Collections.IList.this[int index] {
            get { return WrapHelper(m_List[index]); }
            set { 
                if (readOnly)
                    throw new NotSupportedException("Operation prohibited: list is read-only.");
                m_List[index] = UnwrapHelper(value); 
            }
        }
        public void Remove(object value) {
            if (readOnly)
                throw new NotSupportedException("Operation prohibited: list is read-only.");
            m_List.Remove(UnwrapHelper(value));
        }
        public void CopyTo(Array array, int index) {
            // Enumerates the raw inner list and wraps each element itself, stopping at the end of
            // the array in the same quiet way.
            IEnumerator ie = m_List.GetEnumerator();
            while (ie.MoveNext() && index < array.Length)
                array.SetValue(WrapHelper(ie.Current), index++);
        }

        // Helper functions for wrapping and unwrapping children components
        private static object Wrap(object o) {
            // Anything not already a CSDirEntry must be a DirListItem or the cast throws
            // InvalidCastException. The new wrapper shares the stored item, so disposing it
            // disposes that item, if it is disposable, while the list still holds it.
            if (o is CSDirEntry)
                return o;
            else
                return new CSDirEntry((DirListItem)o);
        }
        private static object Unwrap(object o) {
            // Values of any other type throw InvalidCastException in the cast.
            if (o is DirListItem)
                return o;
            else
                return ((CSDirEntry)o).Unwrap();
        }

        /// <summary>
        /// Helper function for working with Components that convert to null
        /// </summary>
        private object WrapHelper(Object o) {
            return o == null ? null : Wrap(o);
        }
        /// <summary>
        /// Helper function for working with Components that convert to null
        /// </summary>
        private object UnwrapHelper(Object o) {
            // Null is returned directly; otherwise Unwrap would cast it to CSDirEntry and throw
            // NullReferenceException when calling Unwrap.
            return o == null ? null : Unwrap(o);
        }

        // Missing infrastructure from interface - we're just passing through to the original list

        public int Count {
            get { return m_List.Count; }
        }
        public bool IsSynchronized {
            get { return m_List.IsSynchronized; }
        }
        public object SyncRoot {
            get { return m_List.SyncRoot; }
        }
        public void AddRange(CSDirEntryList coll) {
            // Stores clones instead of the entries from coll. Because each Add checks readOnly, a
            // read-only target throws on the first entry, yet an empty coll completes without
            // error.
            foreach (CSDirEntry item in coll)
                Add((CSDirEntry)item.Clone());
        }
        public void Clear() {
            if (readOnly)
                throw new NotSupportedException("Operation prohibited: list is read-only.");
            m_List.Clear();
        }
        public bool IsFixedSize {
            get { return m_List.IsFixedSize; }
        }
        public bool IsReadOnly {
            get { return readOnly; }
        }

        public void RemoveAt(int index) {
            if (readOnly)
                throw new NotSupportedException("Operation prohibited: list is read-only.");
            m_List.RemoveAt(index);
        }

        public CSDirEntry this[int index] {
            // Each read wraps anew, so comparing two reads of one index by reference gives false
            // even though both wrap the same DirListItem.
            get { return (CSDirEntry)WrapHelper(m_List[index]); }
            set { 
                if (readOnly)
                    throw new NotSupportedException("Operation prohibited: list is read-only.");
                m_List[index] = UnwrapHelper(value);
            }
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() {
            // The non-generic path returns a NativeEnumerator that uses the same Wrap delegate.
            return new NativeEnumerator(m_List.GetEnumerator(), new ItemWrapper(Wrap));
        }

        public object Clone() {
            // Fills a fresh inner list with clones of each element in stored form, so the result
            // holds copies rather than the original items and keeps the same read-only setting.
            EntryList al = new EntryList();
            for(int i=0; i<this.Count; i++)
            {
                al.Add(UnwrapHelper(this[i].Clone()));
            }
            return new CSDirEntryList(al, this.readOnly);
        }

  }
}
