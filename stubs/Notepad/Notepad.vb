' Stand-in for Windows notepad.exe: shows the file named by its argument in a read-only window.
Module Notepad
    Sub Main(args() As String)
        Dim f As New Form With {.Text = args(0), .Width = 700, .Height = 500}
        f.Controls.Add(New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill, .Text = IO.File.ReadAllText(args(0))})
        Application.Run(f)
    End Sub
End Module
