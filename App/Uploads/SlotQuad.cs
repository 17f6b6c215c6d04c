/*
 * Holds four Slot fields, and the constructor gives each one its own new Slot, so every field has
 * a value from the start.
 */
namespace App.Uploads
{
    internal sealed class SlotQuad
    {
        public Slot First;
        public Slot Second;
        public Slot Third;
        public Slot Fourth;

        public SlotQuad()
        {
            this.First = new Slot();
            this.Second = new Slot();
            this.Third = new Slot();
            this.Fourth = new Slot();
        }
    }
}
