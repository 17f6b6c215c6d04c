/*
 * Holds five separate Node fields, each given its own new instance when a NodeFive is created.
 */
namespace App.Uploads
{
    internal sealed class NodeFive
    {
        public Node First = new Node();

        public Node Second = new Node();

        public Node Third = new Node();

        public Node Fourth = new Node();

        public Node Fifth = new Node();
    }
}
