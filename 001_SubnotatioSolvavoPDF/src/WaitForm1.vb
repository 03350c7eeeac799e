''' <summary>
''' Shown by SplashScreenManager while the chosen PDF files are loaded.
''' </summary>
Public Class WaitForm1
    Inherits DevExpress.XtraWaitForm.WaitForm

    Public Sub New()
        Me.ClientSize = New Size(280, 70)
        Me.Text = "Subnotatio Solvavo PDF"
        Me.Controls.Add(New Label With {.Text = "Cargando ficheros PDF, espere por favor...",
                                        .Dock = DockStyle.Fill,
                                        .TextAlign = ContentAlignment.MiddleCenter})
    End Sub
End Class
