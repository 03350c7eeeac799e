/*
 * Tests of the library's mail and finishing jobs, run against the test database, the PDF store and
 * the SMTP catcher. Each test builds a document through Fixture with a fresh GUID tag in its
 * subject. The mails it reads back from the shared mail folder are therefore only its own. Sends
 * are checked on the received MIME messages, and database effects through a new context and the
 * document's latest log row. A test that breaks the SMTP port restores the settings in a finally
 * block, so later tests can still send.
 */
using System;
using System.IO;
using System.Linq;
using System.Drawing;
using System.Net;
using MimeKit;
using SubnotatioModel;
using Xunit;

public class MailTests
{
    /// <summary>
    /// The highest Id is the latest row; First throws when the document has no log row at all.
    /// </summary>
    private static Log LastLog(int documentoId)
    {
        using (var ctx = new SubnotatioDBEntitiesContext())
            return ctx.Log.Where(l => l.DocumentoId == documentoId).OrderByDescending(l => l.Id).First();
    }

    /// <summary>
    /// Addresses are joined by semicolons, so an empty list gives an empty string.
    /// </summary>
    private static string Addresses(InternetAddressList list) => string.Join(";", list.Mailboxes.Select(m => m.Address));

    [Fact]
    public void SendMailInvitesTheSignerAndLogsAFailedSend()
    {
        Fixture.Smtp();
        string tag = Guid.NewGuid().ToString("N");
        Documento doc = Fixture.NewDocument(tag);
        // This signer's order 2 shows up in the signing address as STATUS=2.
        DocumentoFirmantes firmante = Fixture.AddSigner(doc, 2, "W");

        Assert.True(Fixture.Pdf.SendMail(doc, firmante, doc.Empresas));
        MimeMessage mail = Fixture.Mails(tag).Single();
        Assert.Equal("solicitante@test.example", Addresses(mail.From));
        Assert.Equal("firmante2@test.example", Addresses(mail.To));
        Assert.Equal("Asunto " + tag, mail.Subject);
        // The template's &DOCUMENTO& becomes the GUID, and the body carries the address
        // HTML-encoded, with its ampersands written as &amp;.
        Assert.Contains(WebUtility.HtmlEncode("https://firma.test/Firmar?doc=" + doc.GUID + "&STATUS=2&lang=es"), mail.HtmlBody);
        Assert.Contains("PIN2", mail.HtmlBody);
        Assert.Contains(WebUtility.HtmlEncode("Empresa & Cía"), mail.HtmlBody);
        // The company footer goes in unencoded, right before the end of the body.
        Assert.Contains("<p>PIE</p></body>", mail.HtmlBody);
        Assert.Equal("OK", LastLog(doc.DocumentoId).Resultado);

        // Nothing listens on port 1, so the send fails. The finally block restores the settings
        // even when an assertion throws.
        Fixture.Smtp(1);
        try
        {
            Assert.StartsWith("Enviando correo: ", Assert.Throws<Exception>(() => Fixture.Pdf.SendMail(doc, firmante, doc.Empresas)).Message);
        }
        finally
        {
            Fixture.Smtp();
        }
        // The failed send is logged before the exception reaches the caller.
        Log error = LastLog(doc.DocumentoId);
        Assert.Equal("Enviando documento para firma", error.Texto);
        Assert.NotEqual("OK", error.Resultado);
    }

    [Fact]
    public void SendMailFirmaTabletaTellsWhereToSign()
    {
        Fixture.Smtp();
        string tag = Guid.NewGuid().ToString("N");
        Documento doc = Fixture.NewDocument(tag);
        DocumentoFirmantes firmante = Fixture.AddSigner(doc, 1, "T");
        // HorarioFirma is left null; the body must still not keep the &HORARIO& placeholder.
        firmante.EmpresaUbicaciones = new EmpresaUbicaciones { Nombre = "Oficina Norte", Domicilio = "Calle Mayor 1", Poblacion = "Burgos", Provincia = "Castilla" };

        Assert.True(Fixture.Pdf.SendMailFirmaTableta(firmante));
        string body = Fixture.Mails(tag).Single().HtmlBody;
        Assert.All(new[] { "Oficina Norte", "Calle Mayor 1", "Burgos", "Castilla", "PIN1" }, text => Assert.Contains(text, body));
        Assert.DoesNotContain("&HORARIO&", body);
        Assert.StartsWith("Notificación de firma de documento en tableta", LastLog(doc.DocumentoId).Texto);
    }

