Imports System.IO
Imports Xunit

''' <summary>
''' Logs one line and checks that, with DebugMode off, PrintLog leaves no debug log file in log_dir.
''' </summary>
Public Class DebugLogTests

    <Fact>
    Public Sub PrintLogWritesNothingAsShipped()
        PrintLog("TorveRen 起動")
        Assert.False(DebugMode)
        Assert.False(File.Exists(log_dir & "\" & DebugLog))
    End Sub

End Class
