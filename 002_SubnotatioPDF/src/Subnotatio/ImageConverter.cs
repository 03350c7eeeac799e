/*
 * Wraps a GDI+ image in a WPF Image control. It copies the image into a Bitmap, encodes that as
 * BMP into memory, and loads a copy of those bytes as the control's BitmapImage source. A failure
 * while encoding or loading shows a message box and returns null.
 */
namespace Subnotatio
{
#region ImageConverter

using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Windows;
using System.Windows.Controls;

public class ImageConverter
{
    public static System.Windows.Controls.Image ConvertDrawingImageToWPFImage(System.Drawing.Image gdiImg)
    {
        try
        {
            // If copying the source image into a Bitmap fails, the outer handler forces a
            // collection and rethrows, so the caller still gets the original exception.
            using (Bitmap src = new Bitmap(gdiImg))
            {
                using (MemoryStream ms = new MemoryStream())
                {
                    try
                    {
                        src.Save(ms, ImageFormat.Bmp);

                        System.Windows.Media.Imaging.BitmapImage bitmap = new System.Windows.Media.Imaging.BitmapImage();
                        bitmap.BeginInit();
                        // This second stream is not disposed, so BitmapImage can still read it
                        // after ms is disposed when its using block ends.
                        MemoryStream mss = new MemoryStream(ms.ToArray());
                        bitmap.StreamSource = mss;
                        bitmap.EndInit();

                        System.Windows.Controls.Image imagen = new System.Windows.Controls.Image();
                        imagen.Source = bitmap;

                        return imagen;
                    }
                    catch (System.Exception ex)
                    {
                        System.Windows.MessageBox.Show("ConvertDrawingImageToWPFImage: " + ex.Message);
                        // Callers must allow for a null result.
                        return null;
                    }
                }
            }
        }
        catch (System.Exception)
        {
            System.GC.Collect();
            throw;
        }
    }
}

#endregion
}
