/*
 * Turns an untyped enumerator into an IEnumerator<BoxResource> by passing each element through the
 * ItemWrapper delegate given at construction; BoxResourceList supplies its own static Wrap.
 * MoveNext and Reset go straight to the inner enumerator, and a null element comes back as null
 * without reaching the delegate.
 */
using System.Collections;
using System.Collections.Generic;
using App.Uploads;
namespace nsoftware.IPWorksCloud{
  public class BoxResourceEnumerator : IEnumerator<BoxResource> {

        ItemWrapper Wrap;
        private IEnumerator m_Enumerator = null;

        internal BoxResourceEnumerator(IEnumerator enumerator, ItemWrapper wrap) {
            m_Enumerator = enumerator;
            Wrap = wrap;
        }

        /// <summary>
        /// Helper function for working with Components that convert to null
        /// </summary>
        protected object WrapHelper(object o) {
            return o == null ? null : Wrap(o);
        }

        public BoxResource Current {
            // Wrapping happens on every read, so with BoxResourceList's delegate a native element
            // yields a new BoxResource each time Current is read.
            get { return (BoxResource)WrapHelper(m_Enumerator.Current); }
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
