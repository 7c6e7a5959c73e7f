' Stand-in for DevExpress Snap's report document control, which is a renderer: it keeps the
' template's text and a data source, and its print preview is a plain window that shows both.

Namespace DevExpress.Snap
    Public Class SnapDocument
        Public Property Text As String = ""
    End Class

    Public Class SnapControl
        Inherits Control

        Public ReadOnly Property Document As New SnapDocument
        Public Property DataSource As Object

        Public Sub LoadDocument(path As String)
            Document.Text = IO.File.ReadAllText(path)
        End Sub

        ''' <summary>
        ''' Opens the preview without waiting for it, so the caller goes on.
        ''' </summary>
        Public Sub ShowPrintPreview()
            Dim onizleme As New Form With {.Text = "Print Preview", .Width = 800, .Height = 600}
            onizleme.Controls.Add(New DataGridView With {.Dock = DockStyle.Fill, .DataSource = DataSource, .ReadOnly = True, .AllowUserToAddRows = False})
            onizleme.Controls.Add(New TextBox With {.Dock = DockStyle.Top, .Multiline = True, .ReadOnly = True, .Height = 150, .Text = Document.Text})
            onizleme.Show()
        End Sub
    End Class
End Namespace
