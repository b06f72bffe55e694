Module Module1
    Private Declare Function SetProcessDPIAware Lib "user32.dll" () As Boolean


    <STAThread()> _
    Public Sub main()
        ' This must run before any window exists, so cursor and window coordinates share physical
        ' pixels.
        SetProcessDPIAware()
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        Dim fm As New Form1()
        Application.Run(fm)
    End Sub
End Module