    [Fact]
    public void SendPdfMailsTheSignedCopyToTheSignersAndTheNoticeToTheRequester()
    {
        Fixture.Smtp();
        string tag = Guid.NewGuid().ToString("N");
        byte[] signed = File.ReadAllBytes(Fixture.Data("a.pdf"));
        Documento doc = Fixture.NewDocument(tag);
        // These lists hold spaces, an entry without @ and empty entries; only the well-formed
        // addresses are expected to survive, trimmed.
        doc.CcDocumentacionFirmado = "archivo@test.example; sin arroba ;;copia@test.example";
        doc.CcNotificacionFirmado = "aviso@test.example;nadie";
        doc.mailGestor = "gestor@test.example";
        Fixture.AddSigner(doc, 1, "W");
        // E signers get the signed copy only when NotificarFirma is true, and null counts as no;
        // the W and T signers here get it too.
        Fixture.AddSigner(doc, 2, "E").EmpresaFirmantes = new EmpresaFirmantes { NotificarFirma = false };
        Fixture.AddSigner(doc, 3, "E").EmpresaFirmantes = new EmpresaFirmantes { NotificarFirma = true };
        Fixture.AddSigner(doc, 4, "E").EmpresaFirmantes = new EmpresaFirmantes();
        Fixture.AddSigner(doc, 5, "T");
        using (var ctx = new SubnotatioDBEntitiesContext())
        {
            ctx.Documento.Add(doc);
            ctx.SaveChanges();
            // A null context is accepted. The unsigned copy and then the signed one are put in the
            // store, as Finalizar would leave them.
            Fixture.Pdf.CopiaAFileStream(null, doc, new MemoryStream(signed));
            Fixture.StoreSigned(doc, signed);
            Assert.True(Fixture.Pdf.SendPdf(ctx, doc));
        }

        var mails = Fixture.Mails(tag).OrderBy(m => m.Date).ThenBy(m => Addresses(m.To)).ToList();
        var copies = mails.Where(m => m.Subject == "Firma completada: Asunto " + tag).ToList();
        // Copies go to signers 1, 3 and 5 and to no one else.
        Assert.Equal(new[] { "firmante1@test.example", "firmante3@test.example", "firmante5@test.example" }, copies.Select(m => Addresses(m.To)).OrderBy(a => a));
        // Sorted descending, the one copy that carries the documentation Cc comes first; the other
        // two copies have none.
        Assert.Equal(new[] { "archivo@test.example;copia@test.example", "", "" }, copies.Select(m => Addresses(m.Cc)).OrderByDescending(c => c));
        Assert.All(copies, m =>
        {
            MimePart pdf = m.Attachments.OfType<MimePart>().Single();
            // The attachment takes its name from CategoriaDocumento.
            Assert.Equal("Contrato.pdf", pdf.FileName);
            var bytes = new MemoryStream();
            pdf.Content.DecodeTo(bytes);
            Assert.Equal(signed, bytes.ToArray());
        });
        MimeMessage notice = mails.Single(m => m.Subject == "Notificación de documento firmado: Asunto " + tag);
        Assert.Equal("solicitante@test.example", Addresses(notice.To));
        // The notice copies the requester, the valid entries of CcNotificacionFirmado and the
        // manager.
        Assert.Equal("solicitante@test.example;aviso@test.example;gestor@test.example", Addresses(notice.Cc));

        using (var ctx = new SubnotatioDBEntitiesContext())
        {
            Documento stored = ctx.Documento.Find(doc.DocumentoId);
            Assert.Equal("F", stored.Situacion);
            Assert.NotNull(stored.FechaEnvioFirmado);
            // FechaEnvioFirmado is set exactly for the signers who were mailed a copy.
            Assert.Equal(new[] { true, false, true, false, true }, stored.DocumentoFirmantes.OrderBy(f => f.OrdenFirma).Select(f => f.FechaEnvioFirmado != null));
            Assert.StartsWith("Documento firmado enviado", LastLog(doc.DocumentoId).Texto);
        }
    }

