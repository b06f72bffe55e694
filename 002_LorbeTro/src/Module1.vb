''' <summary>
''' Entry point that marks the process DPI-aware, enables visual styles and default text rendering,
''' then runs Form1.
''' </summary>
Module Module1
    Private Declare Function SetProcessDPIAware Lib "user32.dll" () As Boolean


    <STAThread()> _
    Public Sub main()
        SetProcessDPIAware()
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        Application.Run(New Form1())
    End Sub
End Module
