Imports System.IO

Public Class LoggerTests

    <Fact>
    Public Sub Log_WritesTheDayFileUnderTheFolderGiven()
        Dim dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Dim logger As New Logger("Svc", dir)
        logger.Log("first line")
        logger.Log("no stamp", False)
        logger.Close()

        Dim expected As String = Path.Combine(dir, "Log", "Svc " & Now.Day.ToString("00") & ".txt")
        Dim lines As String() = File.ReadAllLines(expected)
        Assert.EndsWith(" first line", lines(0))
        Assert.Equal("no stamp", lines(1))
    End Sub

End Class
