''' <summary>
''' Data for one loaded PDF page: selection flag, text, description and images. ListaPagPdf lists
''' such pages.
''' </summary>
Public Class PdfOrigenPagina
    Public Property Id As Integer
    Public Property Seleccionado As Boolean
    Public Property Descripcion As String
    Public Property Texto As String
    Public Property LargeImage As Image
    Public Property SmallImage As Image
End Class
Public Class ListaPagPdf
    Inherits List(Of PdfOrigenPagina)
End Class
