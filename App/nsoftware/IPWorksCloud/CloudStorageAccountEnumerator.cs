/*
 * Adapts an untyped enumerator to IEnumerator<CloudStorageAccount> by running each element through
 * the ItemWrapper delegate supplied at construction, which CloudStorageAccountList sets to its
 * static Wrap. MoveNext and Reset forward unchanged, and null elements stay null instead of
 * reaching the delegate.
 */
using System.Collections;
using System.Collections.Generic;
using App.Uploads;
namespace nsoftware.IPWorksCloud{
  public class CloudStorageAccountEnumerator : IEnumerator<CloudStorageAccount> {

        ItemWrapper Wrap;
        private IEnumerator m_Enumerator = null;

        internal CloudStorageAccountEnumerator(IEnumerator enumerator, ItemWrapper wrap) {
            m_Enumerator = enumerator;
            Wrap = wrap;
        }

        /// <summary>
        /// Helper function for working with Components that convert to null
        /// </summary>
        protected object WrapHelper(object o) {
            return o == null ? null : Wrap(o);
        }

        public CloudStorageAccount Current {
            // Each read of Current wraps again, so a NativeCloudStorageAccount element produces a
            // new CloudStorageAccount every time.
            get { return (CloudStorageAccount)WrapHelper(m_Enumerator.Current); }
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
