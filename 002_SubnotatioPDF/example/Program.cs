// Example caller of the SubnotatioPDF library: it takes one PDF from upload to its signed copy.
// It sets up a company, a document with its pages and signature boxes and two signers, then calls
// the library's jobs one after another and writes what they give into the output folder.
// Usage: SubnotatioEjemplo.exe document.pdf [output folder]
using System;
using System.Configuration;
using System.Data.SqlClient;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using SubnotatioModel;
using SubnotatioPDF;

namespace SubnotatioEjemplo
{
    public static class Program
    {
        public static void Main(string[] args)
        {
            // Both paths are made absolute here, before the working folder changes below;
            // otherwise a relative argument would resolve against the program's folder. The first
            // argument is required.
            string pdfPath = Path.GetFullPath(args[0]);
            // With no second argument, output goes to a folder named salida under the folder the
            // program was started from.
            string salida = Path.GetFullPath(args.Length > 1 ? args[1] : "salida");
            // This path is resolved before the folder change, like the two above. Whether the file
            // exists decides FirmarDocumentos below.
            string certificado = Path.GetFullPath(ConfigurationManager.AppSettings["Certificado"]);
            Directory.CreateDirectory(salida);
            // The signing view reads Images/FirmarAqui2.png from the working folder.
            Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory);

            string conexionPdf = ConfigurationManager.ConnectionStrings["SubnotatioPDF"].ConnectionString;
            // The store's connection string is kept in conexionPdf because the same store is
            // opened directly at the end to delete the signed copy.
            var pdf = new PDF(ConfigurationManager.AppSettings["SerialPDF4Net"], ConfigurationManager.AppSettings["SerialPDF4Win"], conexionPdf);

