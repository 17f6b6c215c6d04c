/*
 * Holds two Node fields, Left and Right, each with its own new instance.
 */
namespace App.Uploads
{
    internal sealed class NodePair
    {
        public Node Left = new Node();

        public Node Right = new Node();
    }
}
