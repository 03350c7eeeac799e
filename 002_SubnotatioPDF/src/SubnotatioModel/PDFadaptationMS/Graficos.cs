namespace SubnotatioModel.PDFadaptationMS
{
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;

#region Graficos

public static class Graficos
{
    /// <summary>
    /// Draws the page's signature boxes (Tipo 0) up to ordenFirma into the picture at pathImagen,
    /// in place, each into its stored box in the picture's pixels: the "sign here" picture for the
    /// current signer's empty box, the "signature registered" picture for a box that holds a
    /// captured signature. A box with no OrdenFirma is never drawn. These are the rules
    /// PDF.GeneraPDFPageParaFirma follows in the PDF.
    /// </summary>
    public static void MezclaImagenesPagina(string pathImagen, string ficheroFirmarAqui, string ficheroFirmaRegistrada, Pagina pagina, int ordenFirma)
    {
        Bitmap imagen;
        using (Image original = Image.FromStream(new MemoryStream(File.ReadAllBytes(pathImagen))))
            imagen = new Bitmap(original);
        using (imagen)
        {
            using (Image firmarAqui = Image.FromFile(ficheroFirmarAqui))
            using (Image firmaRegistrada = Image.FromFile(ficheroFirmaRegistrada))
            using (Graphics g = Graphics.FromImage(imagen))
            {
                foreach (FirmaPagina fp in pagina.FirmaPagina)
                {
                    if (fp.Tipo != 0 || fp.OrdenFirma == null || fp.OrdenFirma > ordenFirma)
                        continue;
                    var caja = new Rectangle(fp.X, fp.Y, fp.Width, fp.Height);
                    if (fp.OrdenFirma == ordenFirma && fp.ImagenFirma == null)
                        g.DrawImage(firmarAqui, caja);
                    else if (fp.ImagenFirma != null && fp.ImagenFirma.Length > 0)
                        g.DrawImage(firmaRegistrada, caja);
                }
            }
            imagen.Save(pathImagen, ImageFormat.Png);
        }
    }
}

#endregion
}
