''' <summary>
''' Loads a PDF's pages as images through SubnotatioPDF.PDF, which is configured from application
''' settings, and wraps each image in a PdfOrigenPagina. The read-only properties derive the file
''' name, page count, first-page image and all-selected state from that page list and
''' PaginasSeleccionadas. Any failure while loading is rethrown with a "FicheroPDF: " prefix.
''' </summary>
Public Class PDFOrigen
    Public Property Orden As Integer
    Public Property PathPdf As String
    Public ReadOnly Property NombrePdf As String
        Get
            If PathPdf Is Nothing Then
                Return ""
            End If
            Return IO.Path.GetFileName(PathPdf)
        End Get
    End Property
    Public Property PaginasImg As List(Of PdfOrigenPagina)
    Public ReadOnly Property NumeroPaginas As Integer
        Get
            Return PaginasImg.Count
        End Get
    End Property
    Public ReadOnly Property PrimeraPagina As Image
        Get
            If PaginasImg Is Nothing Then
                Return Nothing
            End If
            Return PaginasImg(0).LargeImage
        End Get
    End Property
    Public ReadOnly Property SeleccionadoTodo As Boolean
        Get
            ' With 4 pages, this is true only when PaginasSeleccionadas holds 4 entries.
            Return PaginasSeleccionadas.Count = NumeroPaginas
        End Get
    End Property
    Public Property PaginaViisible As Integer
    Public Property PaginasSeleccionadas As New List(Of Integer)

    Public Sub New(FicheroPDF As String)
        Try
            PathPdf = FicheroPDF
            Dim lPDF As New SubnotatioPDF.PDF(My.Settings.SerialPDF4Net, My.Settings.SerialPDF4WIN, My.Settings.SubnotatioPath)
            Dim lImgs As List(Of Image) = lPDF.getPagesAsImages(FicheroPDF)
            PaginasImg = New List(Of PdfOrigenPagina)
            Dim lPag As Integer = 1
            For Each img As Image In lImgs
                Dim pdfPag As New PdfOrigenPagina
                pdfPag.Descripcion = PathPdf
                ' Texto holds the 1-based page number, so the third image gets "3".
                pdfPag.Texto = lPag.ToString
                pdfPag.LargeImage = img
                ' Both sizes point to the same Image instance.
                pdfPag.SmallImage = img
                pdfPag.Seleccionado = False
                PaginasImg.Add(pdfPag)
                lPag += 1
            Next
            lPDF = Nothing
        Catch ex As Exception
            ' Only the caught exception's message is kept, and its inner exception, if any,
            ' becomes the new inner exception.
            If ex.InnerException IsNot Nothing Then
                Throw New Exception("FicheroPDF: " & ex.Message, ex.InnerException)
            Else
                Throw New Exception("FicheroPDF: " & ex.Message)
            End If
        End Try
    End Sub
End Class
