Imports System.IO
Imports System.Text
Imports System.Threading
Imports Xunit

' Runs the real Twitter.exe as a user does: in a folder of its own with its sbtweet.ini, under
' Mono with MONO_IOMAP=all, the stand-in game and stubs/xdg-open in place of the browser.
Public Class TwitterToolTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own random temp folder, so the ini, the message file and
    ''' opened.txt are never shared between tests.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly messageFile As String = Path.Combine(folder, "tweet.txt")
    ''' <summary>
    ''' Messages are written in Shift_JIS, while the expected addresses below hold the UTF-8
    ''' percent-encoding of the same text.
    ''' </summary>
    Private ReadOnly sjis As Encoding = Encoding.GetEncoding("shift_jis")
    Private ReadOnly tool As Process

    Public Sub New()
        Dim built As String = AppDomain.CurrentDomain.BaseDirectory
        Directory.CreateDirectory(folder)
        For Each name In {"Twitter.exe", "Twitter.exe.config", "libkernel32.so", "Game.exe"}
            File.Copy(Path.Combine(built, name), Path.Combine(folder, name))
        Next
        ' The ini gives the message file as an absolute path, names Game.exe as the program to
        ' start and Game as the process to watch, and leaves strClassName empty.
        File.WriteAllText(Path.Combine(folder, "sbtweet.ini"), "[MAIN]" & vbLf & "targetText=" & messageFile & vbLf &
                          "startPG=Game.exe" & vbLf & "processName=Game" & vbLf & "strClassName=" & vbLf)
        ' This seeded old message must be emptied at start-up; StartedUp checks for that.
        File.WriteAllText(messageFile, "前のメッセージ", sjis)

        ' Shell execute is off so the environment variables set below reach the tool; it is
        ' started here, before any test body runs.
        Dim info As New ProcessStartInfo("mono", "Twitter.exe") With {.UseShellExecute = False, .WorkingDirectory = folder}
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        ' Putting the stubs folder first on PATH makes its xdg-open be found before any real one.
        info.EnvironmentVariables("PATH") = Path.GetFullPath(Path.Combine(built, "../../../../stubs")) & ":" & info.EnvironmentVariables("PATH")
        tool = Process.Start(info)
    End Sub

    ''' <summary>
    ''' Polls every 200 ms for up to 20 seconds, then checks once more after the deadline.
    ''' </summary>
    Private Shared Function WaitFor(condition As Func(Of Boolean)) As Boolean
        Dim deadline As DateTime = DateTime.Now.AddSeconds(20)
        While DateTime.Now < deadline
            If condition() Then Return True
            Thread.Sleep(200)
        End While
        Return condition()
    End Function

    Private Function Opened() As String()
        Dim openedFile As String = Path.Combine(folder, "opened.txt")
        ' A missing opened.txt means nothing was opened yet, so an empty array comes back instead
        ' of an exception.
        Return If(File.Exists(openedFile), File.ReadAllLines(openedFile), New String() {})
    End Function

    Private Function MessageFileIsEmpty() As Boolean
        Return New FileInfo(messageFile).Length = 0
    End Function

    ' The stand-in game runs and the old message is gone.
    Private Function StartedUp() As Boolean
        Return Process.GetProcessesByName("Game").Length > 0 AndAlso MessageFileIsEmpty()
    End Function

    ''' <summary>
    ''' This kills every process named Game, not only the one this test started.
    ''' </summary>
    Private Shared Sub EndTheGame()
        For Each game In Process.GetProcessesByName("Game")
            game.Kill()
        Next
    End Sub

    <Fact>
    Public Sub StartUpStartsTheGameAndEmptiesTheOldMessage()
        Assert.True(WaitFor(Function() StartedUp()))
        Assert.False(tool.HasExited)
    End Sub

    <Fact>
    Public Sub MessagesOpenTheComposerAndTheToolEndsWithTheGame()
        Assert.True(WaitFor(Function() StartedUp()))

        ' Four lines go in, but only three reach the address: the fourth is dropped, while "&", "
        ' " and "#" in the first line become %26, %20 and %23.
        File.WriteAllText(messageFile, "勝利&喜び #1" & vbCrLf & "https://example.com/?a=1&b=2" & vbCrLf & "ゲーム" & vbCrLf & "後の行" & vbCrLf, sjis)
        Assert.True(WaitFor(Function() Opened().Length = 1 AndAlso MessageFileIsEmpty()))
        Assert.Equal("https://twitter.com/intent/tweet?text=%E5%8B%9D%E5%88%A9%26%E5%96%9C%E3%81%B3%20%231" &
                     "&url=https%3A%2F%2Fexample.com%2F%3Fa%3D1%26b%3D2&hashtags=%E3%82%B2%E3%83%BC%E3%83%A0", Opened()(0))

        ' A tick that finds the message file gone leaves the watch running.
        File.Delete(messageFile)
        ' The pause gives the tool time to see the folder without the message file before it is
        ' written again.
        Thread.Sleep(2500)
        File.WriteAllText(messageFile, "一行だけ", sjis)
        Assert.True(WaitFor(Function() Opened().Length = 2 AndAlso MessageFileIsEmpty()))
        ' A one-line message still yields url and hashtags parameters, both empty.
        Assert.Equal("https://twitter.com/intent/tweet?text=%E4%B8%80%E8%A1%8C%E3%81%A0%E3%81%91&url=&hashtags=", Opened()(1))

        EndTheGame()
        ' Ending the game must make the tool exit within 10 seconds.
        Assert.True(tool.WaitForExit(10000))
    End Sub

    ''' <summary>
    ''' Kills whatever still runs and waits for it to exit before deleting the folder recursively.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        EndTheGame()
        If Not tool.HasExited Then tool.Kill()
        tool.WaitForExit()
        Directory.Delete(folder, True)
    End Sub
End Class
