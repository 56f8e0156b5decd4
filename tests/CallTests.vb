''' <summary>
''' Drives the main window through caller-ID reads and checks what each read leaves in the number
''' box, the date box, the call list, the Shift_JIS log, the clipboard and the FileMaker output that
''' Desk keeps. Each test starts the adapter pair first, so that COM9 exists when the window opens
''' it. It then writes messages to the adapter end. DataReceived is raised from Desk's background
''' poll, so results are awaited with WaitFor rather than read at once. Closing a window asks for
''' confirmation, so Answer is set to Yes before any Close that must go through.
''' </summary>
Public Class CallTests
    ''' <summary>
    ''' Matches the date box text: a two-digit month and day, a day name in parentheses, then a
    ''' two-digit hour and minute, each number followed by its unit, and 着信 at the end.
    ''' </summary>
    Private Const DateLine As String = "^\d\d月\d\d日\(.+\) \d\d時\d\d分着信$"

    ''' <summary>
    ''' Logging is on unless chk_log is passed as "0". With it off, the tests expect no log file at
    ''' all. Monitor and topmost are off in every call test.
    ''' </summary>
    Private Shared Function StartLogging(ByVal desk As Desk, Optional ByVal chk_log As String = "1") As fm_cti.Form1
        desk.Settings("comno=COM9", "chk_log=" + chk_log, "chk_monitor=0", "chk_w_topmost=0")
        Return desk.Start()
    End Function

    <Fact>
    Public Sub TestButtonRunsATestCall()
        Using desk As New Desk
            desk.StartAdapter()
            Dim main As fm_cti.Form1 = StartLogging(desk)
            ' Taken just before the click, so the time until the button comes back can be bounded
            ' from below.
            Dim clicked As Date = Date.Now
            ' Under Mono the COM release calls in fmcallscript reject the stand-in's objects after
            ' each script run (see NOTES), so the click ends in that error.
            Assert.Throws(Of ArgumentException)(Sub() main.Button3.PerformClick())

            ' The test call fills the same places a real read does, but with the fixed number
            ' 0123456789, a (テスト) prefix in the list and 着信テスト at the end of the log line.
            Assert.Equal("0123456789", main.Tx1Number.Text)
            Assert.Equal("(テスト) 0123456789", main.Rx1.Lines(0))
            Assert.Matches(DateLine, main.Tx1.Text)
            Assert.Matches("^\(\d\d:\d\d\) 0123456789 着信テスト$", Assert.Single(desk.Log()))
            Assert.Equal("0123456789", Clipboard.GetText())
            Assert.Contains("ran script 着信番号貼り付け in " + main.fmtargetpath + " with 0123456789", desk.FileMaker.ToString())
            ' The button stays disabled after a test call. The label must reach 着信3秒 within 2 s,
            ' and the button must return between 10.5 and 13 s after the click. The 13 s is also
            ' the wait limit.
            Assert.False(main.Button3.Enabled)
            Assert.True(Desk.WaitFor(Function() main.DetectedLabel.Text = "着信3秒", 2))
            Assert.True(Desk.WaitFor(Function() main.Button3.Enabled, 13))
            Assert.InRange((Date.Now - clicked).TotalSeconds, 10.5, 13)
            Assert.False(main.DetectedLabel.Visible)

            ' Yes confirms the close prompt. The second start has logging off, and the same click
            ' must still fill the number while Log stays Nothing.
            desk.Answer = DialogResult.Yes
            main.Close()
            main = StartLogging(desk, "0")
            Assert.Throws(Of ArgumentException)(Sub() main.Button3.PerformClick())
            Assert.Equal("0123456789", main.Tx1Number.Text)
            Assert.Null(desk.Log())
        End Using
    End Sub

    <Fact>
    Public Sub CallerNumberIsShownListedLoggedAndHandedOn()
        Using desk As New Desk
            desk.StartAdapter()
            Dim main As fm_cti.Form1 = StartLogging(desk)
            ' A 19-character read. The expected number is its last ten characters, 0312345678,
            ' which follow the leading 123456789.
            desk.Ring("1234567890312345678")

            Assert.True(Desk.WaitFor(Function() main.Tx1Number.Text = "0312345678"))
            Assert.Matches(DateLine, main.Tx1.Text)
            Assert.Matches("^\(\d\d:\d\d\) 0312345678$", main.Rx1.Lines(0))
            ' Exactly one log line, identical to the first line of the list.
            Assert.Equal({main.Rx1.Lines(0)}, desk.Log())
            Assert.Equal("0312345678", Clipboard.GetText())
            Assert.Contains("ran script 着信番号貼り付け in " + main.fmtargetpath + " with 0312345678", desk.FileMaker.ToString())
        End Using
    End Sub

    <Fact>
    Public Sub MarkersAreCheckedInOrderAndHandOnNothing()
        ' Paired by index with shown. OS contains S, yet it is expected to show 表示圏外, not サービス競合.
        Dim reads() As String = {"EP", "PC", "CO", "OS", "S"}
        Dim shown() As String = {"取得エラー", "非通知着信", "公衆電話", "表示圏外", "サービス競合"}
        Using desk As New Desk
            desk.StartAdapter()
            desk.Answer = DialogResult.Yes
            ' Set beforehand so the last checks can show that no marker replaces the clipboard or
            ' runs a script.
            Clipboard.SetText("前の番号")
            For i As Integer = 0 To reads.Length - 1
                ' A start for each read keeps them under the trial limit.
                Dim main As fm_cti.Form1 = StartLogging(desk)
                desk.Ring(reads(i))

                ' reads(i) names the failing marker in the assertion message.
                Assert.True(Desk.WaitFor(Function() main.Tx1Number.Text = shown(i)), reads(i))
                Assert.Matches("^\(\d\d:\d\d\) " + shown(i) + "$", main.Rx1.Lines(0))
                Assert.Equal({main.Rx1.Lines(0)}, desk.Log())
                main.Close()
            Next
            Assert.Equal("前の番号", Clipboard.GetText())
            Assert.DoesNotContain("ran script", desk.FileMaker.ToString())
        End Using
    End Sub

    <Fact>
    Public Sub RepeatedAndShortReadsChangeNothingShown()
        Using desk As New Desk
            desk.StartAdapter()
            Dim main As fm_cti.Form1 = StartLogging(desk)
            ' Each Ring waits a second, so these three reads arrive separately. The repeat and the
            ' 14-character read must leave 0312345678 in place, so the check needs no WaitFor.
            desk.Ring("1234567890312345678")
            desk.Ring("1234567890312345678")
            desk.Ring("12345678901234")
            Assert.Equal("0312345678", main.Tx1Number.Text)

            desk.Ring("1234567890611112222")
            Assert.True(Desk.WaitFor(Function() main.Tx1Number.Text = "0611112222"))
            ' Two log lines, for the first and the last read only: the repeat and the short read
            ' add none.
            Assert.Equal(2, desk.Log().Length)
            Assert.Equal(3, main.Rx1.Lines.Length)
        End Using
    End Sub

    <Fact>
    Public Sub FromTheFourthCountedReadTheTrialLimitStopsEverything()
        Using desk As New Desk
            desk.StartAdapter()
            Dim main As fm_cti.Form1 = StartLogging(desk)
            ' Unlike the repeated and 14-character reads of the previous test, these two
            ' 11-character reads count. The fourth read therefore meets the trial limit: the list
            ' is replaced by the limit message and both boxes are emptied.
            desk.Ring("1234567890312345678")
            desk.Ring("12345678901")
            desk.Ring("12345678902")
            desk.Ring("1234567890611112222")

            Assert.True(Desk.WaitFor(Function() main.Rx1.Text = "着信が2回を超えました。" + vbCrLf + "サンプルモードは着信2回まで試用できます。再度試用する場合はソフトを起動し直してください。"))
            Assert.Equal("", main.Tx1Number.Text)
            Assert.Equal("", main.Tx1.Text)
            ' Nothing from the fourth read is handed on. The clipboard keeps the first number, no
            ' script ran with 0611112222, and the log holds only the first read.
            Assert.Equal("0312345678", Clipboard.GetText())
            Assert.DoesNotContain("0611112222", desk.FileMaker.ToString())
            Assert.Single(desk.Log())
        End Using
    End Sub

    <Fact>
    Public Sub ALogThatCannotBeWrittenIsNotedAndTheCallGoesOn()
        Using desk As New Desk
            desk.StartAdapter()
            Dim main As fm_cti.Form1 = StartLogging(desk)
            ' A folder at the log's path makes writing the log fail.
            Directory.CreateDirectory(Path.Combine(desk.Folder, "FM-CTIv3log.txt"))
            desk.Ring("1234567890312345678")

            ' The failure is only noted at the end of the date box, and the number still reaches
            ' the clipboard.
            Assert.True(Desk.WaitFor(Function() main.Tx1.Text.EndsWith("　※ログを記録出来ませんでした。")))
            Assert.Equal("0312345678", Clipboard.GetText())

            ' Removing the folder frees the path again, so after the restart with logging off, a
            ' missing log can only come from chk_log=0.
            Directory.Delete(Path.Combine(desk.Folder, "FM-CTIv3log.txt"))
            desk.Answer = DialogResult.Yes
            main.Close()
            main = StartLogging(desk, "0")
            desk.Ring("1234567890611112222")
            Assert.True(Desk.WaitFor(Function() main.Tx1Number.Text = "0611112222"))
            Assert.Null(desk.Log())
        End Using
    End Sub
End Class
