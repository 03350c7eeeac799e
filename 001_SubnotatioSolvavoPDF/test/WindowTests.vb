''' <summary>
''' Checks frmSolvavo's window and command line through the Ui helpers. Each test opens the form
''' with chosen arguments, adds the test PDFs, and compares the internal document list with the rows
''' the left list shows. Toolbar clicks go through Click. Message boxes are answered from the
''' Answers queue, or with OK when it is empty, and their texts are collected in Messages. Merged
''' output is checked by joining the text of its pages, so "A1|C1" means page 1 of a.pdf, then page
''' 1 of c.pdf.
''' </summary>
Public Class WindowTests
    ''' <summary>
    ''' By the later assertions, a.pdf has one page, b.pdf two and c.pdf three.
    ''' </summary>
    Private Shared ReadOnly A As String = Data("a.pdf"), B As String = Data("b.pdf"), C As String = Data("c.pdf")

    <Fact>
    Public Sub StartShowsTheVersionInTheStatusBar()
        Using form = Open()
            Assert.True(form.Visible)
            ' The version in the caption must have four numeric parts.
            Assert.Matches("^Subnotatio Solvavo PDF V-\d+\.\d+\.\d+\.\d+ Copyright \(c\) Peldalin - 2015, 2016$", form.lblVersion.Caption)
        End Using
    End Sub

    <Fact>
    Public Sub AddFileListsTheDocumentWithAllItsPagesChecked()
        Using form = Open()
            form.AddFile(B)
            form.AddFile(A)
            Assert.Equal(Documents(form), Listed(form))
            Assert.Equal({"b.pdf", "a.pdf"}, Documents(form).Select(Function(d) d.NombrePdf))
            Assert.Equal({"1", "2"}, Documents(form)(0).PaginasImg.Select(Function(p) p.Texto))
            Assert.All(Documents(form).SelectMany(Function(d) d.PaginasImg), Sub(p) Assert.True(p.Seleccionado))
            ' A file that is empty but ends in .pdf makes AddFile throw, after one message box
            ' that begins with its path and ": ". The list keeps its two documents.
            Dim notPdf As String = TempPdf()
            IO.File.WriteAllText(notPdf, "")
            Assert.ThrowsAny(Of Exception)(Sub() form.AddFile(notPdf))
            Assert.StartsWith(notPdf & ": ", Messages.Single())
            Assert.Equal(2, Listed(form).Count)
        End Using
    End Sub

    <Fact>
    Public Sub ADocumentShowsItsPagesCountAndButtons()
        Using form = Open()
            form.AddFile(A)
            ' Merging is disabled while only one document is listed.
            Assert.False(form.cmdFundir.Enabled)
            form.AddFile(B)
            form.WinExplorerView2.FocusedRowHandle = 0
            Assert.Same(Documents(form)(0).PaginasImg, form.GridControl2.DataSource)
            Assert.Equal({A, "1 página"}, {form.lblStatus.Caption, form.lblPages.Caption})
            ' Row 0 is the top, so only move-up is disabled. The order is remove, merge, up, down,
            ' mark all.
            Assert.Equal({True, True, False, True, True}, {form.cmdBorrar.Enabled, form.cmdFundir.Enabled, form.btnSubir.Enabled, form.btnBajar.Enabled, form.cmdMarcarTodo.Enabled})
            form.WinExplorerView2.FocusedRowHandle = 1
            Assert.Same(Documents(form)(1).PaginasImg, form.GridControl2.DataSource)
            Assert.Equal({B, "2 páginas"}, {form.lblStatus.Caption, form.lblPages.Caption})
            ' The last row can move up but not down.
            Assert.Equal({True, False}, {form.btnSubir.Enabled, form.btnBajar.Enabled})
            ' Emptying the page list and reloading the detail gives the plural "0 páginas" and
            ' disables mark all.
            Documents(form)(1).PaginasImg.Clear()
            form.CargarDetalle()
            Assert.Equal({"0 páginas", "False"}, {form.lblPages.Caption, form.cmdMarcarTodo.Enabled.ToString()})
        End Using
    End Sub

    <Fact>
    Public Sub PageCheckBoxesAndMarkAllSetTheActiveDocumentsPages()
        Using form = Open()
            form.AddFile(A)
            form.AddFile(C)
            ' AddFile leaves the last added document active, so the second check box is page 2 of
            ' c.pdf. Unchecking it clears that page's Seleccionado.
            Descendants(form.GridControl2).OfType(Of CheckBox)().ElementAt(1).Checked = False
            Assert.Equal({True, False, True}, Documents(form)(1).PaginasImg.Select(Function(p) p.Seleccionado))
            Click(form, "cmdDesmarcarTodo")
            Assert.All(Documents(form)(1).PaginasImg, Sub(p) Assert.False(p.Seleccionado))
            Assert.All(Descendants(form.GridControl2).OfType(Of CheckBox)(), Sub(box) Assert.False(box.Checked))
            ' Unmarking touches only the active document; a.pdf's page stays checked.
            Assert.True(Documents(form)(0).PaginasImg.Single().Seleccionado)
            Click(form, "cmdMarcarTodo")
            Assert.All(Documents(form)(1).PaginasImg, Sub(p) Assert.True(p.Seleccionado))
        End Using
    End Sub

    <Fact>
    Public Sub RemoveAsksAndTakesTheFocusedDocumentOut()
        Using form = Open()
            form.AddFile(A)
            form.AddFile(B)
            form.AddFile(C)
            form.WinExplorerView2.FocusedRowHandle = 1
            ' Answering No to the question keeps all three documents.
            Answers.Enqueue(DialogResult.No)
            Click(form, "cmdBorrar")
            Assert.Equal("¿Quitar de la lista?", Messages.Single())
            Assert.Equal(3, Documents(form).Count)
            Answers.Enqueue(DialogResult.Yes)
            Click(form, "cmdBorrar")
            Assert.Equal({A, C}, Documents(form).Select(Function(d) d.PathPdf))
            Assert.Equal(Documents(form), Listed(form))
            ' After the middle document is removed, the focus and status move to c.pdf.
            Assert.Equal(C, form.lblStatus.Caption)
            ' A new file goes after the highest order left: 0 and 2 give 3.
            form.AddFile(B)
            Assert.Equal({0, 2, 3}, Documents(form).Select(Function(d) d.Orden))
            Assert.Equal(Documents(form), Listed(form))
        End Using
    End Sub

    <Fact>
    Public Sub MoveUpAndDownSwapNeighboursInTheListAndTheMerge()
        Using form = Open()
            form.AddFile(A)
            form.AddFile(B)
            form.AddFile(C)
            ' c.pdf is focused after being added, so moving it up swaps it with b.pdf, and the
            ' focus follows it to row 1.
            form.btnSubir.PerformClick()
            Assert.Equal({A, C, B}, Documents(form).Select(Function(d) d.PathPdf))
            Assert.Equal(Documents(form), Listed(form))
            Assert.Equal(1, form.WinExplorerView2.FocusedRowHandle)
            form.btnSubir.PerformClick()
            Assert.Equal({C, A, B}, Documents(form).Select(Function(d) d.PathPdf))
            Assert.False(form.btnSubir.Enabled)
            form.btnBajar.PerformClick()
            Assert.Equal({A, C, B}, Documents(form).Select(Function(d) d.PathPdf))
            Assert.Equal(Documents(form), Listed(form))
            Dim out As String = TempPdf()
            form.Solvavo(out)
            ' The merge follows the list order and writes each document's pages in page order.
            Assert.Equal("A1|C1|C2|C3|B1|B2", Pages(out))
        End Using
    End Sub

    <Fact>
    Public Sub ZoomTrackBarChangesThePagesView()
        Using form = Open()
            Dim track As TrackBar = Descendants(form).OfType(Of TrackBar)().Single()
            Dim styles As New List(Of String)
            For position As Integer = 0 To 7
                track.Value = position
                styles.Add(form.WinExplorerView1.OptionsView.Style.ToString())
            Next
            ' Trackbar positions 0 to 7 select these view styles in this order.
            Assert.Equal({"Default", "Content", "List", "Tiles", "Small", "Medium", "Large", "ExtraLarge"}, styles)
        End Using
    End Sub

    <Fact>
    Public Sub MergeWritesTheCheckedPagesOfEveryDocument()
        Using form = Open()
            form.AddFile(C)
            form.AddFile(A)
            ' Page 2 of c.pdf is unchecked, so it is left out of the merge.
            Documents(form)(0).PaginasImg(1).Seleccionado = False
            Dim out As String = TempPdf()
            form.Solvavo(out)
            Assert.Equal("C1|C3|A1", Pages(out))
            ' After merging, a message box names the output file.
            Assert.StartsWith("Se ha generado el fichero " & out & " ", Messages.Single())
        End Using
    End Sub

    <Fact>
    Public Sub MergeToTheOutputArgumentAsksFirst()
        Dim out As String = TempPdf()
        ' With /output given, the merge button asks before writing; answering No writes no file.
        Using form = Open("/output=" & out)
            form.AddFile(A)
            form.AddFile(B)
            Answers.Enqueue(DialogResult.No)
            Click(form, "cmdFundir")
            Assert.False(IO.File.Exists(out))
            Answers.Enqueue(DialogResult.Yes)
            Click(form, "cmdFundir")
            Assert.Equal("A1|B1|B2", Pages(out))
            ' The first message shown is the confirmation question.
            Assert.Equal("Conforme con generar ", Messages(0))
        End Using
    End Sub

    <Fact>
    Public Sub UnattendedMergeWritesEveryPageAndCloses()
        Dim out As String = TempPdf()
        ' /noui merges every page of the inputs separated by ";" and exits without any
        ' interaction.
        RunExe("/input=" & A & ";" & B, "/output=" & out, "/noui")
        Assert.Equal("A1|B1|B2", Pages(out))
    End Sub

    <Fact>
    Public Sub UnattendedExtractWritesTheListedPages()
        Dim out As String = TempPdf()
        ' /extract takes the listed page numbers, here pages 1 and 3 of c.pdf.
        RunExe("/input=" & C, "/extract=1,3", "/output=" & out, "/noui")
        Assert.Equal("C1|C3", Pages(out))
    End Sub

    <Fact>
    Public Sub ExtractTakesPagesOfTheFirstDocumentOnlyAndRefusesOthersThanNumbers()
        Dim out As String = TempPdf()
        ' With /noui the form closes by itself, so Pump waits until it is hidden. Only page 2 of
        ' the first input, c.pdf, is written.
        Using form = Open("/input=" & C & ";" & B, "/extract=2", "/output=" & out, "/noui")
            Pump(untilClosed:=form)
        End Using
        Assert.Equal("C2", Pages(out))
        ' A non-numeric item in /extract makes the form report a message starting "Argumentos: ".
        Using form = Open("/input=" & C, "/extract=1,x")
            Assert.StartsWith("Argumentos: ", Messages(0))
        End Using
    End Sub

    <Fact>
    Public Sub StartingWithInputListsEveryDocumentChecked()
        ' /input lists the documents in the given order with every page checked.
        Using form = Open("/input=" & A & ";" & B)
            Assert.Equal({A, B}, Documents(form).Select(Function(d) d.PathPdf))
            Assert.Equal(Documents(form), Listed(form))
            Assert.All(Documents(form).SelectMany(Function(d) d.PaginasImg), Sub(p) Assert.True(p.Seleccionado))
        End Using
    End Sub
End Class
