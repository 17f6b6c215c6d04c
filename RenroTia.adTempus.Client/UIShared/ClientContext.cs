using RenroTia.adTempus.Client;

namespace RenroTia.adTempus.UIShared
{
    /// <summary>
    /// The context a console component works in: the data context of its scheduler session.
    /// </summary>
    public class ClientContext
    {
        /// <summary>
        /// A context for the given data context.
        /// </summary>
        public ClientContext(DataContext dataContext)
        {
            DataContext = dataContext;
        }

        /// <summary>
        /// The data context, and through it the scheduler.
        /// </summary>
        public DataContext DataContext { get; private set; }
    }
}