            // Kept outside the first context so the second one can find the document again after
            // Finalizar, which gets only this id.
            int documentoId;
            using (var ctx = new SubnotatioDBEntitiesContext())
            {
                // The settings row is added only when the table is empty, so stored settings are
                // kept. int.Parse throws if SMTPport is missing or not a number.
                if (!ctx.Configuracion.Any())
                {
                    ctx.Configuracion.Add(new Configuracion
                    {
                        SMTPserver = ConfigurationManager.AppSettings["SMTPserver"],
                        SMTPport = int.Parse(ConfigurationManager.AppSettings["SMTPport"]),
                        URLwebSubnotatio = ConfigurationManager.AppSettings["URLwebSubnotatio"]
                    });
                }
                // The seal is a ring drawn by Dibujo. The certificate password is stored encrypted
                // with Cifrar, so Crypto.DecryptStringAES can turn it back with the same secret.
                var empresa = new Empresas
                {
                    RazonSocial = "Ejemplo Servicios, S.L.",
                    emailContacto = "firmas@ejemplo.test",
                    HtmlPieEmail = "<p>Ejemplo Servicios, S.L. - Calle Mayor 1, Madrid</p>",
                    Sello = Dibujo(Color.DarkRed, true),
                    FirmarDocumentos = File.Exists(certificado),
                    PathCertifcadoX509 = certificado,
                    PrivateKey = Cifrar(ConfigurationManager.AppSettings["ClaveCertificado"], "CRYPTO_KEY_PLACEHOLDER"),
                    PoblacionFirma = "Madrid"
                };
                var plantilla = new Plantillas { Plantilla = "Contrato de servicios" };
                // OrdenFirma 1 makes the first signer's turn current. The reference ends in the
                // creation time as 14 digits, yyyyMMddHHmmss.
                var doc = new Documento
                {
                    GUID = Guid.NewGuid(),
                    Empresas = empresa,
                    Plantillas = plantilla,
                    Referencia = "CS-" + DateTime.Now.ToString("yyyyMMddHHmmss"),
                    Asunto = "Contrato de servicios para su firma",
                    CategoriaDocumento = "Contrato",
                    mailSolicitante = "gestion@ejemplo.test",
                    mailGestor = "gestor@ejemplo.test",
                    CcDocumentacionFirmado = "archivo@ejemplo.test",
                    CcNotificacionFirmado = "direccion@ejemplo.test",
                    OrdenFirma = 1,
                    Situacion = "P"
                };

                // L1, L12: the pages as pictures, stored as JPEG bytes.
                var imagenes = pdf.getPagesAsImages(pdfPath);
                // Picture indexes start at 0 and page numbers at 1, so the first picture becomes
                // NumeroPagina 1.
                for (int i = 0; i < imagenes.Count; i++)
                    doc.Pagina.Add(new Pagina { NumeroPagina = i + 1, Imagen = pdf.imageToByteArray(imagenes[i]) });
                // Every box goes on the last page; Last throws when the PDF gave no page pictures.
                Pagina ultima = doc.Pagina.Last();
                // Boxes are in the picture's pixels. The two signature boxes (Tipo 0) span x 100
                // to 350 and 450 to 700, both at y 800 to 900, one per signing order. The seal box
                // (Tipo 1) has no order.
                ultima.FirmaPagina.Add(new FirmaPagina { Tipo = 0, OrdenFirma = 1, X = 100, Y = 800, Width = 250, Height = 100 });
                ultima.FirmaPagina.Add(new FirmaPagina { Tipo = 0, OrdenFirma = 2, X = 450, Y = 800, Width = 250, Height = 100 });
                ultima.FirmaPagina.Add(new FirmaPagina { Tipo = 1, X = 300, Y = 950, Width = 150, Height = 120 });

                // The W signer is invited by SendMail with the PIN. The T signer below is invited
                // by SendMailFirmaTableta, which gives the location and hours for signing.
                var cliente = new DocumentoFirmantes { OrdenFirma = 1, MetodoFirma = "W", Nombre = "Ana García", EnCalidadDe = "Cliente", email = "ana@ejemplo.test", PIN = "4821" };
                var gerente = new DocumentoFirmantes
                {
                    OrdenFirma = 2, MetodoFirma = "T", Nombre = "Luis Pérez", EnCalidadDe = "Gerente", email = "luis@ejemplo.test", PIN = "7305",
                    EmpresaUbicaciones = new EmpresaUbicaciones { Nombre = "Oficina central", Domicilio = "Calle Mayor 1", Poblacion = "Madrid", Provincia = "Madrid", HorarioFirma = "Lunes a viernes, de 9:00 a 14:00" },
                    EmpresaFirmantes = new EmpresaFirmantes { NotificarFirma = true }
                };
                doc.DocumentoFirmantes.Add(cliente);
                doc.DocumentoFirmantes.Add(gerente);
                ctx.Documento.Add(doc);
                // Saving gives the document and its pages their database ids, which documentoId
                // and ultima.PaginaId need below.
                ctx.SaveChanges();
                documentoId = doc.DocumentoId;
                Console.WriteLine("Documento {0}: {1} página(s) de {2}", doc.DocumentoId, imagenes.Count, pdfPath);

                // L4, L5: the document and its template in the PDF store, and back.
                using (var original = new MemoryStream(File.ReadAllBytes(pdfPath)))
                {
                    // The stream is stored first as the document and then, with true and the
                    // template, as the template's copy.
                    pdf.CopiaAFileStream(ctx, doc, original);
                    pdf.CopiaAFileStream(ctx, doc, original, true, plantilla);
                }
                // Guardar disposes the stream it is given.
                Guardar(salida, "plantilla.pdf", pdf.getPDFPlantilla(ctx, plantilla));

                // L2: the last page's picture with the first signer's box.
                pdf.Actualizar(ultima.PaginaId, "Images", doc.OrdenFirma);
                // Actualizar gets only the page id, not this context, so the tracked page is
                // reloaded to see the picture it stored. With turn 1, box 1 shows the sign-here
                // picture, and box 2, a later order, is left out.
                ctx.Entry(ultima).Reload();
                File.WriteAllBytes(Path.Combine(salida, "pagina_con_firmas.jpg"), ultima.ImagenConFirmas);

                // L3: the signing view for the first signer.
                Guardar(salida, "para_firma.pdf", pdf.GeneratePDFParaFirma(ctx, doc));

                // L7, L8: the invitations.
                pdf.SendMail(doc, cliente, empresa);
                pdf.SendMailFirmaTableta(gerente);
                // Saves any changes the mail calls made to the tracked entities.
                ctx.SaveChanges();
                Console.WriteLine("Correos de firma enviados a {0} y {1}", cliente.email, gerente.email);

                // The signers sign: their captured signatures are stored in the boxes.
                foreach (FirmaPagina fp in ultima.FirmaPagina.Where(f => f.Tipo == 0))
                    fp.ImagenFirma = Dibujo(Color.Navy, false);
                // Both signature boxes now hold a picture, and the turn moves to the second
                // signer. The save is needed because Finalizar reads the document from the
                // database by id.
                doc.OrdenFirma = 2;
                ctx.SaveChanges();
            }

