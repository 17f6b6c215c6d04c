/*
 * Groups a NodeTriple with one extra Node, and both fields get their own new objects.
 */
namespace App.Uploads
{
    internal sealed class Composite
    {
        public NodeTriple Core = new NodeTriple();

        public Node Extra = new Node();
    }
}
