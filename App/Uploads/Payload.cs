/*
 * Carries a length, a set of flag bits, an offset and an array of words, all set together by the
 * one constructor.
 */
namespace App.Uploads
{
    internal sealed class Payload
    {
        public int Length;

        public uint Flags;

        public int Offset;

        public uint[] Words;

        public Payload(int length, uint flags, int offset, uint[] words)
        {
            this.Length = length;
            this.Flags = flags;
            this.Offset = offset;
            // Only the array reference is stored, so later changes to the caller's array show up
            // here, and nothing checks it.
            this.Words = words;
        }
    }
}
