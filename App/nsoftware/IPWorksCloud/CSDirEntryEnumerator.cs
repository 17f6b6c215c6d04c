/*
 * Turns an untyped enumerator into an IEnumerator<CSDirEntry>, applying the ItemWrapper delegate
 * passed in at construction to each element as Current is read; CSDirEntryList passes its static
 * Wrap. Advancing and resetting go straight to the inner enumerator, and null elements are
 * returned as null.
 */
using System.Collections;
using System.Collections.Generic;
using App.Uploads;
namespace nsoftware.IPWorksCloud{
  public class CSDirEntryEnumerator : IEnumerator<CSDirEntry> {

        ItemWrapper Wrap;
        private IEnumerator m_Enumerator = null;

        internal CSDirEntryEnumerator(IEnumerator enumerator, ItemWrapper wrap) {
            m_Enumerator = enumerator;
            Wrap = wrap;
        }

        /// <summary>
        /// Helper function for working with Components that convert to null
        /// </summary>
        protected object WrapHelper(object o) {
            return o == null ? null : Wrap(o);
        }

        public CSDirEntry Current {
            // With CSDirEntryList's delegate, reading Current twice over a DirListItem element
            // yields two distinct CSDirEntry objects that share that item.
            get { return (CSDirEntry)WrapHelper(m_Enumerator.Current); }
        }
        object IEnumerator.Current {
            get { return WrapHelper(m_Enumerator.Current); }
        }

        public bool MoveNext() {
            return m_Enumerator.MoveNext();
        }

        public void Reset() {
            m_Enumerator.Reset();
        }

        public void Dispose() {
            m_Enumerator = null;
        }

  }
}
