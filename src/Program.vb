''' <summary>
''' Entry point that enables visual styles and runs MainForm until exit.
''' </summary>
Module Program
    <STAThread>
    Public Sub Main()
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        Application.Run(New MainForm())
    End Sub
End Module
