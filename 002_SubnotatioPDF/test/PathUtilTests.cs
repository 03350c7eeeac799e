/*
 * Checks the template folder, file names and full paths that PathUtil builds for documents with
 * and without a template and for templates, with separate names for original and signed documents.
 */
using SubnotatioModel;
using SubnotatioPDF;
using Xunit;

public class PathUtilTests
{
    [Fact]
    public void NamesAndPathsOfDocumentsAndTemplates()
    {
        var sin = new Documento { DocumentoId = 1234 };
        var con = new Documento { DocumentoId = 123456789, PlantillaId = 42 };
        var pla = new Plantillas { PlantillaId = 42 };
        Assert.Equal("_Sin Plantilla", PathUtil.getDirectorioPlantilla(sin));
        // Template ids are padded to six digits and document ids to eight, and a nine-digit id
        // such as 123456789 is kept whole.
        Assert.Equal("Pantilla000042", PathUtil.getDirectorioPlantilla(con));
        Assert.Equal(PathUtil.getDirectorioPlantilla(con), PathUtil.getDirectorioPlantilla(pla));
        Assert.Equal("PltSbt000042.pdf", PathUtil.getNombrePlantilla(pla));
        Assert.Equal("DocOri00001234.pdf", PathUtil.getNombreDocumento(sin));
        Assert.Equal("DocFdo00001234.pdf", PathUtil.getNombreDocumentoFdo(sin));
        Assert.Equal("DocOri123456789.pdf", PathUtil.getNombreDocumento(con));
        Assert.Equal("/pdf/_Sin Plantilla/DocOri00001234.pdf", PathUtil.getPathDocumento("/pdf", sin));
        Assert.Equal("/pdf/Pantilla000042/DocFdo123456789.pdf", PathUtil.getPathDocumentoFirmado("/pdf", con));
        Assert.Equal("/pdf/Pantilla000042/PltSbt000042.pdf", PathUtil.getPathPlantilla("/pdf", pla));
    }
}
