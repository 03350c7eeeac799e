' Builds a new PDF from chosen pages of several source PDFs, either interactively or from
' command-line switches. Source documents are kept in lstPdfOrigen in display order, and each one
' carries page entries whose Seleccionado flag decides whether that page is included. AddFile
' loads documents and binds them to the explorer views, CargarDetalle shows the focused document's
' pages, and the up and down buttons swap neighbours in both the grid and the list. Solvavo walks
' the list in order and copies each checked page into the output. In no-UI mode, Load parses the
' arguments and merges, and Activated then closes the form.
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraBars.Helpers
Imports DevExpress.Skins
Imports DevExpress.XtraGrid.Views.WinExplorer
Imports DevExpress.XtraSplashScreen
Imports SubnotatioPDF

Imports O2S.Components.PDF4NET

Public Class frmSolvavo
    ''' <summary>
    ''' Source documents in display order. Methods index this list by WinExplorerView2's focused row
    ''' handle, so its positions must match the grid rows.
    ''' </summary>
    Private lstPdfOrigen As New List(Of PDFOrigen)
    Private lstImgOrigen As New List(Of System.Drawing.Image)
    Private filename1 As String
    Private filename2 As String

    ''' <summary>
    ''' Set only by /noui. It silences the completion message and lets Load and Activated merge and
    ''' close without user input.
    ''' </summary>
    Private noUI As Boolean = False

    ''' <summary>
    ''' Filled from command-line switches, and empty means the switch was absent. inputName may hold
    ''' several paths separated by semicolons, and ExtractName holds a comma list of 1-based page
    ''' numbers.
    ''' </summary>
    Private inputName As String = ""
    Private inputDirectoryName As String = ""
    Private outputName As String = ""
    Private ExtractName As String = ""


    ''' <summary>
    ''' The shared constructor runs once, before the first instance, so skins are registered and
    ''' form skinning is enabled before any form is built.
    ''' </summary>
    Shared Sub New()
        DevExpress.UserSkins.BonusSkins.Register()
        SkinManager.EnableFormSkins()

    End Sub

    Private ReadOnly Property Documento() As PDFOrigen
        Get
            Return ListapdfBindingSource.Current
        End Get
    End Property


    ''' <summary>
    ''' For each source, ipagin advances for every entry in PaginasImg, checked or not, so entry k
    ''' maps to page k of the opened file. For example, flags True, False, True copy pages 0 and 2
    ''' in that order. Documents are appended in list order.
    ''' </summary>
    Public Sub Solvavo(ByVal Fichero As String)

        ' paso holds the source path being read, so the error message names the file that failed.
        ' It stays "Inicio" if the failure comes before the first source.
        Dim paso As String = "Inicio"
        ' Every document opened here, the output first, is disposed in Finally.
        Dim lstPdfAbiertos As New List(Of PDFDocument)
        Try
            ' Create a new PDF file.
            Dim pdfDocumentOut As New PDFDocument()
            lstPdfAbiertos.Add(pdfDocumentOut)
            Dim pdfDocument1 As PDFDocument = Nothing
            pdfDocumentOut.SerialNumber = My.Settings.SerialPDF4Net
            For Each doc As PDFOrigen In lstPdfOrigen
                paso = doc.PathPdf
                pdfDocument1 = New PDFDocument(doc.PathPdf)
                lstPdfAbiertos.Add(pdfDocument1)

                Dim ipagin As Integer = 0
                For Each pgi As PdfOrigenPagina In doc.PaginasImg
                    If pgi.Seleccionado Then
                        ' Pages are taken from a source that is still open, which is why disposal
                        ' waits for Finally, after Save.
                        pdfDocumentOut.Pages.Add(pdfDocument1.Pages(ipagin))
                    End If
                    ipagin += 1
                Next
            Next
            ' The output is saved only after every source has been read.
            pdfDocumentOut.Save(Fichero)


            ' In no-UI mode success is silent, but the Catch below still shows a message box on
            ' error.
            If Not noUI Then
                MessageBox.Show("Se ha generado el fichero " &
                                Fichero & " con las páginas seleccionadas " &
                                "de los distintos documentos.", "Fin", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show("Fundiendo: " & paso & "_" & ex.Message)
        Finally
            For Each pdfAbierto As PDFDocument In lstPdfAbiertos
                pdfAbierto.Dispose()
            Next
        End Try

    End Sub

    ''' <summary>
    ''' Opens a multi-select dialog that starts in the /inputdirectory folder when one was given.
    ''' Cancel returns before the wait form is shown.
    ''' </summary>
    Private Sub cmdNuevo_ItemClick(sender As Object, e As ItemClickEventArgs) Handles cmdNuevo.ItemClick
        Try

            Dim nombres() As String


            Using dialogo As New OpenFileDialog
                With dialogo
                    .CheckFileExists = True
                    .CheckPathExists = True
                    .Multiselect = True
                    If inputDirectoryName <> "" Then
                        .InitialDirectory = inputDirectoryName
                    End If

                    .Filter = "Fichero PDF|*.pdf"
                    If .ShowDialog = DialogResult.Cancel Then
                        Return
                    End If

                    nombres = .FileNames
                End With
            End Using

            ' The wait form stays up while files load and is closed on both the normal and the
            ' error path. Because AddFile rethrows, one failing file stops the rest of the
            ' selection.
            SplashScreenManager.ShowForm(GetType(WaitForm1), True, True)

            For Each nombre As String In nombres
                AddFile(nombre)
            Next
            SplashScreenManager.CloseForm(False)


        Catch ex As Exception
            SplashScreenManager.CloseForm(False)
            MessageBox.Show("Nuevo: " & ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Orden is one more than the highest existing value, so it keeps rising after removals. For
    ''' example, with Orden 0 and 2 left, the new document gets 3. The document goes into both
    ''' lstPdfOrigen and the binding source, keeping the two aligned.
    ''' </summary>
    Public Sub AddFile(ByVal Fichero As String)
        Try

            Dim DocImg As PDFOrigen

            Dim iOrden As Integer

            If lstPdfOrigen.Count = 0 Then
                iOrden = 0
            Else
                iOrden = lstPdfOrigen.Max(Function(o) o.Orden) + 1
            End If

            DocImg = New PDFOrigen(Fichero)
            DocImg.Orden = iOrden
            lstPdfOrigen.Add(DocImg)

            ' Add returns the new item's index, which is used to focus that row.
            Dim iFila As Integer = PDFOrigenBindingSource.Add(DocImg)
            WinExplorerView1.RefreshData()

            ' Focus goes to row 1 first and then to the new row, with messages pumped in between.
            ' This way the final assignment normally raises FocusedRowChanged, and CargarDetalle
            ' loads the new document's pages.
            WinExplorerView2.FocusedRowHandle = 1
            Application.DoEvents()
            WinExplorerView2.FocusedRowHandle = iFila
            Application.DoEvents()
            Application.DoEvents()

            ' Every page of the newly focused document starts checked.
            SelectUnselect(True)
        Catch ex As Exception
            ' The error is shown here and rethrown with the same message, so callers stop their
            ' loops.
            MessageBox.Show(Fichero & ": " & ex.Message)
            Throw New Exception(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Removes the grid row and the list entry at the same index, which relies on the list matching
    ''' grid order.
    ''' </summary>
    Private Sub cmdBorrar_ItemClick(sender As Object, e As ItemClickEventArgs) Handles cmdBorrar.ItemClick


        If MessageBox.Show("¿Quitar de la lista?", "Quitar", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
            Return
        End If

        Try
            Dim Fila As Integer = WinExplorerView2.FocusedRowHandle
            WinExplorerView2.DeleteRow(Fila)

            lstPdfOrigen.RemoveAt(Fila)
            ' Refreshes button states and the page grid for whichever row is now focused.
            CargarDetalle()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Borrando")
        End Try

    End Sub

    ''' <summary>
    ''' When /output was given, the user is only asked to confirm. Otherwise a save dialog chooses
    ''' the file, and Cancel ends without merging.
    ''' </summary>
    Private Sub cmdFundir_ItemClick(sender As Object, e As ItemClickEventArgs) Handles cmdFundir.ItemClick
        Try
            Dim NombreFichero As String = ""

            If outputName <> "" Then
                NombreFichero = outputName
                If MessageBox.Show("Conforme con generar ",
                                   "¿Generar?",
                                   MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                    Return
                End If

            Else

                Using dialogo As New SaveFileDialog
                    With dialogo
                        .Title = "Indique el nombre del fichero PDF a generar."
                        .Filter = "Ficheros PDF|*.pdf"
                        .AddExtension = True
                        .CheckPathExists = True
                        .DefaultExt = ".pdf"
                        If .ShowDialog = DialogResult.Cancel Then
                            Return
                        End If
                        NombreFichero = .FileName
                    End With
                End Using
            End If

            Solvavo(NombreFichero)

        Catch ex As Exception
            MessageBox.Show("Fundir: " & ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' In no-UI mode, once Load has merged, activation closes the form so the process ends
    ''' unattended.
    ''' </summary>
    Private Sub frmSolvavo_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        If (lstPdfOrigen.Count > 1 Or ExtractName <> "") And noUI Then
            Me.Close()
        End If
    End Sub
    Private Sub form_load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Try


            WinExplorerView2.ColumnSet.GroupColumn.SortOrder = DevExpress.Data.ColumnSortOrder.Ascending
            lblVersion.Caption = String.Format("Subnotatio Solvavo PDF V-{0} Copyright (c) Peldalin - 2015, 2016", My.Application.Info.Version.ToString)

            ' Arguments, and the files they name, are loaded before deciding whether to merge
            ' without UI.
            ParseCommandLineArgs()

            ' The same condition as in frmSolvavo_Activated: at least two inputs, or an extract
            ' request.
            If noUI And (lstPdfOrigen.Count > 1 Or ExtractName <> "") Then
                Solvavo(outputName)

            End If

        Catch ex As Exception
            MessageBox.Show("Load: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Switches are matched case-insensitively on a lowercased copy, but each value is cut from the
    ''' original argument, so its case is kept. For example, "/OUTPUT=Res.pdf" gives "Res.pdf". A
    ''' repeated switch keeps the last value, and unknown arguments are ignored.
    ''' </summary>
    Private Sub ParseCommandLineArgs()

        Try

            Dim iArg As String
            Dim inputNameArg As String = "/input="
            Dim inputDirectoryNameArg As String = "/inputdirectory="
            Dim outputNameArg As String = "/output="
            Dim noUIArg As String = "/noui"
            Dim ExtractNameArg As String = "/extract="


            For Each i As String In My.Application.CommandLineArgs

                iArg = i.ToLower()
                If iArg.StartsWith(inputNameArg) Then
                    inputName = i.Remove(0, inputNameArg.Length)
                End If
                If iArg.StartsWith(inputDirectoryNameArg) Then
                    inputDirectoryName = i.Remove(0, inputDirectoryNameArg.Length)
                End If
                If iArg.StartsWith(outputNameArg) Then
                    outputName = i.Remove(0, outputNameArg.Length)
                End If
                If iArg.StartsWith(ExtractNameArg) Then
                    ExtractName = i.Remove(0, ExtractNameArg.Length)
                End If


                ' Matched as a prefix, so any argument starting with /noui sets the flag.
                If iArg.StartsWith(noUIArg) Then
                    noUI = True
                End If

            Next
            If inputName <> "" Then
                ' Each semicolon-separated part is loaded through AddFile, which also checks all
                ' of its pages.
                Dim nombres() As String = Split(inputName, ";", , CompareMethod.Binary)


                For Each nombre As String In nombres
                    AddFile(nombre)
                Next
            End If


            ' Extraction applies only to the first document. The 1-based numbers become 0-based
            ' indexes, so "1,3" checks entries 0 and 2. Non-numeric text fails in CInt and an
            ' out-of-range number fails on the index; both are handled in the Catch below.
            If (ExtractName <> "") Then
                Dim ElDoc As PDFOrigen = lstPdfOrigen(0)
                ' AddFile may have checked every page already, so all are cleared first.
                For Each pgi As PdfOrigenPagina In lstPdfOrigen.SelectMany(Function(d) d.PaginasImg)
                    pgi.Seleccionado = False
                Next
                Dim lstPagi() As String = ExtractName.Split(","c)
                Dim ipagi As Integer
                For Each paginaS As String In lstPagi
                    ipagi = CInt(paginaS) - 1
                    ElDoc.PaginasImg(ipagi).Seleccionado = True
                Next

                ' Returning skips the select-all loop, so only the listed pages stay checked.
                Return
            End If

            ' Without /extract, every page of every document is checked, so a no-UI merge joins
            ' whole documents.
            For iDoc As Integer = 0 To lstPdfOrigen.Count - 1
                For Each pgi As PdfOrigenPagina In lstPdfOrigen(iDoc).PaginasImg
                    pgi.Seleccionado = True
                Next
            Next

        Catch ex As Exception

            MessageBox.Show("Argumentos: " & ex.Message)
            ' The error is shown and rethrown with a prefix, and form_load catches it and shows a
            ' second message.
            Throw New Exception("ParseCommandLine: " & ex.Message)
        End Try
    End Sub

    Private Sub WinExplorerView2_FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs) Handles WinExplorerView2.FocusedRowChanged
        CargarDetalle()
    End Sub

    ''' <summary>
    ''' Delete is enabled only with a focused row, and merge only with at least two documents. The
    ''' page grid is bound to the focused document's PaginasImg, so its checkboxes edit the
    ''' Seleccionado flags that Solvavo reads.
    ''' </summary>
    Sub CargarDetalle()
        Try
            Dim iFila As Integer = WinExplorerView2.FocusedRowHandle
            cmdBorrar.Enabled = iFila >= 0
            cmdFundir.Enabled = lstPdfOrigen.Count >= 2

            HabilitarSubirBajar()

            If iFila < 0 Then Return

            Dim numpag As Integer = lstPdfOrigen(iFila).NumeroPaginas

            GridControl2.DataSource = lstPdfOrigen(iFila).PaginasImg
            cmdMarcarTodo.Enabled = numpag > 0
            cmdDesmarcarTodo.Enabled = numpag > 0

            lblStatus.Caption = lstPdfOrigen(iFila).PathPdf
            ' Plural suffix: 1 gives "1 página", while 0 or 3 gives "páginas".
            lblPages.Caption = String.Format("{0} página{1}",
                                             lstPdfOrigen(iFila).NumeroPaginas,
                                             IIf(numpag <> 1, "s", ""))

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Cargando páginas del PDF seleccionado")
        End Try

    End Sub

    ''' <summary>
    ''' Down needs a row below and Up a row above. With no focused row the handle is negative, so Up
    ''' is disabled.
    ''' </summary>
    Sub HabilitarSubirBajar()
        btnBajar.Enabled = WinExplorerView2.FocusedRowHandle < WinExplorerView2.DataRowCount - 1
        btnSubir.Enabled = WinExplorerView2.FocusedRowHandle > 0

    End Sub

    ''' <summary>
    ''' Track bar values 0 to 7 map to WinExplorerView1 styles from Default up to ExtraLarge; any
    ''' other value leaves the style unchanged.
    ''' </summary>
    Sub Zoom(sender As Object, e As EventArgs) Handles RepositoryItemZoomTrackBar1.EditValueChanged
        Dim editor As BaseEdit = DirectCast(sender, BaseEdit)
        Select Case CInt(editor.EditValue)
            Case 0
                WinExplorerView1.OptionsView.Style = WinExplorerViewStyle.Default
            Case 1
                WinExplorerView1.OptionsView.Style = WinExplorerViewStyle.Content
            Case 2
                WinExplorerView1.OptionsView.Style = WinExplorerViewStyle.List
            Case 3
                WinExplorerView1.OptionsView.Style = WinExplorerViewStyle.Tiles
            Case 4
                WinExplorerView1.OptionsView.Style = WinExplorerViewStyle.Small
            Case 5
                WinExplorerView1.OptionsView.Style = WinExplorerViewStyle.Medium
            Case 6
                WinExplorerView1.OptionsView.Style = WinExplorerViewStyle.Large
            Case 7
                WinExplorerView1.OptionsView.Style = WinExplorerViewStyle.ExtraLarge
        End Select
        Application.DoEvents()
    End Sub

    Private Sub cmdMarcarTodo_ItemClick(sender As Object, e As ItemClickEventArgs) Handles cmdMarcarTodo.ItemClick
        SelectUnselect(True)
    End Sub

    ''' <summary>
    ''' Sets the flag on every page of the focused document and does nothing when no row is focused.
    ''' RefreshData redraws the view so the checkboxes match.
    ''' </summary>
    Sub SelectUnselect(ByVal Seleccionar As Boolean)
        Try
            If WinExplorerView2.FocusedRowHandle < 0 Then Return

            Dim docActivo As PDFOrigen
            docActivo = lstPdfOrigen(WinExplorerView2.FocusedRowHandle)

            Dim I As Integer
            For I = 0 To docActivo.PaginasImg.Count - 1
                docActivo.PaginasImg(I).Seleccionado = Seleccionar
            Next
            WinExplorerView1.RefreshData()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "*")
        End Try
    End Sub

    Private Sub cmdDesmarcarTodo_ItemClick(sender As Object, e As ItemClickEventArgs) Handles cmdDesmarcarTodo.ItemClick
        SelectUnselect(False)
    End Sub

    ''' <summary>
    ''' Relies on the button being enabled only when the focused row is above zero, so that idx - 1
    ''' exists.
    ''' </summary>
    Private Sub btnSubir_Click(sender As Object, e As EventArgs) Handles btnSubir.Click
        Try

            Dim RowCurrent As PDFOrigen = WinExplorerView2.GetRow(WinExplorerView2.FocusedRowHandle)
            Dim RowAbove As PDFOrigen = WinExplorerView2.GetRow(WinExplorerView2.FocusedRowHandle - 1)


            ' The Orden values of the two adjacent rows are swapped, and for example 0 and 1
            ' become 1 and 0. The list entries are then swapped too, so lstPdfOrigen stays in
            ' display order for Solvavo and for the index lookups.
            Dim iOrdenAux As Integer = RowCurrent.Orden


            Dim idx As Integer = WinExplorerView2.FocusedRowHandle
            Dim docaux As PDFOrigen
            ' Orden is written through grid cells so the view registers the change on the bound
            ' objects.
            WinExplorerView2.SetRowCellValue(idx, colOrden, RowAbove.Orden)
            WinExplorerView2.SetRowCellValue(idx - 1, colOrden, iOrdenAux)

            docaux = lstPdfOrigen(idx - 1)
            lstPdfOrigen(idx - 1) = lstPdfOrigen(idx)
            lstPdfOrigen(idx) = docaux

            WinExplorerView2.RefreshData()

            HabilitarSubirBajar()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Subir")
        End Try

    End Sub


    ''' <summary>
    ''' Mirrors btnSubir using the row below. For example, Orden 2 and 3 become 3 and 2, and the
    ''' list entries are swapped too, keeping indexes aligned with the grid.
    ''' </summary>
    Private Sub btnBajar_Click(sender As Object, e As EventArgs) Handles btnBajar.Click
        Try
            Dim RowCurrent As PDFOrigen = WinExplorerView2.GetRow(WinExplorerView2.FocusedRowHandle)
            Dim RowBelow As PDFOrigen = WinExplorerView2.GetRow(WinExplorerView2.FocusedRowHandle + 1)

            Dim iOrdenAux As Integer = RowCurrent.Orden

            Dim idx As Integer = WinExplorerView2.FocusedRowHandle
            Dim docaux As PDFOrigen
            WinExplorerView2.SetRowCellValue(idx, colOrden, RowBelow.Orden)
            WinExplorerView2.SetRowCellValue(idx + 1, colOrden, iOrdenAux)

            docaux = lstPdfOrigen(idx + 1)
            lstPdfOrigen(idx + 1) = lstPdfOrigen(idx)
            lstPdfOrigen(idx) = docaux

            WinExplorerView2.RefreshData()

            HabilitarSubirBajar()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Bajar")
        End Try
    End Sub


End Class
