/*
 * Builds folder names, PDF file names and full paths under a given root for templates and
 * documents. Template folders and files use the template id padded to six digits, and documents
 * use their id padded to eight. A document is stored in its template's folder, or in "_Sin
 * Plantilla" when it has no template. For example, template 42 gives folder "Pantilla000042", and
 * document 1234 gives "DocOri00001234.pdf".
 */
namespace SubnotatioPDF
{
using System.IO;
using System.Windows;
using SubnotatioModel;

#region PathUtil

public class PathUtil
{
    public static string getDirectorioPlantilla(Documento doc)
    {
        // PadLeft never truncates, so ids longer than the padding width appear in full.
        if (doc.PlantillaId != null)
            return string.Format("Pantilla{0}", doc.PlantillaId.ToString().PadLeft(6, '0'));
        else
            return "_Sin Plantilla";
    }

    public static string getDirectorioPlantilla(Plantillas pla)
    {
        return string.Format("Pantilla{0}", pla.PlantillaId.ToString().PadLeft(6, '0'));
    }

    public static string getNombrePlantilla(Plantillas pla)
    {
        return string.Format("PltSbt{0}.pdf", pla.PlantillaId.ToString().PadLeft(6, '0'));
    }

    public static string getNombreDocumento(Documento doc)
    {
        return string.Format("DocOri{0}.pdf", doc.DocumentoId.ToString().PadLeft(8, '0'));
    }

    /// <summary>
    /// The document's companion file shares its folder and padded id but uses the DocFdo prefix.
    /// </summary>
    public static string getNombreDocumentoFdo(Documento doc)
    {
        return string.Format("DocFdo{0}.pdf", doc.DocumentoId.ToString().PadLeft(8, '0'));
    }

    public static string getPathDocumento(string pathSubnotatio, Documento doc)
    {
        // Path.Combine joins the root, the template folder and the file name with the platform's
        // directory separator.
        return System.IO.Path.Combine(pathSubnotatio, getDirectorioPlantilla(doc), getNombreDocumento(doc));
    }

    public static string getPathDocumentoFirmado(string pathSubnotatio, Documento doc)
    {
        return System.IO.Path.Combine(pathSubnotatio, getDirectorioPlantilla(doc), getNombreDocumentoFdo(doc));
    }

    public static string getPathPlantilla(string pathSubnotatio, Plantillas pla)
    {
        return System.IO.Path.Combine(pathSubnotatio, getDirectorioPlantilla(pla), getNombrePlantilla(pla));
    }

}

#endregion
}
