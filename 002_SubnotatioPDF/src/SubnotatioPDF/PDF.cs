/*
 * Turns a document's stored PDF and its per-page signature slots into signing previews, a final
 * signed and protected PDF, and the e-mails sent around the signing. The PDFs are stored as byte
 * blobs in a DocumentosPDF table, reached through their own connection string. getPDFDocument and
 * getPDFPlantilla read them, and InsertDocument or CopiaAFileStream write them. Pages, slots,
 * signers and configuration come from the entity context. Finalizar drives the end of a signing:
 * GeneratePDF stamps captured signatures and the company seal, InsertDocument protects and stores
 * the result, and SendPdf mails it. Slot coordinates become PDF units through ratioX and ratioY,
 * using the same rotation rules in GeneraPDFPageParaFirma and GeneratePDF.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Mail;
using System.Net.Mime;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using O2S.Components.PDF4NET;
using O2S.Components.PDF4NET.Forms;
using O2S.Components.PDF4NET.Graphics;
using O2S.Components.PDF4NET.Security;
using O2S.Components.PDFRender4NET;
using SubnotatioModel;
using System.Data.SqlClient;
using System.Data;
using SubnotatioModel.PDFadaptationMS;

using System.Xml.Serialization;

namespace SubnotatioPDF
{
    /// <summary>
    /// Keeps no state between calls beyond the two library serial numbers and the PDF-store
    /// connection string given at construction; every method that opens a PDF or the store reads
    /// them.
    /// </summary>
    public class PDF
    {
        /// <summary>
        /// Divisors that turn the X/Width and Y/Height values stored on FirmaPagina into canvas
        /// coordinates. Horizontal values use ratioX and vertical ones ratioY, except in the
        /// rotated branches, where the swapped width and height each take the other axis's ratio.
        /// </summary>
        public const Double ratioX = 2.048693586698337;
        public const Double ratioY = 2.050420168067227;

        /// <summary>
        /// Serial assigned to each PDFDocument built here (GeneratePDFParaFirma, GeneratePDF,
        /// InsertDocument) before it is drawn on or saved.
        /// </summary>
        private string PDFSerial4NET = "";
        /// <summary>
        /// Serial assigned to the rendering PDFFile opened in getPagesAsImages.
        /// </summary>
        private string PDFSerial4WIN = "";
        /// <summary>
        /// Connection string for the database holding the DocumentosPDF blobs and their stored
        /// procedures; the entity context is opened separately from it.
        /// </summary>
        private string PDFConnectionString = "";

        /// <summary>
        /// Stores the arguments unchanged; nothing is validated or opened until a method needs it.
        /// </summary>
        public PDF(string SerialO2SPdf4Net, string SerialO2SPdf4Win, string ConnectionStringPDF)
        {
            PDFSerial4NET = SerialO2SPdf4Net;
            PDFSerial4WIN = SerialO2SPdf4Win;
            PDFConnectionString = ConnectionStringPDF;
        }

        /// <summary>
        /// Rebuilds a page's ImagenConFirmas preview for the signer at OrdenFirma. The stored page
        /// image is written to a temporary PNG and passed, with FirmarAqui2.png and
        /// FirmaRegistrada.png from RutaImagenes, to Graficos.MezclaImagenesPagina. The temporary
        /// file is then read back as the new preview. A missing page raises "Nº de página
        /// inexistente", and any failure is rethrown as a new Exception holding only the original
        /// message.
        /// </summary>
        public bool Actualizar(int PaginaId, string RutaImagenes, int OrdenFirma)
        {
            try
            {
                using (SubnotatioDBEntitiesContext ctx = new SubnotatioDBEntitiesContext())
                {
                    Pagina pag = ctx.Pagina.Where(p => p.PaginaId == PaginaId).FirstOrDefault();
                    if (pag == null)
                        throw new Exception("Nº de página inexistente");

                    pag.ImagenConFirmas = null;
                    // pag.Imagen must hold bytes GDI+ can decode; byteArrayToImage leaves its
                    // source stream open for the image's lifetime.
                    Image img1 = byteArrayToImage(pag.Imagen);

                    // generar fichero intermedio

                    var s = Path.GetTempFileName();
                    img1.Save(s, ImageFormat.Png);
                    // The decoded image is disposed before the merge call, as only the temporary
                    // file is used from here on.
                    img1.Dispose();
                    string fichero1 = Path.Combine(RutaImagenes, "FirmarAqui2.png");
                    string fichero2 = Path.Combine(RutaImagenes, "FirmaRegistrada.png");
                    Graficos.MezclaImagenesPagina(s, fichero1, fichero2, pag, OrdenFirma);

                    // Reloading from the same path picks up whatever the merge step left in the
                    // file.
                    img1 = Image.FromFile(s);
                    // imageToByteArray re-encodes as JPEG, so the stored preview is JPEG although
                    // the intermediate file is PNG; its height and width are recorded alongside
                    // it.
                    pag.ImagenConFirmas = imageToByteArray(img1);
                    pag.ImagenConFirmasHeight = img1.Height;
                    pag.ImagenConFirmasWidth = img1.Width;
                    // Image.FromFile keeps the file locked until the image is disposed, so this
                    // Dispose must come before File.Delete.
                    img1.Dispose();
                    File.Delete(s);
                    // The cleared and rebuilt preview is persisted only here; an exception before
                    // this point leaves the stored page as it was.
                    ctx.SaveChanges();
                    return true;
                }

            }
            catch (Exception ex)
            { throw new Exception(ex.Message); }
        }

        /// <summary>
        /// Completes a document whose signatures are all captured. GeneratePDF builds and stores
        /// the signed PDF, then FechaFirma is saved, SendPdf mails the result, FechaEnvioFirmado is
        /// saved, and a summary line is logged through GrabaLog with status "OK". A missing
        /// document throws "Documento no encontrado".
        /// </summary>
        public bool Finalizar(int DocumentoId)
        {
            try
            {

                using (SubnotatioDBEntitiesContext ctx = new SubnotatioDBEntitiesContext())
                {
                    Documento doc = ctx.Documento.Where(d => d.DocumentoId == DocumentoId).FirstOrDefault();
                    if (doc == null)
                        throw new Exception("Documento no encontrado");
                    // generar fdo
                    GeneratePDF(ctx, doc);
                    // GeneratePDF has already stored the signed blob by now, so it stays in the
                    // store even if the saves or mailing below fail.
                    doc.FechaFirma = DateTime.Now;

                    // The save and send get their own try so the rethrow keeps the original inner
                    // exception; the outer catch then rewraps with the message only.
                    try
                    {
                        // This save persists FechaFirma, and any FechaSello set by GeneratePDF,
                        // before the mailing starts.
                        ctx.SaveChanges();
                        SendPdf(ctx, doc);
                        doc.FechaEnvioFirmado = DateTime.Now;
                        ctx.SaveChanges();
                    }
                    catch (Exception ex)
                    { throw new Exception(ex.Message, ex.InnerException); }
                    // The template name falls back to "Sin Plantilla" when PlantillaId is null,
                    // the same pattern used by each log line in this class. For example, document
                    // 15 with reference R1, no template, company E1 and 2 signers logs "Firmas
                    // completadas nº: 15. Referencia: R1. Plantilla: Sin Plantilla. Empresa: E1. 2
                    // Firmantes."
                    string plantilla = "Sin Plantilla";
                    if (doc.PlantillaId != null)
                        plantilla = doc.Plantillas.Plantilla;
                    string r = "Firmas completadas nº: " + doc.DocumentoId + ". Referencia: " + doc.Referencia + ". Plantilla: " + plantilla + ". Empresa: " + doc.Empresas.RazonSocial + ". " + doc.DocumentoFirmantes.Count.ToString() + " Firmantes.";
                    SubnotatioDBEntitiesContext.GrabaLog(ctx, doc.DocumentoId, r, "", "", "OK");
                    return true;
                }

            }
            catch (Exception ex)
            { throw new Exception(ex.Message); }
        }

        /// <summary>
        /// Renders each page of the PDF file at PathPDF to an image at 96 dpi with the rendering
        /// library and returns them in page order; a file with no pages yields an empty list. The
        /// caller owns the returned images. Errors are rethrown, keeping the inner exception when
        /// there is one.
        /// </summary>
        public List<Image> getPagesAsImages(string PathPDF)
        {
            try
            {
                List<Image> lstImages = new List<Image>();
                var file = PDFFile.Open(PathPDF);
                file.SerialNumber = PDFSerial4WIN;
                // The index runs from 0 to PageCount - 1, so a 3-page file renders indices 0, 1
                // and 2.
                for (int i = 0; i <= file.PageCount - 1; i++)
                {
                    lstImages.Add(file.GetPageImage(i, 96));

                }
                file.Dispose();
                return lstImages;
            }
            catch (Exception ex)
            {
                if (ex.InnerException == null)
                    throw new Exception(ex.Message);
                else
                    throw new Exception(ex.Message, ex.InnerException);
            }
        }

        /// <summary>
        /// Produces the PDF shown to a signer. The unsigned stored document is loaded, each of the
        /// document's pages is redrawn by GeneraPDFPageParaFirma for slots up to doc.OrdenFirma,
        /// and the result is saved to a new MemoryStream the caller owns and must dispose. The
        /// relative "Images" folder resolves against the current working directory. Errors are
        /// rethrown prefixed "GeneratePDF: ".
        /// </summary>
        public MemoryStream GeneratePDFParaFirma(SubnotatioDBEntitiesContext ctx, Documento doc)
        {
            MemoryStream msIn = null;
            MemoryStream msOut = null;
            try
            {
                // false selects the unsigned document name from PathUtil, not the signed copy.
                msIn = getPDFDocument(ctx, doc, false);

                var outputDocument = new PDFDocument(msIn);
                outputDocument.SerialNumber = PDFSerial4NET;
                // The input stream is closed once the PDFDocument has been constructed from it.
                msIn.Close();
                msIn.Dispose();

                Image fImage = Image.FromFile(Path.Combine("Images", "FirmarAqui2.png"));

                msOut = new MemoryStream();
                fImage.Save(msOut, System.Drawing.Imaging.ImageFormat.Png);
                fImage.Dispose();
                int i = -1;
                // NumeroPagina is 1-based while Pages is 0-based, so page 1 maps to Pages[0]. A
                // null NumeroPagina throws through .Value, and a number past the PDF's page count
                // fails the indexer.
                foreach (Pagina pag in doc.Pagina.OrderBy(o => o.NumeroPagina))
                {
                    i = pag.NumeroPagina.Value - 1;
                    GeneraPDFPageParaFirma(outputDocument.Pages[i], pag, doc.OrdenFirma);
                }
                msIn = new MemoryStream();
                outputDocument.Save(msIn);

                outputDocument.Dispose();
                outputDocument = null;
                msOut.Dispose();

                return msIn;

            }
            catch (Exception ex)
            {
                // Only msIn is released on the failure path.
                if (msIn != null)
                    msIn.Dispose();
                throw new Exception("GeneratePDF: " + ex.Message);
            }

        }

        /// <summary>
        /// Redraws one page's signature slots into named layers for the signer whose turn is
        /// OrdenFirma. Only Tipo 0 slots with a non-null OrdenFirma at or below the current one are
        /// drawn. The current signer's empty slot shows the FirmarAqui2.png placeholder, slots with
        /// captured ImagenFirma show it, and the rest stay blank. With OrdenFirma 2, for example,
        /// slots of signer 3 are skipped. Returns true or rethrows with the message only.
        /// </summary>
        public bool GeneraPDFPageParaFirma(PDFPage pdfPage, Pagina Pag, int OrdenFirma)
        {
            MemoryStream msImg = null;
            try
            {
                pdfPage.Canvas.Clear();

                // The placeholder is loaded once per page into a PNG stream and reused for each
                // current-signer slot.
                Image fImage = Image.FromFile(Path.Combine("Images", "FirmarAqui2.png"));
                msImg = new MemoryStream();
                fImage.Save(msImg, System.Drawing.Imaging.ImageFormat.Png);
                fImage.Dispose();

                foreach (FirmaPagina fp in Pag.FirmaPagina)
                {
                    if (fp.Tipo == 0)
                    {
                        if (fp.OrdenFirma <= OrdenFirma && fp.OrdenFirma != null)
                        {

                            Double x, y, width, height;

                            // Stored values are divided by the ratios to get canvas units; for
                            // example X = 410 gives 410 / 2.0487 ≈ 200.1.
                            x = fp.X / PDF.ratioX;
                            y = fp.Y / PDF.ratioY;
                            width = fp.Width / PDF.ratioX;
                            height = fp.Height / PDF.ratioY;

                            // Each slot's OrdenFirma must match a DocumentoFirmantes row; the
                            // first match supplies MetodoFirma and is dereferenced directly.
                            DocumentoFirmantes DocFirm = fp.Pagina.Documento.DocumentoFirmantes.Where(o => o.OrdenFirma == fp.OrdenFirma).FirstOrDefault();
                            // Orientacion rotates the box only for signers whose MetodoFirma is
                            // neither "W" nor "E"; for those two methods the box stays unrotated
                            // at angle 0.
                            if (DocFirm.MetodoFirma != "W" && DocFirm.MetodoFirma != "E")
                            {
                                // For 90° the anchor moves to the bottom edge, and width and
                                // height swap, each scaled by the other axis's ratio. A 100 x 40
                                // box at Y = 200 gives y = 240 / ratioY, width = 40 / ratioY and
                                // height = 100 / ratioX.
                                if (fp.Orientacion == 1)
                                {
                                    // 90
                                    y = (fp.Y + fp.Height) / PDF.ratioY;
                                    width = fp.Height / PDF.ratioY;
                                    height = fp.Width / PDF.ratioX;
                                }

                                // For 270° the anchor moves to the right edge, X + Width, with the
                                // same width and height swap.
                                if (fp.Orientacion == 2)
                                {
                                    //270
                                    x =(fp.X + fp.Width) / PDF.ratioX;
                                    width = fp.Height / PDF.ratioY;
                                    height = fp.Width / PDF.ratioX;
                                }
                            }
                            // Layer names pad FirmaId to six digits, so FirmaId 42 gives
                            // "Firma000042" and each slot owns exactly one layer.
                            String nombreCapa = string.Format("Firma{0}", fp.FirmaId.ToString().PadLeft(6, '0'));
                            PDFLayer pdfLayer = pdfPage.Canvas.Layers.Where(o => o.Name == nombreCapa).FirstOrDefault();
                            // An existing layer with this name is removed and a new one appended
                            // at the top, so repeated calls replace a slot's drawing instead of
                            // stacking copies.
                            if (pdfLayer != null)
                            {
                                pdfPage.Canvas.Layers.Remove(pdfLayer);
                            }
                            pdfLayer = pdfPage.Canvas.Layers.Insert(pdfPage.Canvas.Layers.Count, nombreCapa);
                            // The angle follows the same method rule as the box: Orientacion 1
                            // gives 90, 2 gives 270, and anything else gives 0.
                            double angulo = 0;

                            if (DocFirm.MetodoFirma != "W" && DocFirm.MetodoFirma != "E")
                            {
                                switch (fp.Orientacion)
                                {
                                    case 1:
                                        angulo = 90;
                                        break;
                                    case 2:
                                        angulo = 270;
                                        break;
                                    default:
                                        angulo = 0;
                                        break;
                                }
                            }

                            // The placeholder appears only while the current signer's slot has no
                            // image; once it has one, the else branch draws the captured image.
                            if (fp.OrdenFirma == OrdenFirma && fp.ImagenFirma == null)
                            {
                                pdfLayer.Canvas.DrawImage(msImg, x, y, width, height, angulo);
                            }
                            else
                            {
                                // An empty byte array counts as no image and draws nothing.
                                if (fp.ImagenFirma != null && fp.ImagenFirma.Length > 0)
                                {
                                    using (MemoryStream ms1 = new MemoryStream(fp.ImagenFirma))
                                        pdfLayer.Canvas.DrawImage(ms1, x, y, width, height, angulo);
                                }
                            }
                        }
                    }

                }
                // The placeholder stream is released only on the success path.
                msImg.Dispose();
                return true;

            }
            catch (Exception ex)
            {
                throw new Exception(ex.Message);
            }

        }
        /// <summary>
        /// Builds the final signed PDF from the unsigned stored document. Each Tipo 0 slot with
        /// captured ImagenFirma bytes is drawn directly on its page canvas, using the same scaling
        /// and rotation rules as GeneraPDFPageParaFirma. When the company has a Sello image, each
        /// Tipo 1 slot receives it unrotated. The result goes to InsertDocument with firmado true,
        /// which stores it under the signed name. Returns true or throws prefixed "GeneratePDF: ".
        /// </summary>
        private bool GeneratePDF(SubnotatioDBEntitiesContext ctx, Documento doc)
        {
            try
            {
                MemoryStream msIn = getPDFDocument(ctx, doc, false);

                var outDoc = new PDFDocument(msIn);
                outDoc.SerialNumber = PDFSerial4NET;
                msIn.Close();
                msIn.Dispose();

                foreach (Pagina pag in doc.Pagina.OrderBy(o => o.NumeroPagina))
                {
                    // Same 1-based to 0-based page mapping as the preview; the cast throws when
                    // NumeroPagina is null.
                    var PageIndex = (int)pag.NumeroPagina - 1;
                    foreach (FirmaPagina fp in pag.FirmaPagina)
                    {
                        if (fp.Tipo == 0)
                        {
                            // Slots without captured bytes are skipped entirely, so the
                            // placeholder never reaches the final document.
                            if (fp.ImagenFirma != null && fp.ImagenFirma.Length > 0)
                            {
                                Double x, y, width, height;

                                x = fp.X / PDF.ratioX;
                                y = fp.Y / PDF.ratioY;
                                width = fp.Width / PDF.ratioX;
                                height = fp.Height / PDF.ratioY;

                                // The signer lookup and the "W"/"E" rule match
                                // GeneraPDFPageParaFirma, so preview and final placement agree.
                                DocumentoFirmantes DocFirm = fp.Pagina.Documento.DocumentoFirmantes.Where(o => o.OrdenFirma == fp.OrdenFirma).FirstOrDefault();
                                if (DocFirm.MetodoFirma != "W" && DocFirm.MetodoFirma != "E")
                                {
                                    if (fp.Orientacion == 1)
                                    {
                                        // 90
                                        y = (fp.Y + fp.Height) / PDF.ratioY;
                                        width = fp.Height / PDF.ratioY;
                                        height = fp.Width / PDF.ratioX;
                                    }

                                    if (fp.Orientacion == 2)
                                    {
                                        //270
                                        x =(fp.X + fp.Width) / PDF.ratioX;
                                        width = fp.Height / PDF.ratioY;
                                        height = fp.Width / PDF.ratioX;
                                    }
                                }

                                if (fp.ImagenFirma != null)
                                {
                                    double angulo = 0;

                                    if (DocFirm.MetodoFirma != "W" && DocFirm.MetodoFirma != "E")
                                    {
                                        switch (fp.Orientacion)
                                        {
                                            case 1:
                                                angulo = 90;
                                                break;
                                            case 2:
                                                angulo = 270;
                                                break;
                                            default:
                                                angulo = 0;
                                                break;
                                        }
                                    }



                                    // Signatures are drawn straight onto the page canvas rather
                                    // than into named layers as in the preview.
                                    using (MemoryStream ms1 = new MemoryStream(fp.ImagenFirma))
                                        outDoc.Pages[PageIndex].Canvas.DrawImage(ms1, x, y, width, height, angulo);
                                }
                            }
                        }
                    }

                    // The seal pass runs only when Empresas.Sello holds bytes and reuses
                    // PageIndex, so seals land on the same page as the slots.
                    if (doc.Empresas.Sello != null)
                    {
                        foreach (FirmaPagina fp in pag.FirmaPagina)
                        {
                            // FechaSello is set on each slot visited, whatever its Tipo, so any
                            // page with slots sets it. It is persisted only when the caller saves
                            // the context.
                            doc.FechaSello = DateTime.Now;
                            if (fp.Tipo == 1)
                            {//SELLO
                                Double x, y, width, height;

                                x = fp.X / PDF.ratioX;
                                y = fp.Y / PDF.ratioY;
                                width = fp.Width / PDF.ratioX;
                                height = fp.Height / PDF.ratioY;


                                // Seal boxes use plain ratio scaling with no orientation handling
                                // and no angle argument.
                                using (MemoryStream ms1 = new MemoryStream(doc.Empresas.Sello))
                                    outDoc.Pages[PageIndex].Canvas.DrawImage(ms1, x, y, width, height);


                            }
                        }
                    }
                }

                MemoryStream msOut = new MemoryStream();
                // The document is saved to a new stream before disposal so InsertDocument can
                // reload it from the bytes.
                outDoc.Save(msOut);
                outDoc.Dispose();
                outDoc = null;

                // true marks this as the signed version, which selects the signed name and allows
                // certificate signing in InsertDocument.
                InsertDocument(ctx, doc, msOut, true);
                msOut.Close();
                msOut.Dispose();
                msOut = null;

                return true;

            }
            catch (Exception ex)
            {
                throw new Exception("GeneratePDF: " + ex.Message);
            }
        }

        /// <summary>
        /// Sends one signer the request to sign. CuerpoMail.html from the application base
        /// directory is filled with company, signer name, link, PIN and document type, then sent
        /// from doc.mailSolicitante to firmante.email using the SMTP settings of the first
        /// Configuracion row, and logged. doc.FechaEnvio is set on the passed entity, but no
        /// SaveChanges runs here. Failures are logged through a fresh context and rethrown prefixed
        /// "Enviando correo: ".
        /// </summary>
        public bool SendMail(Documento doc, DocumentoFirmantes firmante, Empresas Empresa)
        {
            try
            {
                using (SubnotatioDBEntitiesContext ctx = new SubnotatioDBEntitiesContext())
                {
                    // Only the first Configuracion row is read; with no row, Config is null and
                    // the first property access throws into the catch.
                    Configuracion Config = ctx.Configuracion.Select(c => c).FirstOrDefault();
                    string startupPath = System.AppDomain.CurrentDomain.BaseDirectory;

                    string filePath = Path.Combine(startupPath, "CuerpoMail.html");

                    using (MailMessage m = new MailMessage(doc.mailSolicitante, firmante.email))
                    using (SmtpClient smtp = new SmtpClient())
                    {
                        smtp.Port = Config.SMTPport;
                        smtp.Host = Config.SMTPserver;

                        m.Subject = doc.Asunto;
                        m.IsBodyHtml = true;
                        m.Body = System.IO.File.ReadAllText(filePath, Encoding.UTF8);

                        // Tokens are literal '&'-delimited markers, and every occurrence is
                        // replaced. Values are HTML-encoded, except the PIN.
                        m.Body = m.Body.Replace("&EMPRESA&", WebUtility.HtmlEncode(Empresa.RazonSocial));
                        m.Body = m.Body.Replace("&NOMBRECOMPLETO&", WebUtility.HtmlEncode(firmante.Nombre));
                        // The link is built in two steps. First, &DOCUMENTO& in the configured URL
                        // becomes the GUID plus "&STATUS=" and the signer's order, e.g.
                        // "<guid>&STATUS=2" for order 2. Then the whole URL is HTML-encoded, so
                        // its '&' characters become "&amp;" in the body.
                        var doc_string = Convert.ToString(doc.GUID) + "&STATUS=" + WebUtility.HtmlEncode(firmante.OrdenFirma.ToString());
                        m.Body = m.Body.Replace("&URLSUBNOTATIO&", WebUtility.HtmlEncode(Config.URLwebSubnotatio.Replace("&DOCUMENTO&", doc_string)));
                        m.Body = m.Body.Replace("&PIN&", firmante.PIN);
                        m.Body = m.Body.Replace("&TIPODOCUMENTO&", WebUtility.HtmlEncode(doc.CategoriaDocumento));


                        // The company footer HTML is inserted unencoded before every "</body>" in
                        // the template.
                        if (Empresa.HtmlPieEmail != null)
                            m.Body = m.Body.Replace("</body>", Empresa.HtmlPieEmail + "</body>");

                        NetworkCredential cred = new NetworkCredential(Config.SMTPuser, Config.SMTPpwd);
                        smtp.Credentials = cred;
                        smtp.Send(m);

                        string r = "Sin Plantilla";
                        if (doc.PlantillaId != null)
                            r = doc.Plantillas.Plantilla;
                        string r1 = "Documento enviado para firma nº: " + doc.DocumentoId + ". Referencia: " + doc.Referencia + ". Plantilla: " + r + ". Empresa: " + doc.Empresas.RazonSocial + ". " + doc.DocumentoFirmantes.Count.ToString() + " Firmantes.";
                        SubnotatioDBEntitiesContext.GrabaLog(ctx, doc.DocumentoId, r1, firmante.Nombre, firmante.EnCalidadDe, "OK");

                        doc.FechaEnvio = DateTime.Now;
                        return true;
                    }
                }

            }
            catch (Exception ex)
            {
                // The error text joins the message and any inner message with " / " and is logged
                // as the status under a fixed action text.
                string mensaje = ex.Message;
                if (ex.InnerException != null) { mensaje = mensaje + " / " + ex.InnerException.Message; }
                // A new context is needed for the log because the one from the try block is
                // already disposed here.
                using (SubnotatioDBEntitiesContext ctx = new SubnotatioDBEntitiesContext())
                {
                    SubnotatioDBEntitiesContext.GrabaLog(ctx, doc.DocumentoId, "Enviando documento para firma", firmante.Nombre, firmante.EnCalidadDe, mensaje);
                }
                throw new Exception("Enviando correo: " + mensaje);
            }

        }


        /// <summary>
        /// Variant of SendMail whose template, CuerpoMailAvisoFirmaTableta.html, carries the fields
        /// of firmante.EmpresaUbicaciones (name, address, town, province, HorarioFirma) and no
        /// link. The document is taken from firmante.Documento. Logging, the unsaved FechaEnvio and
        /// error handling follow SendMail.
        /// </summary>
        public bool SendMailFirmaTableta(DocumentoFirmantes firmante )
        {
            // doc is read before the try so the catch can log against it; firmante.Documento must
            // be loaded.
            Documento doc = firmante.Documento;
            try
            {
                using (SubnotatioDBEntitiesContext ctx = new SubnotatioDBEntitiesContext())
                {
                    Configuracion Config = ctx.Configuracion.Select(c => c).FirstOrDefault();
                    string startupPath = System.AppDomain.CurrentDomain.BaseDirectory;

                    string filePath = Path.Combine(startupPath, "CuerpoMailAvisoFirmaTableta.html");
                    using (MailMessage m = new MailMessage(doc.mailSolicitante, firmante.email))
                    using (SmtpClient smtp = new SmtpClient())
                    {
                        smtp.Port = Config.SMTPport;
                        smtp.Host = Config.SMTPserver;

                        m.Subject = doc.Asunto;
                        m.IsBodyHtml = true;
                        m.Body = System.IO.File.ReadAllText(filePath, Encoding.UTF8);

                        m.Body = m.Body.Replace("&EMPRESA&", WebUtility.HtmlEncode(doc.Empresas.RazonSocial));
                        m.Body = m.Body.Replace("&NOMBRECOMPLETO&", WebUtility.HtmlEncode(firmante.Nombre));
                        m.Body = m.Body.Replace("&TIPODOCUMENTO&", WebUtility.HtmlEncode(doc.CategoriaDocumento));
                        // EmpresaUbicaciones must be set; its fields are used without null checks,
                        // except HorarioFirma.
                        EmpresaUbicaciones ubic = firmante.EmpresaUbicaciones;
                        m.Body = m.Body.Replace("&PIN&", firmante.PIN);
                        m.Body = m.Body.Replace("&UBICACION&", WebUtility.HtmlEncode(ubic.Nombre));
                        m.Body = m.Body.Replace("&DOMICILIO&", WebUtility.HtmlEncode(ubic.Domicilio));
                        m.Body = m.Body.Replace("&POBLACION&", WebUtility.HtmlEncode(ubic.Poblacion));
                        m.Body = m.Body.Replace("&PROVINCIA&", WebUtility.HtmlEncode(ubic.Provincia));
                        // A null HorarioFirma is replaced with an empty string on the entity
                        // itself, so any context tracking it sees the change.
                        if (ubic.HorarioFirma == null) { ubic.HorarioFirma = ""; }
                        m.Body = m.Body.Replace("&HORARIO&", WebUtility.HtmlEncode(ubic.HorarioFirma));

                        if (doc.Empresas.HtmlPieEmail != null)
                            m.Body = m.Body.Replace("</body>", doc.Empresas.HtmlPieEmail + "</body>");

                        NetworkCredential cred = new NetworkCredential(Config.SMTPuser, Config.SMTPpwd);
                        smtp.Credentials = cred;
                        smtp.Send(m);

                        string r = "Sin Plantilla";
                        if (doc.PlantillaId != null)
                            r = doc.Plantillas.Plantilla;
                        string r1 = "Notificación de firma de documento en tableta nº: " + doc.DocumentoId + ". Referencia: " + doc.Referencia + ". Plantilla: " + r + ". Empresa: " + doc.Empresas.RazonSocial + ". " + doc.DocumentoFirmantes.Count.ToString() + " Firmantes.";
                        SubnotatioDBEntitiesContext.GrabaLog(ctx, doc.DocumentoId, r1, firmante.Nombre, firmante.EnCalidadDe, "OK");

                        doc.FechaEnvio = DateTime.Now;
                        return true;
                    }
                }

            }
            catch (Exception ex)
            {
                string mensaje = ex.Message;
                if (ex.InnerException != null) { mensaje = mensaje + " / " + ex.InnerException.Message; }
                using (SubnotatioDBEntitiesContext ctx = new SubnotatioDBEntitiesContext())
                {
                    SubnotatioDBEntitiesContext.GrabaLog(ctx, doc.DocumentoId, "Enviando documento para firma", firmante.Nombre, firmante.EnCalidadDe, mensaje);
                }
                throw new Exception("Enviando correo: " + mensaje);
            }

        }

        /// <summary>
        /// Mails the signed PDF to signers and a notice to the requester, then marks the document
        /// finished. Each signer gets a message with the signed blob as attachment, except "E"
        /// signers whose EmpresaFirmantes.NotificarFirma is not true. The requester then gets a
        /// notice with CC copies, and FechaEnvioFirmado, FechaSello and Situacion "F" are saved
        /// through ctx. Failures are logged and rethrown prefixed "Enviando correo: ", and a full
        /// garbage collection runs on every exit.
        /// </summary>
        public bool SendPdf(SubnotatioDBEntitiesContext ctx, Documento doc )
        {
            try
            {
                doc.FechaFirma = DateTime.Now;
                Configuracion Config = ctx.Configuracion.Select(c => c).FirstOrDefault();
                string startupPath = System.AppDomain.CurrentDomain.BaseDirectory;
                string filePath = Path.Combine(startupPath, "CuerpoMailFirmadoAdjunto.html");

                MailMessage m = new MailMessage();
                // One SmtpClient is reused for all messages and disposed only at the end of the
                // success path.
                SmtpClient smtp = new SmtpClient();

                smtp.Port = Config.SMTPport;
                smtp.DeliveryMethod = SmtpDeliveryMethod.Network;
                smtp.UseDefaultCredentials = false;
                smtp.Host = Config.SMTPserver;

                // seguirEnviando attaches the CcDocumentacionFirmado copies only to the first
                // message actually sent, so those addresses get the signed PDF once rather than
                // once per signer.
                bool seguirEnviando = true;
                foreach (DocumentoFirmantes destinatario in doc.DocumentoFirmantes)
                {
                    bool enviarCorreo = true;
                    if (destinatario.MetodoFirma == "E")
                    {
                        // NotificarFirma is nullable, and null counts as false.
                        if (destinatario.EmpresaFirmantes.NotificarFirma == null || destinatario.EmpresaFirmantes.NotificarFirma == false)
                        {
                            enviarCorreo = false;
                        }
                    }
                    if (enviarCorreo)
                    {
                        // The previous message is disposed before the next is built; on the first
                        // pass this disposes the empty initial MailMessage.
                        m.Dispose();
                        m = new MailMessage(doc.mailSolicitante, destinatario.email);

                        m.Subject = "Firma completada: " + doc.Asunto;
                        if (seguirEnviando)
                        {
                            if (doc.CcDocumentacionFirmado != null && doc.CcDocumentacionFirmado.Trim() != "")
                            {
                                // Entries are split on ';' and kept only when non-blank and
                                // containing '@'; for example "a@x; ;b" adds only "a@x".
                                String[] correoscc = doc.CcDocumentacionFirmado.Split(';');
                                foreach (String item in correoscc)
                                {
                                    if (item.Trim() != "" && item.Contains("@"))
                                    {
                                        m.CC.Add(item);
                                    }
                                }
                            }
                            seguirEnviando = false;
                        }
                        m.Body = System.IO.File.ReadAllText(filePath, Encoding.UTF8);
                        m.IsBodyHtml = true;

                        m.Body = m.Body.Replace("&EMPRESA&", WebUtility.HtmlEncode(doc.Empresas.RazonSocial));
                        m.Body = m.Body.Replace("&NOMBRECOMPLETO&", WebUtility.HtmlEncode(destinatario.Nombre));
                        m.Body = m.Body.Replace("&TIPODOCUMENTO&", WebUtility.HtmlEncode(doc.CategoriaDocumento));
                        m.Body = m.Body.Replace("&REFERENCIA&", WebUtility.HtmlEncode(doc.Referencia));
                        m.Body = m.Body.Replace("&PIN&", destinatario.PIN);
                        if (doc.Empresas.HtmlPieEmail != null)
                            m.Body = m.Body.Replace("</body>", doc.Empresas.HtmlPieEmail + "</body>");

                        // true fetches the signed name, i.e. the blob GeneratePDF stored through
                        // InsertDocument, so this must run after it. A fresh stream is read per
                        // recipient.
                        MemoryStream rdr = getPDFDocument(ctx, doc, true);
                        var attach = new System.Net.Mail.Attachment(rdr, new System.Net.Mime.ContentType(System.Net.Mime.MediaTypeNames.Application.Pdf));
                        attach.Name = doc.CategoriaDocumento + ".pdf";
                        m.Attachments.Add(attach);

                        NetworkCredential cred = new NetworkCredential(Config.SMTPuser, Config.SMTPpwd);
                        smtp.Credentials = cred;
                        smtp.Send(m);
                        // Stream and attachment are released only after Send, since the attachment
                        // reads from the stream while sending.
                        rdr.Close();
                        rdr.Dispose();
                        attach.Dispose();

                        // Each recipient's timestamp is saved right after their send, so if a
                        // later send fails, earlier recipients keep their saved FechaEnvioFirmado.
                        destinatario.FechaEnvioFirmado = DateTime.Now;
                        ctx.SaveChanges();
                    }
                }

                m.Dispose();
                // The notice goes to the requester as both To and CC, plus CcNotificacionFirmado
                // entries filtered as above, and mailGestor when it contains '@'.
                m = new MailMessage(doc.mailSolicitante, doc.mailSolicitante);
                m.IsBodyHtml = true;
                m.Subject = "Notificación de documento firmado: " + doc.Asunto;
                // This template is read with ReadAllText's default encoding detection, not the
                // explicit UTF-8 used for the other templates.
                filePath = Path.Combine(startupPath, "CuerpoMailFirmadoAviso.html");
                // Open the file to read from.
                m.Body = System.IO.File.ReadAllText(filePath);

                m.Body = m.Body.Replace("&EMPRESA&", WebUtility.HtmlEncode(doc.Empresas.RazonSocial));
                m.Body = m.Body.Replace("&REFERENCIA&", WebUtility.HtmlEncode(doc.Referencia));
                m.Body = m.Body.Replace("&TIPODOCUMENTO&", WebUtility.HtmlEncode(doc.CategoriaDocumento));
                if (doc.Empresas.HtmlPieEmail != null)
                    m.Body = m.Body.Replace("</body>", doc.Empresas.HtmlPieEmail + "</body>");

                m.CC.Add(doc.mailSolicitante);
                if (doc.CcNotificacionFirmado != null)
                {
                    String[] correoscc = doc.CcNotificacionFirmado.Split(';');
                    foreach (String item in correoscc)
                    {
                        if (item.Trim() != "" && item.Contains("@"))
                        {
                            m.CC.Add(item);
                        }
                    }
                }

                if (doc.mailGestor != null)
                    if (doc.mailGestor.Contains("@"))
                        m.CC.Add(doc.mailGestor);

                smtp.Send(m);

                string plantilla = "Sin Plantilla";
                if (doc.PlantillaId != null)
                    plantilla = doc.Plantillas.Plantilla;

                string r = "Documento firmado enviado nº: " + doc.DocumentoId + ". Referencia: " + doc.Referencia + ". Plantilla: " + plantilla + ". Empresa: " + doc.Empresas.RazonSocial + ". " + doc.DocumentoFirmantes.Count.ToString() + " Firmantes.";
                SubnotatioDBEntitiesContext.GrabaLog(ctx, doc.DocumentoId, r, "", "", "OK");
                // These fields and Situacion "F" persist only through the following SaveChanges; a
                // failure before it leaves them unsaved, while per-recipient timestamps already
                // saved remain.
                doc.FechaEnvioFirmado = DateTime.Now;
                doc.FechaSello = DateTime.Now;
                doc.Situacion = "F";
                ctx.SaveChanges();

                m.Dispose();
                smtp.Dispose();

                return true;
            }
            catch (Exception ex)
            {
                string plantillaError = "Sin Plantilla";
                if (doc.PlantillaId != null)
                    plantillaError = doc.Plantillas.Plantilla;

                string error = "Error enviando documento firmado:" + ex.Message + " Documento firmado enviado nº: " + doc.DocumentoId + ". Referencia: " + doc.Referencia + ". Plantilla: " + plantillaError + ". Empresa: " + doc.Empresas.RazonSocial + ". " + doc.DocumentoFirmantes.Count.ToString() + " Firmantes.";
                SubnotatioDBEntitiesContext.GrabaLog(ctx, doc.DocumentoId, error, "", "", ex.Message);
                throw new Exception("Enviando correo: " + ex.Message);
            }
            finally
            {
                // GC.Collect runs whether or not the method threw.
                GC.Collect();
            }
        }
        /// <summary>
        /// Encodes the image as JPEG, which is lossy and drops transparency, and returns the
        /// stream's bytes.
        /// </summary>
        public byte[] imageToByteArray(System.Drawing.Image imageIn)
        {
            using (MemoryStream stream = new MemoryStream())
            {
                imageIn.Save(stream, System.Drawing.Imaging.ImageFormat.Jpeg);
                return stream.ToArray();
            }
        }

        /// <summary>
        /// The MemoryStream is not disposed here because GDI+ needs the source stream open for as
        /// long as the Image lives; disposing the Image is left to the caller.
        /// </summary>
        public System.Drawing.Image byteArrayToImage(byte[] byteArrayIn)
        {
            System.IO.MemoryStream ms = new System.IO.MemoryStream(byteArrayIn);
            System.Drawing.Image returnImage = System.Drawing.Image.FromStream(ms);
            return returnImage;
        }

        /// <summary>
        /// Reads one stored PDF through dbo.GetDocumentoPDF, choosing the signed or unsigned name
        /// from PathUtil by firmado, and returns the bytes in a new MemoryStream positioned at 0.
        /// The first column of the first row must hold the bytes; with no row or a non-binary
        /// value, the read or cast throws and is wrapped as "PDF.getPDFDocument: ...".
        /// </summary>
        public MemoryStream getPDFDocument(SubnotatioDBEntitiesContext ctx, Documento doc, Boolean firmado)
        {
            try
            {
                if (doc.PlantillaId != null)
                    PathUtil.getDirectorioPlantilla(doc);

                using (SqlConnection con = new SqlConnection(this.PDFConnectionString))
                {
                    con.Open();
                    string name;
                    if (firmado)
                        name = PathUtil.getNombreDocumentoFdo(doc);
                    else
                        name = PathUtil.getNombreDocumento(doc);

                    // The reader is advanced once, so only the first row counts if the procedure
                    // returns several.
                    SqlCommand command = new SqlCommand("dbo.GetDocumentoPDF", con);
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.AddWithValue("@name", name);
                    SqlDataReader rdr = command.ExecuteReader();
                    rdr.Read();
                    byte[] file = (byte[])rdr[0];
                    rdr.Close();
                    var ms = new MemoryStream(file);
                    con.Close();
                    return ms;
                }
            }
            catch (Win32Exception ex)
            {
                throw new Exception("PDF.getPDFDocument: " + ex.Message);
            }
            catch (Exception ex)
            {
                throw new Exception("PDF.getPDFDocument: " + ex.Message);
            }
        }

        /// <summary>
        /// Same read pattern for a template through dbo.GetPlantillaPDF. The name is built from the
        /// template id, e.g. PlantillaId 7 gives "PltSbt7.pdf", the same name CopiaAFileStream
        /// stores templates under.
        /// </summary>
        public MemoryStream getPDFPlantilla(SubnotatioDBEntitiesContext ctx, Plantillas pla)
        {
            try
            {
                using (SqlConnection con = new SqlConnection(this.PDFConnectionString))
                {
                    con.Open();
                    string pathName = "PltSbt" + pla.PlantillaId.ToString() + ".pdf";
                    SqlCommand command = new SqlCommand("dbo.GetPlantillaPDF", con);
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.AddWithValue("@name", pathName);
                    SqlDataReader rdr = command.ExecuteReader();
                    rdr.Read();
                    byte[] file = (byte[])rdr[0];
                    rdr.Close();
                    con.Close();
                    var ms = new MemoryStream(file);
                    return ms;
                }
            }
            catch (Win32Exception ex)
            {
                throw new Exception("PDF.getPDFPlantilla: " + ex.Message);
            }

            catch (Exception ex)
            {
                throw new Exception("PDF.getPDFPlantilla: " + ex.Message);
            }
        }

        /// <summary>
        /// Deletes any non-template row stored under the document's signed name, using the caller's
        /// already open connection, and returns true; callers need not check for the row first.
        /// Errors carry the step reached in parentheses, e.g. "(3)..." when the delete fails.
        /// </summary>
        public static Boolean BorraSiExiste(SqlConnection con, Documento doc)
        {
            String paso = "1";
            try
            {

                string name = PathUtil.getNombreDocumentoFdo(doc);
                paso = "2";
                // if already exists this file in the database delete it
                string query = "Select count(*) from DocumentosPDF where name=@name and is_template=0";
                var cmd = new SqlCommand(query, con);
                // A null name is sent as an empty string because AddWithValue with null leaves the
                // parameter unsent and the command fails.
                cmd.Parameters.AddWithValue("@name", name ?? "");
                var count = (int)cmd.ExecuteScalar();

                if (count > 0)
                {
                    paso = "3";
                    query = "Delete DocumentosPDF where name=@name and is_template=0";
                    cmd = new SqlCommand(query, con);
                    cmd.Parameters.AddWithValue("@name", name ?? "");
                    cmd.ExecuteNonQuery();
                }

                return true;
            }
            catch (Exception ex)
            {
                throw new Exception("(" + paso + ")" + ex.Message);
            }
        }


        /// <summary>
        /// Stores a generated PDF as the document's blob. Any old signed row is removed, and the
        /// PDF is reloaded and optionally given a certificate signature field on its first page. It
        /// is then protected with 128-bit encryption and restricted permissions, and passed as
        /// bytes to dbo.DocumentosPDFAdd under the signed or unsigned name. A template-directory
        /// row is created first when missing. paso records the last step reached, e.g.
        /// "PDF.InsertDocument (3): ..." for a PDF without pages.
        /// </summary>
        private bool InsertDocument(SubnotatioDBEntitiesContext ctx, Documento doc, MemoryStream ms, Boolean firmado)
        {
            string paso = "1";
            try
            {
                SqlConnection con = new SqlConnection(PDFConnectionString);
                con.Open();
                paso = "2";
                // BorraSiExiste always targets the signed name, whatever firmado is.
                BorraSiExiste(con, doc);

                con.Close();
                con.Dispose();
                paso = "3";

                var outDoc = new PDFDocument(ms);
                outDoc.SerialNumber = this.PDFSerial4NET;
                // The signature field goes on the first page; a PDF with no pages fails here at
                // step 3.
                PDFPage sigpage = outDoc.Pages[0];

                Configuracion Config = ctx.Configuracion.Select(c => c).FirstOrDefault();
                // Certificate signing applies only to the signed version and only when the
                // company's FirmarDocumentos is true. A missing or nonexistent certificate path
                // then throws instead of storing an unsigned file.
                if (firmado && doc.Empresas.FirmarDocumentos == true)
                {
                    if (doc.Empresas.PathCertifcadoX509 != null && System.IO.File.Exists(doc.Empresas.PathCertifcadoX509))
                    {
                        PDFSignatureField pdfSignatureField = new PDFSignatureField("Signature");
                        pdfSignatureField.Signature = new O2S.Components.PDF4NET.Security.PDFDigitalSignature();
                        // The certificate file is opened with a password obtained by decrypting
                        // Empresas.PrivateKey through Crypto.DecryptStringAES.
                        pdfSignatureField.Signature.Certificate = new System.Security.Cryptography.X509Certificates.X509Certificate2(doc.Empresas.PathCertifcadoX509, Crypto.DecryptStringAES(doc.Empresas.PrivateKey, "CRYPTO_KEY_PLACEHOLDER"));
                        pdfSignatureField.Signature.Location = doc.Empresas.PoblacionFirma;
                        pdfSignatureField.Signature.Reason = "Firma de documento";
                        // Location and ContactInfo come from the company record; Reason is a fixed
                        // text.
                        pdfSignatureField.Signature.ContactInfo = doc.Empresas.emailContacto;

                        sigpage.Fields.Add(pdfSignatureField);
                        pdfSignatureField.Dispose();
                    }
                    else
                        throw new Exception("No se encuentra el certificado digital indicado en la empresa para firmar los documentos.");
                }

                // Set the document security options.
                paso = "4";
                outDoc.SecurityManager = new PDFSecurityManager();
                outDoc.SecurityManager.KeySize = EncryptionKeySize.Key128Bit;
                //Allow printing of the document
                outDoc.SecurityManager.AllowPrint = true;
                //No printing of the document on high quality
                outDoc.SecurityManager.FullQualityPrint = false;
                //Disallow document modification
                outDoc.SecurityManager.AllowModifyDocument = false;
                //Disallow content extraction
                outDoc.SecurityManager.AllowExtractContent = false;
                //Disallow comments and form filing
                outDoc.SecurityManager.AllowInteractiveEdit = false;
                //do not allow filling form fields
                outDoc.SecurityManager.AllowFormsFill = false;
                //allow text extraction for accessibility
                outDoc.SecurityManager.AllowAccessibilityExtractContent = true;
                //do not allow assembly of document
                outDoc.SecurityManager.AllowAssembleDocument = false;
                paso = "5";
                ms = new MemoryStream();
                outDoc.Save(ms);
                outDoc.Dispose();
                outDoc = null;
                // ToArray copies the whole buffer regardless of the stream's position.
                byte[] file = ms.ToArray();
                using (SqlConnection con1 = new SqlConnection(PDFConnectionString))
                {
                    con1.Open();
                    paso = "6";
                    // The template directory name from PathUtil serves as both the directory row's
                    // name and the template_name of the stored blob.
                    string plantilla = PathUtil.getDirectorioPlantilla(doc);
                    string sQuery = "SELECT name FROM DocumentosPDF where name=@name and is_template=1";
                    SqlCommand command = new SqlCommand(sQuery, con1);
                    command.Parameters.AddWithValue("@name", plantilla ?? "");
                    SqlDataReader rdr = command.ExecuteReader();
                    rdr.Read();
                    // HasRows is tested after Read; when no directory row exists, one is inserted
                    // with is_template 1.
                    if (!rdr.HasRows)
                    {
                        // The reader must be closed before another command runs on this
                        // connection.
                        rdr.Close();
                        con1.Close();
                        con1.Open();
                        paso = "7";
                        sQuery = "INSERT INTO DocumentosPDF(name,is_template,template_name) VALUES (@name,1,@template_name)";
                        command = new SqlCommand(sQuery, con1);
                        command.Parameters.AddWithValue("@name", PathUtil.getDirectorioPlantilla(doc) ?? "");
                        command.Parameters.AddWithValue("@template_name", plantilla ?? "");
                        command.ExecuteNonQuery();
                    }
                    rdr.Close();
                    con1.Close();
                    con1.Open();
                    string name;
                    if (firmado)
                        name = PathUtil.getNombreDocumentoFdo(doc);
                    else
                        name = PathUtil.getNombreDocumento(doc);

                    paso = "8";
                    sQuery = "dbo.DocumentosPDFAdd";
                    command = new SqlCommand(sQuery, con1);
                    command.CommandType = CommandType.StoredProcedure;
                    // Parameters are typed explicitly here: name and template as VarChar and the
                    // PDF bytes as VarBinary.
                    command.Parameters.Add("@name", SqlDbType.VarChar).Value = name;
                    command.Parameters.Add("@template_name", SqlDbType.VarChar).Value = plantilla;
                    command.Parameters.Add("@file_stream", SqlDbType.VarBinary).Value = file;
                    command.ExecuteScalar();
                    con1.Close();
                    return true;
                }
            }
            catch (Exception ex)
            {
                throw new Exception("PDF.InsertDocument (" + paso + "): " + ex.Message);
            }
        }

        /// <summary>
        /// Stores the PDF in ms through dbo.DocumentosPDFAdd, either as a template named
        /// "PltSbt{PlantillaId}.pdf" under the template's directory, or as a document's unsigned
        /// file under the document's directory. The directory row is inserted first when missing,
        /// without a template_name. Pla is required when EsPlantilla is true, and doc otherwise.
        /// Returns true or throws with the message prefixed.
        /// </summary>
        public bool CopiaAFileStream(SubnotatioDBEntitiesContext ctx, Documento doc, MemoryStream ms, Boolean EsPlantilla = false, Plantillas Pla = null)
        {
            try
            {
                var contenido = ms.ToArray();
                using (SqlConnection con = new SqlConnection(PDFConnectionString))
                {
                    con.Open();
                    string pathnombre;
                    if (EsPlantilla)
                        pathnombre = PathUtil.getDirectorioPlantilla(Pla);
                    else
                        pathnombre = PathUtil.getDirectorioPlantilla(doc);

                    string sQuery = "SELECT name FROM DocumentosPDF where name=@name and is_template=1";
                    SqlCommand command = new SqlCommand(sQuery, con);
                    command.Parameters.AddWithValue("@name", pathnombre ?? "");
                    SqlDataReader rdr = command.ExecuteReader();
                    rdr.Read();
                    if (!rdr.HasRows)
                    {
                        rdr.Close();
                        con.Close();
                        con.Open();
                        // si no existe esta ruta en la BD no se puede usar como plantilla de ninguna otra forma es como template , cada documento que se liquide existe su propio path
                        sQuery = "INSERT INTO DocumentosPDF(name,is_template) VALUES (@name,1)";
                        command = new SqlCommand(sQuery, con);
                        command.Parameters.AddWithValue("@name", pathnombre ?? "");
                        command.ExecuteNonQuery();
                    }
                    rdr.Close();
                    con.Close();
                    con.Open();
                    string name;

                    if (EsPlantilla)
                        name = String.Format("PltSbt{0}.pdf", Pla.PlantillaId.ToString());
                    else
                        name = PathUtil.getNombreDocumento(doc);

                    sQuery = "dbo.DocumentosPDFAdd";
                    command = new SqlCommand(sQuery, con);
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.Add("@name", SqlDbType.VarChar).Value = name;
                    command.Parameters.Add("@file_stream", SqlDbType.VarBinary).Value = ms.ToArray();
                    // template_name goes through AddWithValue, so a null directory name leaves the
                    // parameter unsent.
                    command.Parameters.AddWithValue("@template_name", pathnombre);
                    command.ExecuteScalar();
                    con.Close();
                    return true;
                }
            }
            catch (Exception ex)
            {
                throw new Exception("PDF.InsertDocument: " + ex.Message);
            }
        }

    }

}
