/*
 * Wraps an untyped IList of NativeCloudStorageAccount objects as a typed list of
 * CloudStorageAccount. Values are unwrapped on the way in and wrapped on the way out, and each
 * wrapper shares the native object the list stores, so setting a property on a wrapper read from
 * this list changes the stored element. The inner list is held by reference. Mutating members
 * throw NotSupportedException when the read-only flag given at construction is set, while lookups,
 * Count and the synchronization members forward to the inner list.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using App.Uploads;

namespace nsoftware.IPWorksCloud{
  public sealed class CloudStorageAccountList : ICloneable, IList<CloudStorageAccount>, IList {

        /// <summary>
        /// Holds the native account objects; shared with whoever passed it to the constructor.
        /// </summary>
        private IList m_List = null;
        /// <summary>
        /// Fixed at construction and reported by IsReadOnly regardless of the inner list's own
        /// setting.
        /// </summary>
        private bool readOnly = false;

        internal CloudStorageAccountList(IList list, bool readOnly) {
            m_List = list;
            this.readOnly = readOnly;
        }

        // IList<T> and ICollection<T> implementation
        public void Add(CloudStorageAccount value) {
            if (readOnly)
                throw new NotSupportedException("Operation prohibited: list is read-only.");
            m_List.Add(UnwrapHelper(value));
        }

        public bool Contains(CloudStorageAccount value) {
            // CloudStorageAccount.Unwrap returns its native object, so any wrapper over a stored
            // account matches, not only the instance that was added.
            return m_List.Contains(UnwrapHelper(value));
        }
        public int IndexOf(CloudStorageAccount value) {
            return m_List.IndexOf(UnwrapHelper(value));
        }
        public void Insert(int index, CloudStorageAccount value) {
            if (readOnly)
                throw new NotSupportedException("Operation prohibited: list is read-only.");
            m_List.Insert(index, UnwrapHelper(value));
        }
        public bool Remove(CloudStorageAccount value) {
            if (readOnly)
                throw new NotSupportedException("Operation prohibited: list is read-only.");
            // Checked before removing because IList.Remove has no return value to report whether
            // the item was present.
            bool contained = m_List.Contains(UnwrapHelper(value));
            m_List.Remove(UnwrapHelper(value));
            return contained;
        }

        public void CopyTo(CloudStorageAccount[] array, int index) {
            // Items from the typed enumerator are already CloudStorageAccount, so WrapHelper
            // leaves them unchanged. Copying stops at the end of the array without an exception:
            // with three items, index 2 and a three-slot array, only item 0 is copied, into slot
            // 2.
            IEnumerator ie = GetEnumerator();
            while (ie.MoveNext() && index < array.Length)
                array.SetValue(WrapHelper(ie.Current), index++);
        }
        
        public IEnumerator<CloudStorageAccount> GetEnumerator() {
            return new CloudStorageAccountEnumerator(m_List.GetEnumerator(), new ItemWrapper(Wrap));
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
            // Walks the inner list itself and wraps each native element before storing it,
            // stopping at the end of the array in the same way.
            IEnumerator ie = m_List.GetEnumerator();
            while (ie.MoveNext() && index < array.Length)
                array.SetValue(WrapHelper(ie.Current), index++);
        }

        // Helper functions for wrapping and unwrapping children components
        private static object Wrap(object o) {
            // A non-wrapper element must be a NativeCloudStorageAccount or the cast throws
            // InvalidCastException; the new wrapper reuses that same native object rather than a
            // copy.
            if (o is CloudStorageAccount)
                return o;
            else
                return new CloudStorageAccount((NativeCloudStorageAccount)o);
        }
        private static object Unwrap(object o) {
            // Any value of another type throws InvalidCastException in the cast.
            if (o is NativeCloudStorageAccount)
                return o;
            else
                return ((CloudStorageAccount)o).Unwrap();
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
            // The null check keeps Unwrap from casting null to CloudStorageAccount and throwing
            // NullReferenceException on the Unwrap call.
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
        public void AddRange(CloudStorageAccountList coll) {
            // Each item from coll is cloned before Add, so the new elements do not share native
            // objects with coll's wrappers. On a read-only list the first Add throws, but an empty
            // coll adds nothing and does not throw.
            foreach (CloudStorageAccount item in coll)
                Add((CloudStorageAccount)item.Clone());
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

        public CloudStorageAccount this[int index] {
            // The wrapper is new on each read but shares the stored native object, so assigning a
            // property such as User on the result changes the element in the list.
            get { return (CloudStorageAccount)WrapHelper(m_List[index]); }
            set { 
                if (readOnly)
                    throw new NotSupportedException("Operation prohibited: list is read-only.");
                m_List[index] = UnwrapHelper(value);
            }
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() {
            // Non-generic enumeration goes through NativeEnumerator with the same Wrap delegate.
            return new NativeEnumerator(m_List.GetEnumerator(), new ItemWrapper(Wrap));
        }

        public object Clone() {
            // Builds a new inner list of cloned accounts in native form, so changes to the copy's
            // elements do not reach this list's elements; the read-only flag is carried over.
            EntryList al = new EntryList();
            for(int i=0; i<this.Count; i++)
            {
                al.Add(UnwrapHelper(this[i].Clone()));
            }
            return new CloudStorageAccountList(al, this.readOnly);
        }

  }
}
