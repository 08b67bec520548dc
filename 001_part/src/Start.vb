Option Strict Off
Option Explicit On

''' <summary>
''' The program's start: App export|import product version prefsFile logFile. The product is the
''' text written as the preferences file's first line, a name then its version ("MicroGDS Pro
''' 10.0"); the version is the major number that the sections compare with 8.
''' </summary>
Module Start
    Sub Main(ByVal args() As String)
        If args.Length <> 5 OrElse (args(0) <> "export" And args(0) <> "import") Then
            Console.Error.WriteLine("usage: App export|import ""product version"" version prefsFile logFile")
            Environment.Exit(2)
        End If
        sActiveProduct = args(1)
        sActiveVersion = args(2)
        PrefsFile = args(3)
        logFile = args(4)
        If args(0) = "export" Then ExportPrefs() Else ImportPrefs()
    End Sub
End Module
