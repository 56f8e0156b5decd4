''' <summary>
''' Starts the main window from different INI files and folder contents, and checks the settings it
''' reads, where it places itself, the messages it raises and the port status. Message boxes shown
''' during a start are answered by Desk, and their texts are collected in Messages in the order they
''' appeared.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub StartWithSettings()
        Using desk As New Desk
            desk.StartAdapter()
            ' chk_monitor=2 is expected to read as "0", and the missing chk_w_topmost as "0" too,
            ' so the window is not topmost.
            desk.Settings("comno=COM9", "chk_log=1", "chk_monitor=2", "w_left=40", "w_top=50")
            ' A log left from before. Starting is expected to remove it, since Log returns Nothing
            ' only when the file is absent.
            File.WriteAllText(Path.Combine(desk.Folder, "FM-CTIv3log.txt"), "前回")
            Dim main As fm_cti.Form1 = desk.Start()

            Assert.Equal({"1", "0", "0"}, {main.chk_log, main.chk_monitor, main.chk_w_topmost})
            Assert.False(main.TopMost)
            Assert.Equal(New Drawing.Point(40, 50), main.DesktopLocation)
            Assert.Equal("サンプルモードで起動します。", main.Tx1.Text)
            Assert.Null(desk.Log())
            Assert.Empty(desk.Messages)
            Assert.Equal("ポートOpen COM9", main.Label3.Text)
            Assert.Equal(Drawing.Color.Blue, main.Label3.ForeColor)
        End Using
    End Sub

    <Fact>
    Public Sub StartWithoutDatabaseAdapterOrPositionThenOpenThePort()
        Using desk As New Desk
            ' No adapter is started and the database file is removed, so both the file open and
            ' the port open fail, each with its own message.
            desk.Settings("comno=COM9")
            File.Delete(Path.Combine(desk.Folder, "着信顧客管理.fmp12"))
            Dim main As fm_cti.Form1 = desk.Start()

            Assert.Equal({"着信顧客管理.fmp12 を起動できませんでした。", "COM9のポートを開くことが出来ませんでした。"}, desk.Messages)
            Dim area As Drawing.Rectangle = Screen.GetWorkingArea(main)
            ' Without w_left and w_top, the window sits at the right edge of the working area, 30
            ' pixels above the bottom. For a 1920 by 1040 area and a 300 by 200 window, that is
            ' (1620, 810).
            Assert.Equal(New Drawing.Point(area.Width - main.Width, area.Height - main.Height - 30), main.DesktopLocation)
            Assert.Equal("ポートClose COM9", main.Label3.Text)
            Assert.Equal(Drawing.Color.Red, main.Label3.ForeColor)
            ' Button4 is enabled while the port is closed. Once the adapter exists, it reopens the
            ' port and disables itself.
            Assert.True(main.Button4.Enabled)

            desk.StartAdapter()
            main.Button4.PerformClick()
            Assert.Equal("ポートOpen COM9", main.Label3.Text)
            Assert.Equal(Drawing.Color.Blue, main.Label3.ForeColor)
            Assert.False(main.Button4.Enabled)

            ' The status is looked at again every 5 s.
            main.SerialPort1.Close()
            ' A port closed behind the window's back is only noticed on the next check, so up to 6
            ' s are allowed.
            Assert.True(Desk.WaitFor(Function() main.Label3.Text = "ポートClose COM9", 6))
            Assert.Equal(Drawing.Color.Red, main.Label3.ForeColor)
            Assert.True(main.Button4.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub StartWithoutSettingsOpensTheSettingsDialog()
        Using desk As New Desk
            ' With no INI, the start asks for settings and opens the dialog. It offers COM9
            ' although no port exists here; COM7 is then saved and fails to open.
            Dim offered As String = Nothing
            desk.OnSettings = Sub(dialog)
                                  offered = dialog.ComboBox1.Text
                                  dialog.ComboBox1.Text = "COM7"
                              End Sub
            Dim main As fm_cti.Form1 = desk.Start()

            Assert.Equal("COM9", offered)
            Assert.Equal({"設定画面で初期設定を登録してください。", "COM7のポートを開くことが出来ませんでした。"}, desk.Messages)
            Assert.Contains("comno=COM7", desk.SavedSettings())
            Assert.Equal("ポートClose COM7", main.Label3.Text)
            Assert.Equal(Drawing.Color.Red, main.Label3.ForeColor)
        End Using
    End Sub

    <Fact>
    Public Sub CloseAsksAndSavesThePosition()
        Using desk As New Desk
            desk.StartAdapter()
            desk.Settings("comno=COM9")
            Dim main As fm_cti.Form1 = desk.Start()

            ' No keeps the window and its port open.
            desk.Answer = DialogResult.No
            main.Close()
            Assert.Equal({"FM-CTIを終了しますか?"}, desk.Messages)
            Assert.True(main.Visible)
            Assert.True(main.SerialPort1.IsOpen)

            main.SetDesktopLocation(120, 130)
            desk.Answer = DialogResult.Yes
            main.Close()
            Assert.False(main.SerialPort1.IsOpen)
            ' Only the position is added; keys absent before are not written.
            Assert.Equal({"[fmcti]", "comno=COM9", "w_left=120", "w_top=130"}, desk.SavedSettings())

            ' A new start reads the saved position back.
            Assert.Equal(New Drawing.Point(120, 130), desk.Start().DesktopLocation)
        End Using
    End Sub
End Class
