/*
 * Checks the PDF page helpers against sample files and the database: rendering a PDF's pages to
 * images, JPEG conversion of images to bytes and back, Actualizar redrawing a stored page's
 * signing boxes into ImagenConFirmas, GrabaLog writing one log row, and decrypting a password that
 * the example program ciphered. The Actualizar test saves a document with one page and five boxes
 * through SubnotatioDBEntitiesContext. It then calls Actualizar once per signing order and reads
 * the result back through a new context to sample the colour at each box.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using SubnotatioModel;
using Xunit;

public class PagesTests
{
    [Fact]
    public void GetPagesAsImagesGivesOnePictureAPageAt96Dpi()
    {
        var pages = Fixture.Pdf.getPagesAsImages(Fixture.Data("c.pdf"));
        Assert.Equal(3, pages.Count);
        // The ranges fit pages of 595 x 842 points scaled by 96/72, which gives 793.3 x 1122.7
        // pixels, with a pixel of slack for rounding.
        Assert.All(pages, p => Assert.InRange(p.Width, 793, 795));
        Assert.All(pages, p => Assert.InRange(p.Height, 1122, 1124));
    }

    [Fact]
    public void ImageBytesAreJpegAndReadBackAtTheSameSize()
    {
        byte[] bytes = Fixture.Pdf.imageToByteArray(new Bitmap(50, 30));
        // Every JPEG begins with the start-of-image marker FF D8.
        Assert.Equal(new byte[] { 0xFF, 0xD8 }, bytes.Take(2));
        Image back = Fixture.Pdf.byteArrayToImage(bytes);
        Assert.Equal(new Size(50, 30), back.Size);
    }

    [Fact]
    public void ActualizarDrawsTheSigningBoxesUpToTheSigningOrder()
    {
        string images = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName;
        // Actualizar draws FirmarAqui2.png into empty boxes of the current order and
        // FirmaRegistrada.png into signed ones, both read from this folder. Solid red and solid
        // blue show which picture landed where.
        File.WriteAllBytes(Path.Combine(images, "FirmarAqui2.png"), Fixture.Png(Color.Red, Color.Red));
        File.WriteAllBytes(Path.Combine(images, "FirmaRegistrada.png"), Fixture.Png(Color.Blue, Color.Blue));
        Documento doc = Fixture.NewDocument("actualizar");
        Pagina pagina = Fixture.AddPage(doc, 1);
        using (var blank = new Bitmap(400, 300))
        {
            Graphics.FromImage(blank).Clear(Color.White);
            pagina.Imagen = Fixture.Pdf.imageToByteArray(blank);
        }
        void Box(int tipo, int? orden, int x, int y, byte[] firma = null) =>
            pagina.FirmaPagina.Add(new FirmaPagina { Tipo = tipo, OrdenFirma = orden, X = x, Y = y, Width = 80, Height = 60, ImagenFirma = firma });
        Box(0, 1, 10, 10);
        Box(0, 2, 110, 10);
        Box(1, 1, 210, 10);
        Box(0, null, 10, 110);
        // This ImagenFirma is not a picture, yet the box still comes out blue, so a signed box is
        // drawn from FirmaRegistrada.png rather than from its own bytes.
        Box(0, 1, 110, 110, new byte[] { 1 });
        using (var ctx = new SubnotatioDBEntitiesContext())
        {
            ctx.Documento.Add(doc);
            ctx.SaveChanges();
        }

        string[] Colors(int ordenFirma)
        {
            Assert.True(Fixture.Pdf.Actualizar(pagina.PaginaId, images, ordenFirma));
            using (var ctx = new SubnotatioDBEntitiesContext())
            {
                Pagina stored = ctx.Pagina.Find(pagina.PaginaId);
                var picture = new Bitmap(new MemoryStream(stored.ImagenConFirmas));
                Assert.Equal(new byte[] { 0xFF, 0xD8 }, stored.ImagenConFirmas.Take(2));
                Assert.Equal(new Size(400, 300), picture.Size);
                Assert.Equal(picture.Size, new Size(stored.ImagenConFirmasWidth.Value, stored.ImagenConFirmasHeight.Value));
                // These are the box centres: x 10, 110 and 210 plus half of 80 give 50, 150 and
                // 250, and y 10 and 110 plus half of 60 give 40 and 140. Samples run column by
                // column.
                return new[] { 50, 150, 250 }.SelectMany(x => new[] { 40, 140 }.Select(y => Fixture.ColorAt(picture, x, y))).ToArray();
            }
        }

        // By column: order 1 (empty, signed), order 2, seal (Tipo 1); no order at (50, 140).
        string[] temp = Fixture.TempFiles();
        // With order 1 the empty order-1 box is red at (50, 40) and the signed one is blue at
        // (150, 140). The order-2 box, the Tipo 1 box and the box without an order stay white.
        Assert.Equal(new[] { "red", "white", "white", "blue", "white", "white" }, Colors(1));
        Assert.Empty(Fixture.TempFiles().Except(temp));
        // With order 2 the empty order-1 box is no longer drawn and the order-2 box turns red,
        // while the signed order-1 box stays blue.
        Assert.Equal(new[] { "white", "white", "red", "blue", "white", "white" }, Colors(2));
        var unknown = Assert.Throws<Exception>(() => Fixture.Pdf.Actualizar(-1, images, 1));
        Assert.Equal("Nº de página inexistente", unknown.Message);
    }

    [Fact]
    public void GrabaLogStoresOneDatedRow()
    {
        // An id this high makes it unlikely that Single meets a row left by another run.
        int id = new Random().Next(100000000, int.MaxValue);
        using (var ctx = new SubnotatioDBEntitiesContext())
            SubnotatioDBEntitiesContext.GrabaLog(ctx, id, "texto", "nombre", "en calidad de", "OK");
        using (var ctx = new SubnotatioDBEntitiesContext())
        {
            Log log = ctx.Log.Single(l => l.DocumentoId == id);
            Assert.Equal(new[] { "texto", "nombre", "en calidad de", "OK" }, new[] { log.Texto, log.Nombre, log.EnCalidadDe, log.Resultado });
            Assert.InRange(log.Fecha, DateTime.Now.AddMinutes(-1), DateTime.Now.AddMinutes(1));
        }
    }

    [Fact]
    public void DecryptStringAESReadsAPasswordEncryptedWithTheSharedSecret()
    {
        string cipher = SubnotatioEjemplo.Program.Cifrar("contraseña del certificado", "CRYPTO_KEY_PLACEHOLDER");
        Assert.Equal("contraseña del certificado", Crypto.DecryptStringAES(cipher, "CRYPTO_KEY_PLACEHOLDER"));
    }
}
