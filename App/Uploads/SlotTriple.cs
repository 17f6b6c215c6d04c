/*
 * Holds three Slot fields, and the parameterless constructor gives each one its own new Slot.
 */
namespace App.Uploads
{
    internal sealed class SlotTriple
    {
        public Slot First;
        public Slot Second;
        public Slot Third;

        public SlotTriple()
        {
            this.First = new Slot();
            this.Second = new Slot();
            this.Third = new Slot();
        }
    }
}
