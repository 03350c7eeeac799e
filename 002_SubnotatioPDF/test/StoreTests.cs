/*
 * Exercises PDF storage in the DocumentosPDF table. In the first test, two documents and a
 * template are stored through CopiaAFileStream and read back, and BorraSiExiste deletes the signed
 * copy; direct SQL counts rows and plants a row with the same name. The second test builds a
 * document with four signers, boxes on two pages and a FirmarAqui2.png picture under a temporary
 * current directory. It generates the signing view, checks the layers of its first page, and
 * renders both pages to sample box colours.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.IO;
using System.Linq;
using O2S.Components.PDF4NET;
using SubnotatioModel;
using SubnotatioPDF;
using Xunit;

public class StoreTests
{
    /// <summary>
    /// Counts rows by name and is_template flag. Stored files carry 0 and their template folder
    /// carries 1, as the asserts below show.
    /// </summary>
    private static int Count(SqlConnection con, string name, int isTemplate)
    {
        var cmd = new SqlCommand("SELECT count(*) FROM DocumentosPDF WHERE name = @name AND is_template = " + isTemplate, con);
        cmd.Parameters.AddWithValue("@name", name);
        return (int)cmd.ExecuteScalar();
    }

    [Fact]
    public void DocumentsAndTemplatesAreStoredReadBackAndTheSignedCopyDropped()
    {
        byte[] original = File.ReadAllBytes(Fixture.Data("b.pdf"));
        byte[] signed = File.ReadAllBytes(Fixture.Data("a.pdf"));
        Documento doc = Fixture.NewDocument("store");
        // Both documents take doc's own id as their template id, so they share the template folder
        // of the Plantillas stored below.
        doc.PlantillaId = doc.DocumentoId;
        Documento other = Fixture.NewDocument("store");
        other.PlantillaId = doc.PlantillaId;
        var plantilla = new Plantillas { PlantillaId = doc.DocumentoId };

        Assert.True(Fixture.Pdf.CopiaAFileStream(null, doc, new MemoryStream(original)));
        Assert.True(Fixture.Pdf.CopiaAFileStream(null, other, new MemoryStream(original)));
        Assert.True(Fixture.Pdf.CopiaAFileStream(null, null, new MemoryStream(signed), true, plantilla));
        string[] temp = Fixture.TempFiles();
        Assert.Equal(original, Fixture.Pdf.getPDFDocument(null, doc, false).ToArray());
        // Reading a stored document back leaves no temporary files.
        Assert.Empty(Fixture.TempFiles().Except(temp));
        Assert.Equal(signed, Fixture.Pdf.getPDFPlantilla(null, plantilla).ToArray());
        // Before a signed copy exists, asking for it throws with a message prefixed by the
        // method's name.
        Assert.StartsWith("PDF.getPDFDocument: ", Assert.Throws<Exception>(() => Fixture.Pdf.getPDFDocument(null, doc, true)).Message);
        Assert.StartsWith("PDF.getPDFPlantilla: ", Assert.Throws<Exception>(() => Fixture.Pdf.getPDFPlantilla(null, new Plantillas { PlantillaId = -1 })).Message);

        using (var con = new SqlConnection(Fixture.Store))
        {
            con.Open();
            string folder = PathUtil.getDirectorioPlantilla(doc);
            // Two documents stored in one folder still leave a single folder row.
            Assert.Equal(1, Count(con, folder, 1));
            // A signed copy, and a folder row that bears its name.
            Fixture.StoreSigned(doc, signed);
            // This row is flagged as a folder but has the signed file's name. That checks that
            // BorraSiExiste tells rows apart by is_template as well as by name.
            var row = new SqlCommand("INSERT INTO DocumentosPDF(name,is_template) VALUES (@name,1)", con);
            row.Parameters.AddWithValue("@name", PathUtil.getNombreDocumentoFdo(doc));
            row.ExecuteNonQuery();
            Assert.Equal(signed, Fixture.Pdf.getPDFDocument(null, doc, true).ToArray());

            Assert.True(PDF.BorraSiExiste(con, doc));
            // The signed file's row is gone, while the flagged row of the same name and the
            // template folder row remain.
            Assert.Equal(0, Count(con, PathUtil.getNombreDocumentoFdo(doc), 0));
            Assert.Equal(1, Count(con, PathUtil.getNombreDocumentoFdo(doc), 1));
            Assert.Equal(1, Count(con, folder, 1));
            Assert.Equal(original, Fixture.Pdf.getPDFDocument(null, doc, false).ToArray());
        }
    }

    [Fact]
    public void SigningViewDrawsEachBoxAsTheSigningOrderAndMethodSay()
    {
        Documento doc = Fixture.NewDocument("view");
        // Order 2 is the current one: orders 0 and 1 are earlier signers and order 3 a later one.
        doc.OrdenFirma = 2;
        Fixture.AddSigner(doc, 0, "E");
        Fixture.AddSigner(doc, 1, "W");
        Fixture.AddSigner(doc, 2, "T");
        Fixture.AddSigner(doc, 3, "T");
        // The captured picture is lime on its left and yellow on its right, so the sampled sides
        // show whether it was turned.
        byte[] captured = Fixture.Png(Color.Lime, Color.Yellow);
        Pagina first = Fixture.AddPage(doc, 1), second = Fixture.AddPage(doc, 2);
        Fixture.AddBox(first, 0, 0, 40, 40, 120, 60, 2, captured);   // earlier signer (E), turned: stays upright
        Fixture.AddBox(first, 0, 1, 200, 40, 120, 60, 1, captured);  // earlier signer (W), turned: stays upright
        Fixture.AddBox(first, 0, 1, 360, 40, 120, 60);               // earlier signer, empty: blank
        Fixture.AddBox(first, 0, 2, 40, 160, 120, 60);               // current signer: sign here
        Fixture.AddBox(first, 0, 2, 200, 160, 120, 60, 1);           // current signer, 90 degrees
        Fixture.AddBox(first, 0, 3, 360, 160, 120, 60);              // later signer: not drawn
        Fixture.AddBox(first, 0, null, 40, 280, 120, 60);            // no signing order: never drawn
        Fixture.AddBox(first, 1, 2, 200, 280, 120, 60, 0, captured); // a seal box: not drawn here
        Fixture.AddBox(second, 0, 2, 40, 40, 120, 60, 2);            // current signer, 270 degrees
        Fixture.Pdf.CopiaAFileStream(null, doc, new MemoryStream(File.ReadAllBytes(Fixture.Data("b.pdf"))));

        // GeneratePDFParaFirma picks up FirmarAqui2.png from Images under the current directory.
        // The test therefore points the current directory at a fresh folder and restores it in
        // finally.
        string folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "Images")).Parent.FullName;
        // Upright, this picture is red on the left and blue on the right. A quarter turn (1) puts
        // blue on top, and 270 degrees (2) puts red on top.
        File.WriteAllBytes(Path.Combine(folder, "Images", "FirmarAqui2.png"), Fixture.Png(Color.Red, Color.Blue));
        string previous = Directory.GetCurrentDirectory();
        Directory.SetCurrentDirectory(folder);
        byte[] view;
        try
        {
            using (MemoryStream ms = Fixture.Pdf.GeneratePDFParaFirma(null, doc))
                view = ms.ToArray();
            // Drawn twice on the same page, each box stands once in its own layer.
            using (var pdf = new PDFDocument(new MemoryStream(view)))
            {
                Fixture.Pdf.GeneraPDFPageParaFirma(pdf.Pages[0], first, doc.OrdenFirma);
                Fixture.Pdf.GeneraPDFPageParaFirma(pdf.Pages[0], first, doc.OrdenFirma);
                // Page one draws five boxes: two signed and one empty box of earlier signers, and
                // both boxes of the current signer. The second pass adds no layers.
                Assert.Equal(new[] { "Firma000001", "Firma000002", "Firma000003", "Firma000004", "Firma000005" },
                    pdf.Pages[0].Canvas.Layers.Select(l => l.Name));
            }
        }
        finally
        {
            Directory.SetCurrentDirectory(previous);
        }

        // Left, right, top and bottom of a box of 120 x 60 points at (x, y).
        string[] Sides(Bitmap page, int x, int y) => new[]
        {
            Fixture.ColorAt(page, x + 15, y + 30), Fixture.ColorAt(page, x + 105, y + 30),
            Fixture.ColorAt(page, x + 60, y + 8), Fixture.ColorAt(page, x + 60, y + 52)
        };
        // Each box of 120 x 60 is sampled at 15 and 105 across and at 8 and 52 down, well inside
        // its edges.
        Bitmap one = Fixture.Render(view, 1), two = Fixture.Render(view, 2);
        Assert.Equal(new[] { "lime", "yellow" }, Sides(one, 40, 40).Take(2));
        Assert.Equal(new[] { "lime", "yellow" }, Sides(one, 200, 40).Take(2));
        Assert.Equal(new[] { "white", "white", "white", "white" }, Sides(one, 360, 40));
        Assert.Equal(new[] { "red", "blue" }, Sides(one, 40, 160).Take(2));
        Assert.Equal(new[] { "blue", "red" }, Sides(one, 200, 160).Skip(2));
        Assert.Equal(new[] { "white", "white", "white", "white" }, Sides(one, 360, 160));
        Assert.Equal(new[] { "white", "white", "white", "white" }, Sides(one, 40, 280));
        Assert.Equal(new[] { "white", "white", "white", "white" }, Sides(one, 200, 280));
        Assert.Equal(new[] { "red", "blue" }, Sides(two, 40, 40).Skip(2));
    }
}
