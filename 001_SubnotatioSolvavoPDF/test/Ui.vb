Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives frmSolvavo as the program joins it, on the display that DISPLAY names (setup.sh starts
''' Xvfb with openbox on the display of .run/display): its command line, the message boxes it shows (read and answered)
''' and the bar items it clicks.
''' </summary>
Public Module Ui
    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly Answers As New Queue(Of DialogResult)
    Private WithEvents Answerer As New Timer With {.Interval = 100}
    Private Const Hidden As BindingFlags = BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public

    Public Function Data(name As String) As String
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until IO.Directory.Exists(IO.Path.Combine(dir, "testdata"))
            dir = IO.Path.GetDirectoryName(dir.TrimEnd("/"c))
        Loop
        Return IO.Path.Combine(dir, "testdata", name)
    End Function

    Public Function TempPdf() As String
        Return IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".pdf")
    End Function

    ''' <summary>Opens the main window as My.Application does, with these command line arguments.</summary>
    Public Function Open(ParamArray args() As String) As frmSolvavo
        Dim app As Object = GetType(frmSolvavo).Assembly.GetType("SubnotatioSolvavoPDF.My.MyProject").GetProperty("Application", Hidden).GetValue(Nothing)
        GetType(ApplicationServices.ConsoleApplicationBase).GetProperty("InternalCommandLine", Hidden).SetValue(app, Array.AsReadOnly(args))
        Messages.Clear()
        Answers.Clear()
        Answerer.Start()
        Dim form As New frmSolvavo
        form.Show()
        Pump()
        Return form
    End Function

    ''' <summary>Lets the window handle its events; until it closes when asked to wait for that.</summary>
    Public Sub Pump(Optional untilClosed As Form = Nothing)
        Dim limit As Date = Now.AddSeconds(60)
        Dim i As Integer = 0
        Do While If(untilClosed Is Nothing, i < 5, untilClosed.Visible) AndAlso Now < limit
            Application.DoEvents()
            Threading.Thread.Sleep(20)
            i += 1
        Loop
    End Sub

    Private Sub Answer() Handles Answerer.Tick
        For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
            Messages.Add(CStr(box.GetType().GetField("msgbox_text", Hidden).GetValue(box)))
            box.DialogResult = If(Answers.Count > 0, Answers.Dequeue(), DialogResult.OK)
        Next
    End Sub

    Public Function Descendants(parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(Descendants(c)))
    End Function

    Public Sub Click(form As Form, itemName As String)
        Descendants(form).OfType(Of ToolStrip)().SelectMany(Function(s) s.Items.Cast(Of ToolStripItem)()).Single(Function(i) i.Name = itemName).PerformClick()
        Pump()
    End Sub

    Public Function Documents(form As frmSolvavo) As List(Of PDFOrigen)
        Return DirectCast(GetType(frmSolvavo).GetField("lstPdfOrigen", Hidden).GetValue(form), List(Of PDFOrigen))
    End Function

    ''' <summary>The documents as the list on the left shows them, top to bottom.</summary>
    Public Function Listed(form As frmSolvavo) As IEnumerable(Of Object)
        Return Enumerable.Range(0, form.WinExplorerView2.DataRowCount).Select(Function(i) form.WinExplorerView2.GetRow(i)).ToList()
    End Function

    ''' <summary>The text of each page of a PDF, joined by "|".</summary>
    Public Function Pages(pdf As String) As String
        Using p As Process = Process.Start(New ProcessStartInfo("pdftotext", """" & pdf & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim text As String = p.StandardOutput.ReadToEnd()
            Return String.Join("|", text.Split(ChrW(12)).Select(Function(t) t.Trim()).Where(Function(t) t <> ""))
        End Using
    End Function

    ''' <summary>Runs the program's exe; it must close by itself within a minute.</summary>
    Public Sub RunExe(ParamArray args() As String)
        Dim exe As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SubnotatioSolvavoPDF.exe")
        Using p As Process = Process.Start("mono", """" & exe & """ " & String.Join(" ", args.Select(Function(a) """" & a & """")))
            If Not p.WaitForExit(60000) Then
                p.Kill()
                Assert.Fail("The program did not close by itself.")
            End If
        End Using
    End Sub
End Module
