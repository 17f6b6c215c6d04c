/*
 * Holds four Slot fields, and its only constructor sets each one to a new Slot before the object
 * is used.
 */
namespace App.Uploads
{
    internal sealed class SlotSet
    {
        public Slot First;
        public Slot Second;
        public Slot Third;
        public Slot Fourth;

        public SlotSet()
        {
            this.First = new Slot();
            this.Second = new Slot();
            this.Third = new Slot();
            this.Fourth = new Slot();
        }
    }
}
