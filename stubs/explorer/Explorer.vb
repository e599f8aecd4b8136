' Stand-in for Windows Explorer, which is not on this machine: a window that lists the files of the
' folder given on the command line. Mono hands the folder on with its backslashes taken out
' ("C:e-dravovel_printfile"), so a drive letter without a separator gets one back.
Imports System.IO
Imports System.Windows.Forms

Module Explorer
    Sub Main(ByVal args As String())
        Dim folder As String = String.Join(" ", args)
        If folder.Length > 2 AndAlso folder(1) = ":"c AndAlso folder(2) <> "/"c Then folder = folder.Insert(2, "/")
        Dim list As New ListBox With {.Dock = DockStyle.Fill}
        For Each file As String In Directory.GetFiles(folder)
            list.Items.Add(Path.GetFileName(file))
        Next
        Dim window As New Form With {.Text = folder, .Width = 480, .Height = 360}
        window.Controls.Add(list)
        Application.Run(window)
    End Sub
End Module
