/*
 * Bit values for rectangle corners; All (15) combines 1, 2, 4 and 8.
 */
namespace WinFormsHelpers
{
    public enum RectangleCorners
    {
        None = 0,
        TopLeft = 1,
        TopRight = 2,
        BottomLeft = 4,
        BottomRight = 8,
        All = 15,
    }
}
