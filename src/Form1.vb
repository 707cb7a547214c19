' Turns lines that a game writes into a text file into tweet composer pages. When the form is
' shown, it reads four settings from sbtweet.ini beside the executable, launches the configured
' program and empties the watched file. If a process with the configured name is running, it then
' starts a two-second timer. Each tick calls FileSearch, which reads the file's first three lines
' as text, URL and hashtags, opens a Twitter intent URL built from them and then empties the file.
' The form closes itself when the settings, program or file cannot be used, or when the watched
' process is gone.
Imports System.IO
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Web
Imports System.Collections


Public Class Form1
    'INIファイルのパスの記録
    Private iniFilePath As String = My.Application.Info.DirectoryPath & "\sbtweet.ini"
    Private targetText As String = ""
    Private startPG As String = ""
    Private processName As String = ""
    Private strClassName As String
    ''' <summary>
    ''' Busy flag for FileSearch, set to 1 while a pass runs and 0 otherwise.
    ''' </summary>
    Private funcFLG As Integer = 0

    ''' <summary>
    ''' ANSI Win32 call that copies a key's value, or lpDefault when the key or section is missing,
    ''' into the caller's buffer and null-terminates it.
    ''' </summary>
    Public Declare Function GetPrivateProfileString Lib "KERNEL32.DLL" Alias "GetPrivateProfileStringA" _
    (ByVal lpAppName As String, _
    ByVal lpKeyName As String, _
    ByVal lpDefault As String, _
    ByVal lpReturnedString As String, _
    ByVal nSize As Integer, _
    ByVal lpFileName As String) As Integer


    Public Function GetIni(ByVal ApName As String, ByVal KeyName As String, _
            ByVal Defaults As String, ByVal Filename As String) As String
        Dim RetVal As Integer, Buffa As String

        ' Iniファイルより文字列を取得
        Buffa = Space$(255)

        RetVal = GetPrivateProfileString(ApName, KeyName, Defaults, Buffa, _
                  Len(Buffa), Filename)
        ' The text before the first null is the setting; for a value abc the buffer starts abc
        ' plus a null, InStr returns 4, and 3 characters are kept.
        GetIni = Strings.Left(Buffa, InStr(Buffa, vbNullChar) - 1)

    End Function


    Private Sub Form1_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown

        'INIファイルの存在確認
        If Not System.IO.File.Exists(iniFilePath) Then

            MessageBox.Show("INIファイルが既定の場所にありません！" & vbCrLf & "(既定の場所→" & _
                            iniFilePath & ")", _
                            "起動エラー！", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Information)
            Me.Close()
            Exit Sub

        End If

        targetText = GetIni("MAIN", "targetText", "", iniFilePath)
        startPG = GetIni("MAIN", "startPG", "", iniFilePath)
        processName = GetIni("MAIN", "processName", "", iniFilePath)
        strClassName = GetIni("MAIN", "strClassName", "", iniFilePath)

        Try

            Dim p As Process = Process.Start(startPG)
            ' Waits until the started program can take input; a failure here is handled by the
            ' same catch as a failed start.
            p.WaitForInputIdle()

        Catch ex As Exception

            MessageBox.Show("Game.exeが既定の場所にありません！" & vbCrLf & _
                                    "(既定の場所→" & startPG & ")", _
                                    "起動エラー！", _
                                    MessageBoxButtons.OK, _
                                    MessageBoxIcon.Information)
            Me.Close()
            Exit Sub
        End Try


        '投稿ファイルの存在確認
        Try
            ' Opening with append False creates or truncates the file, so a message left over from
            ' an earlier run is never posted and only an unwritable path fails.
            Dim sw As StreamWriter = New StreamWriter(targetText, False, System.Text.Encoding.GetEncoding("shift_jis"))
            sw.Write("")
            sw.Close()
        Catch ex As Exception
            MessageBox.Show("Twitter投稿用のファイルが既定の場所にありません！" & vbCrLf & "(既定の場所→" & _
                                targetText & ")", _
                                "起動エラー！", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Information)
            Me.Close()
            Exit Sub

        End Try

        '投稿ファイル監視タイマスタート
        If Process.GetProcessesByName(processName).Length > 0 Then
            Timer1.Enabled = True
            Timer1.Interval = 2000  ' 2sec
            Timer1.Start()
        Else
            MessageBox.Show("起動しておらぬ")
            Me.Close()
        End If


    End Sub


    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
        FileSearch()
    End Sub


    Public Sub FileSearch()

        Dim strOneLine As String = ""

        ' A call that arrives while funcFLG is still set returns at once instead of running a
        ' second pass.
        If funcFLG > 0 Then
            Exit Sub
        End If
        funcFLG = 1

        ' Closes the form once the watched process has exited.
        If Process.GetProcessesByName(processName).Length <= 0 Then
            Me.Close()
        End If

        Try
            '　読み込み
            Dim sr As New StreamReader(targetText, System.Text.Encoding.GetEncoding("shift_jis"))
            Dim sw As StreamWriter
            Dim fileText As String = sr.ReadToEnd()
            sr.Close()

            ' An empty file means there is nothing to post; fileText is kept for the comparison
            ' after the composer opens.
            If fileText <> "" Then

                strOneLine = ""

                Dim strAry As New System.Collections.ArrayList

                Using sr2 As New System.IO.StreamReader(targetText, System.Text.Encoding.GetEncoding("Shift_JIS"))

                    strOneLine = sr2.ReadLine()

                    '１行ずつデータを読み込む
                    While strOneLine IsNot Nothing
                        strAry.Add(strOneLine)
                        strOneLine = sr2.ReadLine()
                    End While

                End Using

                '配列からデータ分解

                Dim strTweetText As String = ""
                Dim strTweetURL As String = ""
                Dim strTweetHash As String = ""

                Try
                    ' Each line is percent-encoded for the query string, so Hi there becomes
                    ' Hi%20there; a missing line throws and leaves that part empty.
                    strTweetText = System.Uri.EscapeDataString(strAry(0))
                Catch ex As Exception
                End Try
                Try
                    strTweetURL = System.Uri.EscapeDataString(strAry(1))
                Catch ex As Exception
                End Try
                Try
                    strTweetHash = System.Uri.EscapeDataString(strAry(2))
                Catch ex As Exception
                End Try


                ' The star-marked tokens in this template are replaced by the encoded lines below.
                Dim tweetStr As String = "https://twitter.com/intent/tweet?text=★ツイートの内容★&url=★付与したいURL★&hashtags=★付与したいハッシュタグ★"

                tweetStr = tweetStr.Replace("★ツイートの内容★", strTweetText)
                tweetStr = tweetStr.Replace("★付与したいURL★", strTweetURL)
                tweetStr = tweetStr.Replace("★付与したいハッシュタグ★", strTweetHash)

                ' On Unix, xdg-open hands the URL to the default browser; elsewhere, starting the
                ' URL itself lets the shell open it.
                If Environment.OSVersion.Platform = PlatformID.Unix Then
                    System.Diagnostics.Process.Start("xdg-open", tweetStr)
                Else
                    System.Diagnostics.Process.Start(tweetStr)
                End If

                ' Empty the file after opening the composer, or the next tick would post the same
                ' message again. A message the game wrote meanwhile is kept for the next tick.
                If File.ReadAllText(targetText, System.Text.Encoding.GetEncoding("shift_jis")) = fileText Then
                    sw = New StreamWriter(targetText, False, System.Text.Encoding.GetEncoding("shift_jis"))
                    sw.Write("")
                    sw.Close()
                End If

            End If
        Catch ex As IOException
            ' The game may hold or remove the file while it writes; the next tick reads it again.
        End Try

        ' Reset after a normal pass and after a caught IOException, so the next tick runs again.
        funcFLG = 0
    End Sub

End Class
