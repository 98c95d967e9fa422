Imports Newtonsoft.Json
Imports Xunit

' The reply rules that getNewProgramFilePath reads the server's answer by.
Public Class ReturnDataTests

    <Fact>
    Public Sub HoldsThreeNullEntriesBeforeAnyReply()
        Dim rtnDat As New JsonMdl.ReturnData
        ' Before any reply, each of the three positions holds a JSON null, so reading one gives
        ' "null" rather than throwing.
        Assert.Equal("null", rtnDat(0).ToString)
        Assert.Equal("null", rtnDat(1).ToString)
        Assert.Equal("null", rtnDat(2).ToString)
    End Sub

    <Fact>
    Public Sub ReadsAnArrayReplyByPosition()
        Dim rtnDat As New JsonMdl.ReturnData
        ' An array reply is read by position: ready flag, URL, message.
        rtnDat.JsonObject = JsonConvert.DeserializeObject("[""true"", ""https://host/valvivo10000/1.0"", ""message""]")
        Assert.Equal("true", rtnDat(0).ToString)
        Assert.Equal("https://host/valvivo10000/1.0", rtnDat(1).ToString)
        Assert.Equal("message", rtnDat(2).ToString)
    End Sub

    <Fact>
    Public Sub LaterShorterReplyReplacesTheEarlierList()
        Dim rtnDat As New JsonMdl.ReturnData
        rtnDat.JsonObject = JsonConvert.DeserializeObject("[""true"", ""https://host/valvivo10000/1.0"", """"]")
        ' A one-item reply replaces the whole list, so position 1 no longer exists and reading it
        ' throws instead of giving the earlier URL.
        rtnDat.JsonObject = JsonConvert.DeserializeObject("[""false""]")
        Assert.Equal("false", rtnDat(0).ToString)
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() rtnDat(1))
    End Sub

End Class
