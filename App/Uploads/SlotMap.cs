/*
 * Holds four Slot fields, and the parameterless constructor sets each one to a new Slot, so each
 * field starts with a value of its own.
 */
namespace App.Uploads
{
    internal sealed class SlotMap
    {
        public Slot First;
        public Slot Second;
        public Slot Third;
        public Slot Fourth;

        public SlotMap()
        {
            this.First = new Slot();
            this.Second = new Slot();
            this.Third = new Slot();
            this.Fourth = new Slot();
        }
    }
}
