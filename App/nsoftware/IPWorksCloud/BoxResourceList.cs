/*
 * Presents an untyped IList as a typed list of BoxResource objects. Values going in are unwrapped
 * before they reach the inner list, and values coming out are wrapped; both steps pass through
 * objects already in the target form, and null bypasses both. The inner list is kept by reference,
 * so changes made through it or through this wrapper show in both. Every mutating member checks
 * the read-only flag fixed at construction and throws NotSupportedException when it is set, while
 * lookups, Count and the synchronization members forward to the inner list.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using App.Uploads;

namespace nsoftware.IPWorksCloud{
  public sealed class BoxResourceList : ICloneable, IList<BoxResource>, IList {

        private IList m_List = null;
        /// <summary>
        /// Fixed at construction; IsReadOnly reports this flag and never consults the inner list's
        /// own IsReadOnly.
        /// </summary>
        private bool readOnly = false;

        internal BoxResourceList(IList list, bool readOnly) {
            m_List = list;
            this.readOnly = readOnly;
        }

        // IList<T> and ICollection<T> implementation
        public void Add(BoxResource value) {
            if (readOnly)
                throw new NotSupportedException("Operation prohibited: list is read-only.");
            m_List.Add(UnwrapHelper(value));
        }

        public bool Contains(BoxResource value) {
            // The lookup uses the unwrapped value, because that is the form the inner list stores.
            return m_List.Contains(UnwrapHelper(value));
        }
        public int IndexOf(BoxResource value) {
            return m_List.IndexOf(UnwrapHelper(value));
        }
        public void Insert(int index, BoxResource value) {
            if (readOnly)
                throw new NotSupportedException("Operation prohibited: list is read-only.");
            m_List.Insert(index, UnwrapHelper(value));
        }
        public bool Remove(BoxResource value) {
            if (readOnly)
                throw new NotSupportedException("Operation prohibited: list is read-only.");
            // IList.Remove returns nothing, so presence is tested first to produce the bool
            // result; the value is unwrapped once for each of the two calls.
            bool contained = m_List.Contains(UnwrapHelper(value));
            m_List.Remove(UnwrapHelper(value));
            return contained;
        }

        public void CopyTo(BoxResource[] array, int index) {
            // Goes through the typed enumerator, whose items are already BoxResource, so
            // WrapHelper hands them back unchanged. Copying stops silently at the end of the
            // array: with five items, index 3 and a six-slot array, items 0 to 2 fill slots 3 to 5
            // and the last two are skipped without an exception.
            IEnumerator ie = GetEnumerator();
            while (ie.MoveNext() && index < array.Length)
                array.SetValue(WrapHelper(ie.Current), index++);
        }
        
        public IEnumerator<BoxResource> GetEnumerator() {
            return new BoxResourceEnumerator(m_List.GetEnumerator(), new ItemWrapper(Wrap));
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
            // Reads the inner list directly and wraps each raw element here, with the same silent
            // stop at the end of the array.
            IEnumerator ie = m_List.GetEnumerator();
            while (ie.MoveNext() && index < array.Length)
                array.SetValue(WrapHelper(ie.Current), index++);
        }

        // Helper functions for wrapping and unwrapping children components
        private static object Wrap(object o) {
            // An element that is not already a BoxResource must be a NativeBoxResource or the cast
            // throws InvalidCastException; each such call builds a new wrapper.
            if (o is BoxResource)
                return o;
            else
                return new BoxResource((NativeBoxResource)o);
        }
        private static object Unwrap(object o) {
            // A value that is neither NativeBoxResource nor BoxResource throws
            // InvalidCastException here.
            if (o is NativeBoxResource)
                return o;
            else
                return ((BoxResource)o).Unwrap();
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
            // Without the null check, Unwrap would cast null to BoxResource and call Unwrap on it,
            // which throws NullReferenceException.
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
        public void AddRange(BoxResourceList coll) {
            // Adds a clone of each item rather than the item itself. Each Add checks readOnly, so
            // on a read-only list the first item throws, while an empty coll adds nothing and
            // never throws.
            foreach (BoxResource item in coll)
                Add((BoxResource)item.Clone());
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

        public BoxResource this[int index] {
            get { return (BoxResource)WrapHelper(m_List[index]); }
            set { 
                if (readOnly)
                    throw new NotSupportedException("Operation prohibited: list is read-only.");
                m_List[index] = UnwrapHelper(value);
            }
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() {
            // Untyped enumeration goes through NativeEnumerator instead of BoxResourceEnumerator,
            // using the same Wrap delegate.
            return new NativeEnumerator(m_List.GetEnumerator(), new ItemWrapper(Wrap));
        }

        public object Clone() {
            // The copy gets a new inner list of cloned elements, unwrapped back to stored form,
            // and keeps this list's read-only flag.
            EntryList al = new EntryList();
            for(int i=0; i<this.Count; i++)
            {
                al.Add(UnwrapHelper(this[i].Clone()));
            }
            return new BoxResourceList(al, this.readOnly);
        }

  }
}
