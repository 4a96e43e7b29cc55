Imports System.IO
Imports System.Windows.Forms
Imports VALSALOR.PlmJobManager.JobServer

' Example: a host's settings window. The import settings in a PropertyGrid, read from the XML file
' given on the command line (new defaults when it doesn't exist) and written back to it on close.
' The grid opens the settings' own editors, e.g. the object type list and the user access rules
' in the collection editor.
Module Program
    <STAThread>
    Function Main(args As String()) As Integer
        If args.Length <> 1 Then
            Console.WriteLine("Usage: SettingsGrid.exe <settings.xml>")
            Return 2
        End If
        Dim file = Path.GetFullPath(args(0))
        Dim settings = Import_Settings3_cls.GetFromXmlData(If(IO.File.Exists(file), IO.File.ReadAllText(file), Nothing))

        Using window As New Form With {.Text = "Import settings - " & file, .Size = New Drawing.Size(900, 650)}
            window.Controls.Add(New PropertyGrid With {.Dock = DockStyle.Fill, .PropertySort = PropertySort.Categorized, .SelectedObject = settings})
            AddHandler window.FormClosed, Sub() IO.File.WriteAllText(file, settings.GetAsXml())
            Application.Run(window)
        End Using
        Console.WriteLine("Saved " & file)
        Return 0
    End Function
End Module
