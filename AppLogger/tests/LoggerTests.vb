Imports System.IO

Public Class LoggerTests

    <Fact>
    Public Sub Log_WritesTheDayFileUnderTheFolderGiven()
        ' The random folder under temp does not exist yet, so the constructor's Init has to create
        ' it along with its Log subfolder.
        Dim dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Dim logger As New Logger("Svc", dir)
        logger.Log("first line")
        logger.Log("no stamp", False)
        logger.Close()
        ' A line after Close is dropped; it does not fail over and over.
        logger.Log("after close")

        Dim expected As String = Path.Combine(dir, "Log", "Svc " & Now.Day.ToString("00") & ".txt")
        Dim lines As String() = File.ReadAllLines(expected)
        ' A stamped line starts with the long time string and a space, so only its end is fixed;
        ' the unstamped line is the text alone.
        Assert.EndsWith(" first line", lines(0))
        Assert.Equal("no stamp", lines(1))
        Assert.Equal(2, lines.Length)
    End Sub

End Class
