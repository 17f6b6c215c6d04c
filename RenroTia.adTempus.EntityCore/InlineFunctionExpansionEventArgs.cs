using System;

namespace RenroTia.adTempus.EntityCore
{
    /// <summary>
    /// Carries the text whose inline functions are to be expanded
    /// </summary>
    public class InlineFunctionExpansionEventArgs : EventArgs
    {
        /// <summary>
        /// Handlers may overwrite this field, and the caller uses whatever value it holds once the
        /// event returns.
        /// </summary>
        public string Text;
    }
}
