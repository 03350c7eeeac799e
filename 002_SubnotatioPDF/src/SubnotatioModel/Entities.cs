/*
 * Entity classes of the signing database: a company, its documents with pages, signers and page
 * boxes, the mail settings and a log. A Documento owns its Pagina and DocumentoFirmantes rows, and
 * each Pagina owns its FirmaPagina boxes. A signer may point at a company location and a company
 * signer row. The document's OrdenFirma says whose turn it is, each box's OrdenFirma ties it to
 * the signer of that order, and a box's ImagenFirma holds the captured signature once given.
 */
namespace SubnotatioModel
{
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;

#region Entities

public class Empresas
{
    [Key]
    public int EmpresaId { get; set; }
    public string RazonSocial { get; set; }
    public string emailContacto { get; set; }
    public string HtmlPieEmail { get; set; }
    public byte[] Sello { get; set; }
    /// <summary>
    /// Nullable; the example sets it from whether the certificate file exists.
    /// </summary>
    public bool? FirmarDocumentos { get; set; }
    public string PathCertifcadoX509 { get; set; }
    /// <summary>The password of the certificate file, encrypted as Crypto.DecryptStringAES reads it.</summary>
    public string PrivateKey { get; set; }
    public string PoblacionFirma { get; set; }
}

public class EmpresaUbicaciones
{
    public int Id { get; set; }
    public string Nombre { get; set; }
    public string Domicilio { get; set; }
    public string Poblacion { get; set; }
    public string Provincia { get; set; }
    public string HorarioFirma { get; set; }
}

public class EmpresaFirmantes
{
    public int Id { get; set; }
    public bool? NotificarFirma { get; set; }
}

public class Plantillas
{
    [Key]
    public int PlantillaId { get; set; }
    public string Plantilla { get; set; }
}

public class Documento
{
    public int DocumentoId { get; set; }
    public Guid GUID { get; set; }
    public int EmpresaId { get; set; }
    public virtual Empresas Empresas { get; set; }
    public int? PlantillaId { get; set; }
    public virtual Plantillas Plantillas { get; set; }
    public string Referencia { get; set; }
    public string Asunto { get; set; }
    public string CategoriaDocumento { get; set; }
    public string mailSolicitante { get; set; }
    public string mailGestor { get; set; }
    public string CcDocumentacionFirmado { get; set; }
    public string CcNotificacionFirmado { get; set; }
    /// <summary>The signing order whose turn it is.</summary>
    public int OrdenFirma { get; set; }
    /// <summary>
    /// P when created; the tests expect F once the signed copy has been mailed.
    /// </summary>
    public string Situacion { get; set; }
    public DateTime? FechaEnvio { get; set; }
    /// <summary>
    /// Set by Finalizar, while FechaEnvioFirmado is set when the signed copy is mailed.
    /// </summary>
    public DateTime? FechaFirma { get; set; }
    public DateTime? FechaEnvioFirmado { get; set; }
    public DateTime? FechaSello { get; set; }
    /// <summary>
    /// Created empty so pages and signers can be added to a new entity without a null check.
    /// </summary>
    public virtual ICollection<Pagina> Pagina { get; set; } = new List<Pagina>();
    public virtual ICollection<DocumentoFirmantes> DocumentoFirmantes { get; set; } = new List<DocumentoFirmantes>();
}

public class DocumentoFirmantes
{
    public int Id { get; set; }
    public int DocumentoId { get; set; }
    public virtual Documento Documento { get; set; }
    public int OrdenFirma { get; set; }
    /// <summary>"W", "E" or another method; boxes of W and E signers are never turned.</summary>
    public string MetodoFirma { get; set; }
    public string Nombre { get; set; }
    public string EnCalidadDe { get; set; }
    public string email { get; set; }
    /// <summary>
    /// Sent in the invitation mails.
    /// </summary>
    public string PIN { get; set; }
    /// <summary>
    /// Set only for the signers who were mailed the signed copy.
    /// </summary>
    public DateTime? FechaEnvioFirmado { get; set; }
    public int? EmpresaUbicacionesId { get; set; }
    public virtual EmpresaUbicaciones EmpresaUbicaciones { get; set; }
    public int? EmpresaFirmantesId { get; set; }
    public virtual EmpresaFirmantes EmpresaFirmantes { get; set; }
}

public class Pagina
{
    public int PaginaId { get; set; }
    public int DocumentoId { get; set; }
    public virtual Documento Documento { get; set; }
    /// <summary>Counted from 1.</summary>
    public int? NumeroPagina { get; set; }
    /// <summary>
    /// The page picture's bytes; ImagenConFirmas is the same picture with the signature boxes drawn
    /// in.
    /// </summary>
    public byte[] Imagen { get; set; }
    public byte[] ImagenConFirmas { get; set; }
    public int? ImagenConFirmasWidth { get; set; }
    public int? ImagenConFirmasHeight { get; set; }
    public virtual ICollection<FirmaPagina> FirmaPagina { get; set; } = new List<FirmaPagina>();
}

/// <summary>A box on a page, in the pixels of the page's picture: Tipo 0 a signature, Tipo 1 the seal.</summary>
public class FirmaPagina
{
    [Key]
    public int FirmaId { get; set; }
    public int PaginaId { get; set; }
    public virtual Pagina Pagina { get; set; }
    public int Tipo { get; set; }
    /// <summary>
    /// Null for the seal box; a box with no order is never drawn on the page picture.
    /// </summary>
    public int? OrdenFirma { get; set; }
    public int X { get; set; }
    public int Y { get; set; }
    public int Width { get; set; }
    public int Height { get; set; }
    /// <summary>0 upright, 1 turned 90 degrees, 2 turned 270 degrees.</summary>
    public int Orientacion { get; set; }
    /// <summary>
    /// Null until the signer signs; an empty array counts as no registered signature when the page
    /// is drawn.
    /// </summary>
    public byte[] ImagenFirma { get; set; }
}

public class Configuracion
{
    public int Id { get; set; }
    public string SMTPserver { get; set; }
    /// <summary>
    /// The tests point it at port 1 to make a send fail.
    /// </summary>
    public int SMTPport { get; set; }
    public string SMTPuser { get; set; }
    public string SMTPpwd { get; set; }
    /// <summary>The signing page's address; &amp;DOCUMENTO&amp; stands for the document.</summary>
    public string URLwebSubnotatio { get; set; }
}

public class Log
{
    public int Id { get; set; }
    public int DocumentoId { get; set; }
    public DateTime Fecha { get; set; }
    public string Texto { get; set; }
    public string Nombre { get; set; }
    public string EnCalidadDe { get; set; }
    /// <summary>
    /// OK for a successful send; a failed send logs another result.
    /// </summary>
    public string Resultado { get; set; }
}

#endregion
}