            // L10, L9: the signed copy, stored and mailed.
            pdf.Finalizar(documentoId);
            // A new context reads the document as Finalizar left it, with its signing date and
            // situation.
            using (var ctx = new SubnotatioDBEntitiesContext())
            {
                Documento doc = ctx.Documento.Find(documentoId);
                // true asks for the signed copy that Finalizar stored.
                Guardar(salida, "firmado.pdf", pdf.getPDFDocument(ctx, doc, true));
                Console.WriteLine("Documento {0} firmado ({1}), situación {2}", doc.DocumentoId, doc.FechaFirma, doc.Situacion);

                // L6: the signed copy is dropped from the store; the unsigned one stays.
                using (var con = new SqlConnection(conexionPdf))
                {
                    con.Open();
                    // BorraSiExiste takes an open connection to the PDF store. Afterwards,
                    // getPDFDocument with false still finds the unsigned document.
                    PDF.BorraSiExiste(con, doc);
                }
                Console.WriteLine("Copia firmada retirada del almacén; sin firmar: {0} bytes", pdf.getPDFDocument(ctx, doc, false).Length);
            }
            Console.WriteLine("Ficheros en {0}", salida);
        }

        /// <summary>
        /// The caller's stream is disposed here in every case; ToArray takes the whole stream
        /// whatever its position.
        /// </summary>
        private static void Guardar(string carpeta, string nombre, MemoryStream contenido)
        {
            using (contenido)
                File.WriteAllBytes(Path.Combine(carpeta, nombre), contenido.ToArray());
            Console.WriteLine("  {0}", nombre);
        }

        /// <summary>A PNG picture: a seal (a ring) or a handwritten-like stroke.</summary>
        private static byte[] Dibujo(Color color, bool sello)
        {
            // Draws on a 300 by 120 bitmap whose undrawn pixels stay transparent in the PNG. The
            // seal is a circle 110 pixels across near the middle; the stroke is a curve from (10,
            // 90) to (290, 30).
            using (var bmp = new Bitmap(300, 120))
            using (Graphics g = Graphics.FromImage(bmp))
            using (var pen = new Pen(color, 6))
            using (var ms = new MemoryStream())
            {
                if (sello)
                    g.DrawEllipse(pen, 90, 5, 110, 110);
                else
                    g.DrawBezier(pen, 10, 90, 80, -20, 160, 160, 290, 30);
                bmp.Save(ms, ImageFormat.Png);
                return ms.ToArray();
            }
        }

        /// <summary>Encrypts as Crypto.DecryptStringAES reads: Base64 of IV and AES-CBC under SHA-256(secret).</summary>
        public static string Cifrar(string texto, string secreto)
        {
            // The key is the 32-byte SHA-256 hash of the secret, giving AES-256, and the IV is the
            // random one Aes.Create made. The 16 IV bytes go first because DecryptStringAES reads
            // them from there. Example: a 10-byte text pads to one 16-byte block, which makes 32
            // bytes with the IV and 44 Base64 characters.
            using (Aes aes = Aes.Create())
            using (SHA256 sha = SHA256.Create())
            {
                aes.Key = sha.ComputeHash(Encoding.UTF8.GetBytes(secreto));
                byte[] datos = Encoding.UTF8.GetBytes(texto);
                using (ICryptoTransform cifrador = aes.CreateEncryptor())
                    return Convert.ToBase64String(aes.IV.Concat(cifrador.TransformFinalBlock(datos, 0, datos.Length)).ToArray());
            }
        }
    }
}
