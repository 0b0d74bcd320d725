/*
 * Divides a rectangle into a grid of cells indexed [column, row], filling columns from either the
 * left or the right edge. The shorter overloads get the cell size by dividing the rectangle evenly
 * and rounding. They then hand off to the longer ones, which step a cell-sized rectangle across
 * the grid and clip each cell to the source.
 */
using System;
using System.Drawing;
using System.Linq;

public static class RectangleExtensions
{
    public static Rectangle[,] Slice(this Rectangle rect, int horizontal, int vertical)
    {
        // Convert.ToInt32 rounds half to even: a width of 100 over 3 columns gives 33, and a width
        // of 10 over 4 gives 2. A count of zero or less divides by 1.
        var columnWidth = Convert.ToInt32((double)rect.Width / Math.Max(horizontal, 1));
        var rowHeight = Convert.ToInt32((double)rect.Height / Math.Max(vertical, 1));
        return Slice(rect, horizontal, vertical, columnWidth, rowHeight);
    }

    public static Rectangle[,] Slice(this Rectangle rect, int horizontal, int vertical, int columnWidth, int rowHeight)
    {
        if ((horizontal <= 0)
             && (vertical <= 0))
        {
            return new Rectangle[0, 0];
        }

        // The array always gets at least one slot per dimension. When vertical is 0 or less, row 0
        // of each column is filled; when horizontal is 0 or less, no column runs and every cell
        // stays empty.
        var result = new Rectangle[Math.Max(horizontal, 1), Math.Max(vertical, 1)];

        var sizer = new Rectangle(rect.X, rect.Y, columnWidth, rowHeight);

        for (var c = 0; c < horizontal; c++)
        {
            if (vertical > 0)
            {
                for (var r = 0; r < vertical; r++)
                {
                    // Intersect trims cells that run past the source after rounding up, and a cell
                    // wholly outside the source becomes empty.
                    result[c, r] = Rectangle.Intersect(rect, sizer);
                    sizer.Offset(0, rowHeight);
                }

                sizer.Y = rect.Y;
            }
            else
            {
                result[c, 0] = Rectangle.Intersect(rect, sizer);
            }

            sizer.Offset(columnWidth, 0);
        }

        return result;
    }

    public static Rectangle[,] SliceRightToLeft(this Rectangle rect, int horizontal, int vertical)
    {
        var columnWidth = Convert.ToInt32((double)rect.Width / Math.Max(horizontal, 1));
        var rowHeight = Convert.ToInt32((double)rect.Height / Math.Max(vertical, 1));
        return SliceRightToLeft(rect, horizontal, vertical, columnWidth, rowHeight);
    }

    public static Rectangle[,] SliceRightToLeft(this Rectangle rect, int horizontal, int vertical, int columnWidth, int rowHeight)
    {
        if ((horizontal <= 0)
             && (vertical <= 0))
        {
            return new Rectangle[0, 0];
        }

        var result = new Rectangle[Math.Max(horizontal, 1), Math.Max(vertical, 1)];

        // The first cell is placed against the right edge, so column 0 is the rightmost, and each
        // later column moves one width to the left.
        var sizer = new Rectangle(rect.Right - columnWidth, rect.Y, columnWidth, rowHeight);

        for (var c = 0; c < horizontal; c++)
        {
            if (vertical > 0)
            {
                for (var r = 0; r < vertical; r++)
                {
                    result[c, r] = Rectangle.Intersect(rect, sizer);
                    sizer.Offset(0, rowHeight);
                }

                sizer.Y = rect.Y;
            }
            else
            {
                result[c, 0] = Rectangle.Intersect(rect, sizer);
            }

            sizer.Offset(-columnWidth, 0);
        }

        return result;
    }
}
