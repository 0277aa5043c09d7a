''' <summary>
''' Start of the program: loads the settings, opens the database and shows the main window.
''' </summary>
Module Program

    <STAThread()>
    Public Sub Main()
        InitSoft()
        InitReg()
        GetConnected()
        Application.Run(New FrmMain)
    End Sub

End Module
