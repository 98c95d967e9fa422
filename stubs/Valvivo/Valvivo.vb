' Stand-in for the VALVIVO-10000 application, a host program that is not rebuilt here.
' It only appends "started <args>" to started.log beside itself, so that a run shows it was started.
' TorveRen starts it by a path joined with "\", which Mono keeps as it is: "\" is taken as a separator here.
Imports System.IO

Module Valvivo
    Sub Main(args As String())
        Dim folder As String = Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly().Location.Replace("\"c, Path.DirectorySeparatorChar))
        File.AppendAllText(Path.Combine(folder, "started.log"), "started " & String.Join(" ", args) & vbLf)
    End Sub
End Module
