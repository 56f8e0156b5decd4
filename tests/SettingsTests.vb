''' <summary>
''' Opens the settings dialog from the main window and checks what it shows and what it saves. The
''' dialog is modal, so its checks run inside OnSettings, which Desk calls from its timer while the
''' dialog is up and then closes it. The values are captured into locals and asserted once the click
''' on the main window returns.
''' </summary>
Public Class SettingsTests

    <Fact>
    Public Sub SettingsDialogShowsAndSavesTheChoices()
        Using desk As New Desk
            desk.StartAdapter()
            ' A port by its path, longer than a COM name; chk_log is missing.
            Dim com9 As String = Path.Combine(desk.Folder, "COM9")
            desk.Settings("comno=" + com9, "chk_monitor=1", "chk_w_topmost=1")
            Dim main As fm_cti.Form1 = desk.Start()
            ' chk_w_topmost=1 makes the window topmost at start.
            Assert.True(main.TopMost)

            Dim hidden As Boolean, status As String = Nothing, fields() As String = Nothing, fixedFields As Boolean
            Dim ports() As Object = Nothing, port As String = Nothing, checks() As Boolean = Nothing
            Dim listed As String = Nothing, relisted As String = Nothing
            desk.OnSettings =
                Sub(dialog)
                    hidden = Not main.Visible
                    ' While the dialog is open the port is closed, and the status shows the full
                    ' path in red.
                    status = main.Label3.Text + " " + main.Label3.ForeColor.Name
                    fields = {dialog.TextBox1.Text, dialog.TextBox2.Text, dialog.TextBox3.Text, dialog.TextBox4.Text}
                    fixedFields = Not (dialog.TextBox1.Enabled Or dialog.TextBox2.Enabled Or dialog.TextBox3.Enabled Or dialog.TextBox4.Enabled)
                    ports = dialog.ComboBox1.Items.Cast(Of Object).ToArray()
                    port = dialog.ComboBox1.Text
                    checks = {dialog.CheckBox2.Checked, dialog.CheckBox3.Checked, dialog.CheckBox4.Checked}
                    listed = dialog.TextBox5.Text
                    ' Another port comes.
                    Process.Start("ln", "-s /dev/null COM5").WaitForExit()
                    ' COM5 links to /dev/null, a character device, so the dialog's refresh button
                    ' lists it on the next query.
                    dialog.Button1.PerformClick()
                    relisted = dialog.TextBox5.Text
                    dialog.CheckBox2.Checked = True
                    dialog.CheckBox3.Checked = False
                    dialog.CheckBox4.Checked = False
                End Sub
            main.Button1.PerformClick()

            Assert.True(hidden)
            Assert.Equal("ポートClose " + com9 + " Red", status)
            Assert.Equal({"着信顧客管理.fmp12", "user", "0000", "着信番号貼り付け"}, fields)
            Assert.True(fixedFields)
            ' The port choices are COM1 to COM15 whatever is connected, while the port text keeps
            ' the path from the INI.
            Assert.Equal(Enumerable.Range(1, 15).Select(Function(n) "COM" & n), ports)
            Assert.Equal(com9, port)
            ' CheckBox2 is off because chk_log was missing; the other two follow the 1s in the
            ' INI.
            Assert.Equal({False, True, True}, checks)
            Assert.Equal("現在接続されているCOM番号リスト" + vbCrLf + "通信ポート (COM9)" + vbCrLf, listed)
            ' Entries come in ordinal order, so COM5 precedes COM9.
            Assert.Equal("現在接続されているCOM番号リスト" + vbCrLf + "通信ポート (COM5)" + vbCrLf + "通信ポート (COM9)" + vbCrLf, relisted)

            ' Keys are rewritten in their INI order, and the missing chk_log is appended last.
            Assert.Equal({"[fmcti]", "comno=" + com9, "chk_monitor=0", "chk_w_topmost=0", "chk_log=1"}, desk.SavedSettings())
            Assert.True(main.Visible)
            Assert.Equal({"1", "0", "0"}, {main.chk_log, main.chk_monitor, main.chk_w_topmost})
            Assert.False(main.TopMost)
            ' Saving reopens the port by its path.
            Assert.Equal("ポートOpen " + com9, main.Label3.Text)
        End Using
    End Sub
End Class
