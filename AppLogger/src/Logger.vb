' Writes text lines to a log file chosen by the day of the month, kept in a Log folder under a
' given directory or the application base directory. Each constructor records the name and today's
' day, then calls Init to open that file for appending. Every Log call goes through Write, which
' calls Init again when the day has changed and then writes the line, optionally prefixed with the
' long time. Close flushes and releases the writer and stream.
Imports System.IO

Public Class Logger
    Private appName As String = String.Empty
    ''' <summary>
    ''' Day the open file belongs to; Write compares it with today to decide when to switch files.
    ''' </summary>
    Private DayOfMonth As Integer = 0
    Private DebugDirectory As String = "\Log\"
    Private DebugFileDate As String
    Private DebugFileStream As FileStream
    Private DebugWriter As StreamWriter
    Private fileDir As String = String.Empty

    Public Property logFile As String = String.Empty

    Sub New(ByVal name As String)
        Try
            appName = name
            DayOfMonth = Now.Day
            Init()
        Catch x As Exception
            Log("Logger.New: " + x.Message)
        End Try
    End Sub

    Sub New(ByVal name As String, ByVal dir As String)
        Try
            appName = name
            DayOfMonth = Now.Day
            fileDir = dir
            Init()
        Catch x As Exception
            Log("Logger.New: " + x.Message)
        End Try
    End Sub


    Public Sub Close()
        Try
            If DebugWriter IsNot Nothing Then
                DebugWriter.Flush()
                DebugWriter.Close()
            End If
            If DebugFileStream IsNot Nothing Then
                DebugFileStream.Close()
            End If
        Catch x As Exception
            Log("Logger.Close: " + x.Message)
        End Try
    End Sub

    Private Sub Init()
        Dim sPath As String
        Dim sFile As String
        Try

            ' Init also runs at a day change, so the previous day's writer and stream are closed
            ' before the new file is opened.
            If DebugWriter IsNot Nothing Then
                DebugWriter.Flush()
                DebugWriter.Close()
            End If
            If DebugFileStream IsNot Nothing Then
                DebugFileStream.Close()
            End If
            If fileDir <> String.Empty Then
                ' fileDir is joined without a separator, so "C:\Data" gives "C:\Data\Log\".
                sPath = fileDir + DebugDirectory
            Else
                sPath = System.IO.Path.GetDirectoryName(AppDomain.CurrentDomain.BaseDirectory) + DebugDirectory
            End If
            If Not Directory.Exists(sPath) Then
                Directory.CreateDirectory(sPath)
            End If
            ' Name "Svc" on day 7 gives "Svc 07.txt", so a file name comes back every month.
            sFile = appName + " " + Format(Now.Day, "00") + ".txt"
            ' At construction DayOfMonth already equals today, so an existing file is appended to;
            ' after a day change the same-named file is from an earlier month and is deleted to
            ' start fresh.
            If Me.DayOfMonth <> Now.Day Then
                If File.Exists(sPath + sFile) Then
                    File.Delete(sPath + sFile)
                End If
                DayOfMonth = Now.Day
            End If
            DebugFileStream = New FileStream(sPath + sFile, FileMode.Append)
            DebugFileDate = Now.ToString("MM/dd")

            DebugWriter = New StreamWriter(DebugFileStream)
            ' Each line reaches the file without waiting for Close.
            DebugWriter.AutoFlush = True
            logFile = sPath + sFile
        Catch x As Exception
            ' Not through Log: at a day change Write would call Init again.
            Trace.WriteLine("Logger.Init: " + x.Message)
        End Try
    End Sub

    Private Sub Write(ByVal s As String, ByVal timestamp As Boolean)
        Try
            ' If Init failed, no stream exists and lines are dropped silently.
            If DebugFileStream IsNot Nothing Then
                If Now.Day <> DayOfMonth Then
                    Init()
                End If
                If DebugWriter IsNot Nothing Then
                    If timestamp = True Then
                        DebugWriter.WriteLine(DateTime.Now.ToLongTimeString + " " + s)
                    Else
                        DebugWriter.WriteLine(s)
                    End If
                End If
            End If
        Catch x As Exception
            ' Not through Log: Write would fail the same way again.
            Trace.WriteLine("Logger.Write: " + x.Message)
        End Try
    End Sub

    Public Sub Log(ByVal s As String)
        Try
            Log(s, True)
        Catch ex As Exception

        End Try
    End Sub

    Public Sub Log(ByVal s As String, ByVal timestamp As Boolean)
        Try
            Write(s, timestamp)
        Catch ex As Exception

        End Try
    End Sub
End Class
