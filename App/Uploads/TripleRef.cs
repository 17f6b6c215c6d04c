/*
 * Holds three Slot fields, filled either with new Slots by the parameterless constructor or with
 * values the caller supplies.
 */
namespace App.Uploads
{
    internal sealed class TripleRef
    {
        public Slot First;
        public Slot Second;
        public Slot Third;

        public TripleRef()
        {
            this.First = new Slot();
            this.Second = new Slot();
            this.Third = new Slot();
        }

        /// <summary>
        /// Stores the three given slots as they are, with no checks and no new Slots created.
        /// </summary>
        public TripleRef(Slot first, Slot second, Slot third)
        {
            this.First = first;
            this.Second = second;
            this.Third = third;
        }
    }
}