    /// <summary>
    /// Builds a signable document and stores its unsigned PDF. It has a blue seal, a lime signature
    /// already captured in box 1 at 100,100 points (120 by 60), a seal box at 300,100, and the
    /// certificate password encrypted as the library reads it.
    /// </summary>
    private static Documento Signable(string tag, string certificate)
    {
        Documento doc = Fixture.NewDocument(tag);
        doc.Empresas.Sello = Fixture.Png(Color.Blue, Color.Blue);
        doc.Empresas.FirmarDocumentos = true;
        doc.Empresas.PathCertifcadoX509 = certificate;
        doc.Empresas.PrivateKey = SubnotatioEjemplo.Program.Cifrar("subnotatio", "CRYPTO_KEY_PLACEHOLDER");
        doc.Empresas.PoblacionFirma = "Madrid";
        Fixture.AddSigner(doc, 1, "T");
        Pagina pagina = Fixture.AddPage(doc, 1);
        Fixture.AddBox(pagina, 0, 1, 100, 100, 120, 60, 0, Fixture.Png(Color.Lime, Color.Lime));
        Fixture.AddBox(pagina, 1, null, 300, 100, 120, 60);
        using (var ctx = new SubnotatioDBEntitiesContext())
        {
            ctx.Documento.Add(doc);
            ctx.SaveChanges();
        }
        Fixture.Pdf.CopiaAFileStream(null, doc, new MemoryStream(File.ReadAllBytes(Fixture.Data("a.pdf"))));
        return doc;
    }

    [Fact]
    public void FinalizarStoresASignedSecuredCopyAndMailsIt()
    {
        Fixture.Smtp();
        string tag = Guid.NewGuid().ToString("N");
        Documento doc = Signable(tag, Path.Combine(Fixture.Root, ".run", "demo.pfx"));

        Assert.True(Fixture.Pdf.Finalizar(doc.DocumentoId));
        byte[] signed = Fixture.Pdf.getPDFDocument(null, doc, true).ToArray();
        string file = Path.GetTempFileName();
        File.WriteAllBytes(file, signed);
        Assert.Contains("Signature is Valid.", Fixture.Run("pdfsig", file));
        // The copy is encrypted so that it can be printed but not copied, changed or annotated.
        Assert.Contains("Encrypted:       yes (print:yes copy:no change:no addNotes:no", Fixture.Run("pdfinfo", file));
        Bitmap page = Fixture.Render(signed, 1);
        // Rendered at 72 dpi, a pixel is a point. (160,130) lies inside the signature box, which
        // spans 100 to 220 across and 100 to 160 down. (360,130) lies inside the seal box, which
        // spans 300 to 420.
        Assert.Equal(new[] { "lime", "blue" }, new[] { Fixture.ColorAt(page, 160, 130), Fixture.ColorAt(page, 360, 130) });
        Assert.Equal("Contrato.pdf", Fixture.Mails(tag).Single(m => m.Subject.StartsWith("Firma completada")).Attachments.Single().ContentDisposition.FileName);
        using (var ctx = new SubnotatioDBEntitiesContext())
        {
            Documento stored = ctx.Documento.Find(doc.DocumentoId);
            Assert.NotNull(stored.FechaFirma);
            Assert.NotNull(stored.FechaEnvioFirmado);
            Assert.StartsWith("Firmas completadas", LastLog(doc.DocumentoId).Texto);
        }
    }

    [Fact]
    public void FinalizarRefusesAnUnknownDocumentAndAMissingCertificate()
    {
        // Id -1 matches no document. The second document exists, so its failure comes from the
        // certificate path.
        Assert.Equal("Documento no encontrado", Assert.Throws<Exception>(() => Fixture.Pdf.Finalizar(-1)).Message);
        Documento doc = Signable(Guid.NewGuid().ToString("N"), "/no/such/certificate.pfx");
        Assert.EndsWith("No se encuentra el certificado digital indicado en la empresa para firmar los documentos.",
            Assert.Throws<Exception>(() => Fixture.Pdf.Finalizar(doc.DocumentoId)).Message);
    }
}
