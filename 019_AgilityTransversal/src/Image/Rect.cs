/*
 * Stores a rectangle as four readonly integer edges rather than position and size.
 */
namespace AgilityTransversal.Image
{
    public struct Rect
    {
        public readonly int Left;
        public readonly int Top;
        public readonly int Right;
        public readonly int Bottom;
    }
}
