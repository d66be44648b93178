Imports System.IO
Imports Globals

Namespace App
''' <summary>
''' The program's start: the settings at Globals' defaults, errors on the window's thread to the
''' log and the error report, then the main window.
''' </summary>
Module Program
    <STAThread>
    Sub Main()
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException)
        AddHandler Application.ThreadException, Sub(sender, e) GlobalIO.ShowErrorReporter("An unexpected error occurred.", e.Exception)
        ' Recovered recordings are written to the working folder.
        Directory.CreateDirectory(objSettingsStructure.objFileSaveSettings.WorkingFolder)
        Application.Run(New MainWindow())
    End Sub
End Module
End Namespace
