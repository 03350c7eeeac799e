using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using MimeKit;
using O2S.Components.PDFRender4NET;
using SubnotatioModel;
using SubnotatioPDF;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

/// <summary>
/// What the tests share: the library as a caller makes it (the PDF store stand-in on
/// 127.0.0.1:14330 with its own database, the test database of App.config, aiosmtpd on 127.0.0.1:2525, all started by
/// setup.sh), the repository's test PDFs, pictures, entity graphs and the mails received.
/// </summary>
public static class Fixture
{
    public const string Store = "Server=127.0.0.1,14330;Database=SubnotatioPDF_test;User Id=test;Password=test";
    public static readonly PDF Pdf = new PDF("YOUR-PDF4NET-SERIAL", "YOUR-PDFVIEW4WIN-SERIAL", Store);
    public static readonly string Root = FindRoot(AppDomain.CurrentDomain.BaseDirectory);
    private static readonly Random Ids = new Random();

    private static string FindRoot(string dir) =>
        Directory.Exists(Path.Combine(dir, "testdata")) ? dir : FindRoot(Path.GetDirectoryName(dir.TrimEnd('/')));

    public static string Data(string name) => Path.Combine(Root, "testdata", name);

    /// <summary>The files Path.GetTempFileName has made; only this project's tests make them.</summary>
    public static string[] TempFiles() => Directory.GetFiles(Path.GetTempPath(), "tmp*.tmp");

    /// <summary>The SMTP settings the library reads, pointing at port (aiosmtpd's when not given).</summary>
    public static void Smtp(int port = 2525)
    {
        using (var ctx = new SubnotatioDBEntitiesContext())
        {
            Configuracion config = ctx.Configuracion.FirstOrDefault() ?? ctx.Configuracion.Add(new Configuracion());
            config.SMTPserver = "127.0.0.1";
            config.SMTPport = port;
            config.URLwebSubnotatio = "https://firma.test/Firmar?doc=&DOCUMENTO&&lang=es";
            ctx.SaveChanges();
        }
    }

    /// <summary>Stores a signed copy of doc, as Finalizar leaves it, under the document's folder.</summary>
    public static void StoreSigned(Documento doc, byte[] signed)
    {
        using (var con = new SqlConnection(Store))
        {
            con.Open();
            var add = new SqlCommand("dbo.DocumentosPDFAdd", con) { CommandType = CommandType.StoredProcedure };
            add.Parameters.AddWithValue("@name", PathUtil.getNombreDocumentoFdo(doc));
            add.Parameters.AddWithValue("@template_name", PathUtil.getDirectorioPlantilla(doc));
            add.Parameters.AddWithValue("@file_stream", signed);
            add.ExecuteNonQuery();
        }
    }

    public static List<MimeMessage> Mails(string tag) =>
        Directory.GetFiles("/tmp/subnotatio-mail/new").Select(f => MimeMessage.Load(f))
            .Where(m => m.Subject.Contains(tag)).ToList();

    /// <summary>A document of a company, with an id no other test run has used in the PDF store.</summary>
    public static Documento NewDocument(string tag) => new Documento
    {
        DocumentoId = Ids.Next(100000000, int.MaxValue),
        GUID = Guid.NewGuid(),
        Referencia = "REF-" + tag,
        Asunto = "Asunto " + tag,
        CategoriaDocumento = "Contrato",
        mailSolicitante = "solicitante@test.example",
        OrdenFirma = 1,
        Situacion = "P",
        Empresas = new Empresas { RazonSocial = "Empresa & Cía", HtmlPieEmail = "<p>PIE</p>" }
    };

    public static DocumentoFirmantes AddSigner(Documento doc, int orden, string metodo)
    {
        var firmante = new DocumentoFirmantes
        {
            OrdenFirma = orden, MetodoFirma = metodo, Nombre = "Firmante " + orden, EnCalidadDe = "Parte",
            email = "firmante" + orden + "@test.example", PIN = "PIN" + orden, Documento = doc
        };
        doc.DocumentoFirmantes.Add(firmante);
        return firmante;
    }

    public static Pagina AddPage(Documento doc, int numero)
    {
        var pagina = new Pagina { NumeroPagina = numero, Documento = doc };
        doc.Pagina.Add(pagina);
        return pagina;
    }

    /// <summary>A box given in PDF points; it is stored in picture pixels, as the library divides them back.</summary>
    public static FirmaPagina AddBox(Pagina pagina, int tipo, int? orden, double x, double y, double w, double h, int orientacion = 0, byte[] imagen = null)
    {
        var box = new FirmaPagina
        {
            Tipo = tipo, OrdenFirma = orden, Orientacion = orientacion, ImagenFirma = imagen, Pagina = pagina,
            FirmaId = pagina.FirmaPagina.Count + 1,
            X = (int)Math.Round(x * PDF.ratioX), Y = (int)Math.Round(y * PDF.ratioY),
            Width = (int)Math.Round(w * PDF.ratioX), Height = (int)Math.Round(h * PDF.ratioY)
        };
        pagina.FirmaPagina.Add(box);
        return box;
    }

    /// <summary>A PNG picture, its left half in one colour and its right half in another.</summary>
    public static byte[] Png(Color left, Color right, int width = 80, int height = 40)
    {
        using (var bmp = new Bitmap(width, height))
        using (Graphics g = Graphics.FromImage(bmp))
        using (var ms = new MemoryStream())
        {
            g.FillRectangle(new SolidBrush(left), 0, 0, width / 2, height);
            g.FillRectangle(new SolidBrush(right), width / 2, 0, width - width / 2, height);
            bmp.Save(ms, ImageFormat.Png);
            return ms.ToArray();
        }
    }

    /// <summary>The name of the plain colour nearest to a pixel.</summary>
    public static string ColorAt(Bitmap picture, double x, double y)
    {
        Color c = picture.GetPixel((int)x, (int)y);
        var names = new Dictionary<string, Color> { { "white", Color.White }, { "red", Color.Red }, { "blue", Color.Blue }, { "lime", Color.Lime }, { "yellow", Color.Yellow } };
        return names.OrderBy(n => Math.Pow(n.Value.R - c.R, 2) + Math.Pow(n.Value.G - c.G, 2) + Math.Pow(n.Value.B - c.B, 2)).First().Key;
    }

    public static string Run(string program, string arguments)
    {
        var start = new ProcessStartInfo(program, arguments) { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true };
        using (Process p = Process.Start(start))
        {
            string output = p.StandardOutput.ReadToEnd() + p.StandardError.ReadToEnd();
            p.WaitForExit();
            return output;
        }
    }

    /// <summary>One page of a PDF as a picture at 72 dpi, so that a pixel is a point.</summary>
    public static Bitmap Render(byte[] pdf, int page)
    {
        string file = Path.GetTempFileName();
        File.WriteAllBytes(file, pdf);
        using (PDFFile rendered = PDFFile.Open(file))
            return rendered.GetPageImage(page - 1, 72);
    }
}
