using System.Drawing;

namespace WinFormsHelpers.Images
{
    /// <summary>
    /// Draws a horizontal progress bar into a bitmap: the done part in the fill colour, the rest
    /// in the background colour.
    /// </summary>
    public static class ProgressImageCreator
    {
        public static Bitmap GetProgressBarImage(int value, int maximum, int width, int height, Color fillColor, Color backColor)
        {
            var image = new Bitmap(width, height);
            FillProgressBarImage(image, value, maximum, fillColor, backColor);
            return image;
        }

        public static void FillProgressBarImage(Bitmap image, int value, int maximum, Color fillColor, Color backColor)
        {
            int doneWidth = maximum <= 0 ? 0 : image.Width * System.Math.Max(0, System.Math.Min(value, maximum)) / maximum;
            using (var graphics = Graphics.FromImage(image))
            using (var fill = new SolidBrush(fillColor))
            using (var back = new SolidBrush(backColor))
            {
                graphics.FillRectangle(back, 0, 0, image.Width, image.Height);
                graphics.FillRectangle(fill, 0, 0, doneWidth, image.Height);
            }
        }
    }
}
