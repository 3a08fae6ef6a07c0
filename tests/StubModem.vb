Imports System.IO

''' <summary>
''' Test helper: starts the module stand-in (stubs/Modem) beside the program, with its ./COM3 and
''' ./COM4, and stops it again. The program opens those ports from the current folder.
''' </summary>
Public Class StubModem
    Implements IDisposable

    Private ReadOnly proc As Process

    Public Sub New(ByVal ParamArray options() As String)
        Environment.CurrentDirectory = AppDir
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(AppDir, "Modem.exe") & """ " & String.Join(" ", options)) With {
            .WorkingDirectory = AppDir, .UseShellExecute = False, .RedirectStandardOutput = True}
        proc = Process.Start(psi)
        Dim first = proc.StandardOutput.ReadLine()
        Assert.StartsWith("modem ready", first)
        proc.StandardOutput.ReadToEndAsync()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        proc.Kill()
        proc.WaitForExit()
    End Sub
End Class
