' A small stand-in for Code Library (CodeLib.exe), which the add-in's command starts: it saves its
' own folder under welleVik/Settings/Prog, where the add-in looks for it, and says it started.
Imports System.IO

Module Program
    Sub Main()
        ' The add-in starts it as folder\CodeLib.exe, so its own path may hold a backslash.
        Dim location As String = GetType(Program).Assembly.Location.Replace("\"c, Path.DirectorySeparatorChar)
        Dim folder As String = Path.GetDirectoryName(Path.GetFullPath(location))
        SaveSetting("welleVik", "Settings", "Prog", folder)
        Console.WriteLine("Code Library started from " & folder)
    End Sub
End Module
