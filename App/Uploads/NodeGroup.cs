/*
 * Holds five Node fields, First to Fifth, each set to a new Node by its field initializer.
 */
namespace App.Uploads
{
    internal sealed class NodeGroup
    {
        public Node First = new Node();

        public Node Second = new Node();

        public Node Third = new Node();

        public Node Fourth = new Node();

        public Node Fifth = new Node();
    }
}
