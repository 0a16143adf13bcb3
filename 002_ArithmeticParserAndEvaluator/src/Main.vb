' Entry point that enables visual styles, then runs Form1 until it closes.
Imports ParserNetNs

Module Main
    <STAThread()>
    Public Sub Main(args() As String)
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        Application.Run(New Form1())
    End Sub
End Module
