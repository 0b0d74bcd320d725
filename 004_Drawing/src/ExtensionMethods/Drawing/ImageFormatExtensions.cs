/*
 * Maps a file extension string to a System.Drawing ImageFormat, and falls back to PNG for anything
 * it does not recognise.
 */
namespace ExtensionMethods.Drawing
{
    using System.Drawing.Imaging;

    public static class ImageFormatExtensions
    {
        public static ImageFormat GetImageFormatFromExtension(string extension)
        {
            // Matching is exact and case-sensitive and needs the leading dot, so "PNG", ".Png",
            // ".tiff" or null all reach the default and give Png.
            switch (extension)
            {
                case ".png":
                    return ImageFormat.Png;
                case ".wmf":
                    return ImageFormat.Wmf;
                case ".jpeg":
                    return ImageFormat.Jpeg;
                case ".jpg":
                    return ImageFormat.Jpeg;
                case ".bmp":
                    return ImageFormat.Bmp;
                case ".gif":
                    return ImageFormat.Gif;
                default:
                    return ImageFormat.Png;
            }
        }
    }
}
