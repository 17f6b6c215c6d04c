/*
 * Holds three Node fields, First to Third, each given a fresh Node.
 */
namespace App.Uploads
{
    internal sealed class NodeTriple
    {
        public Node First = new Node();

        public Node Second = new Node();

        public Node Third = new Node();
    }
}
