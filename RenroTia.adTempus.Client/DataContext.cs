namespace RenroTia.adTempus.Client
{
    /// <summary>
    /// What the client's objects share: the scheduler they were fetched through.
    /// </summary>
    public class DataContext
    {
        internal DataContext(Scheduler scheduler)
        {
            Scheduler = scheduler;
        }

        /// <summary>
        /// The scheduler session.
        /// </summary>
        public Scheduler Scheduler { get; private set; }
    }
}
