''' <summary>
''' Form1 is the main window for a serial-line caller display that hands each incoming number to a
''' FileMaker file. SerialPort1_DataReceived reads raw text on a worker thread and marshals it to
''' PrintData on the UI thread. PrintData filters repeats, classifies the call, shows and logs it,
''' puts the digits on the clipboard and calls fmcallscript, which drives FileMaker through COM.
''' Settings live in an ini file in the working directory: Settei_load reads them at startup and
''' after the Form2 dialog, and port_open then reopens the port with them. FormClosed writes the
''' window position back for Form1_Load to restore.
''' </summary>
Public Class Form1
    <System.Runtime.InteropServices.DllImport("KERNEL32.DLL", EntryPoint:="WritePrivateProfileString")>
    Public Shared Function WritePrivateProfileString(ByVal lpAppName As String, ByVal lpKeyName As String,
        ByVal lpString As String, ByVal lpFileName As String) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("KERNEL32.DLL", EntryPoint:="GetPrivateProfileString")>
    Public Shared Function GetPrivateProfileString(ByVal lpAppName As String, ByVal lpKeyName As String,
        ByVal lpDefault As String, ByVal lpReturnedString As System.Text.StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    End Function

    ''' <summary>
    ''' Every path below is built from this value once, when the form is constructed, so later
    ''' changes of the working directory do not move the ini, log or FileMaker file.
    ''' </summary>
    Public stCurrentDir As String = IO.Directory.GetCurrentDirectory
    Public fmfilename As String = "着信顧客管理.fmp12"
    Public fmaccount As String = "user"
    Public fmpassword As String = "0000"
    Public fmscript As String = "着信番号貼り付け"
    Public fmtargetpath As String = stCurrentDir + "\" + fmfilename
    Public chk_log As String
    Public chk_monitor As String
    Public chk_w_topmost As String
    Public Delegate Sub DataDelegate(ByVal rowdata As String)
    ''' <summary>
    ''' Holds the last raw serial string; PrintData ignores an identical repeat. The starting value
    ''' only keeps the first real message from counting as a repeat.
    ''' </summary>
    Public Prev_SearchString As String = "0000"
    Public logname As String = "FM-CTIv3log.txt"
    Public logpath As String = stCurrentDir + "\" + logname
    Public ininame As String = "FM-CTIv3setting.ini"
    Public inipath As String = stCurrentDir + "\" + ininame
    Public comno As String = "COM9"
    ''' <summary>
    ''' Counts distinct messages PrintData has accepted; it is only consulted in sample mode and is
    ''' reset only by restarting the program.
    ''' </summary>
    Public cti_count As Integer = 0
    ''' <summary>
    ''' Any username containing the sample marker switches on sample mode: a startup notice in
    ''' Form1_Load and a call limit in PrintData.
    ''' </summary>
    Public username As String = "サンプル"

    Private Declare Function SendMessageA Lib "user32" (ByVal hWnd As Integer, ByVal Msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Public Shared Sub display_on()
        SendMessageA(-1, &H112, &HF170, -1)
    End Sub

    ''' <summary>
    ''' Reads key comno from section fmcti of the file at inipath into a 255-character buffer. It
    ''' returns "default" when the key or file is missing, and callers test for that sentinel. The
    ''' numbered functions below follow the same pattern, each for one fixed key.
    ''' </summary>
    Private Function getIniFileString1(ByVal fileName As String, ByVal sesName As String, ByVal KeyName As String) As String

        Dim retVal As New System.Text.StringBuilder(255)

        'iniファイルからデータを取得
        GetPrivateProfileString("fmcti", "comno", "default", retVal, 255, inipath)

        Return retVal.ToString

    End Function

    Private Function getIniFileString7(ByVal fileName As String, ByVal sesName As String, ByVal KeyName As String) As String

        Dim retVal As New System.Text.StringBuilder(255)

        'iniファイルからデータを取得
        GetPrivateProfileString("fmcti", "chk_log", "default", retVal, 255, inipath)

        Return retVal.ToString

    End Function

    Private Function getIniFileString8(ByVal fileName As String, ByVal sesName As String, ByVal KeyName As String) As String

        Dim retVal As New System.Text.StringBuilder(255)

        'iniファイルからデータを取得
        GetPrivateProfileString("fmcti", "chk_monitor", "default", retVal, 255, inipath)

        Return retVal.ToString

    End Function

    Private Function getIniFileString9(ByVal fileName As String, ByVal sesName As String, ByVal KeyName As String) As String

        Dim retVal As New System.Text.StringBuilder(255)

        'iniファイルからデータを取得
        GetPrivateProfileString("fmcti", "chk_w_topmost", "default", retVal, 255, inipath)

        Return retVal.ToString

    End Function

    Private Function getIniFileString10(ByVal fileName As String, ByVal sesName As String, ByVal KeyName As String) As String

        Dim retVal As New System.Text.StringBuilder(255)

        'iniファイルからデータを取得
        GetPrivateProfileString("fmcti", "w_left", "default", retVal, 255, inipath)

        Return retVal.ToString

    End Function

    Private Function getIniFileString11(ByVal fileName As String, ByVal sesName As String, ByVal KeyName As String) As String

        Dim retVal As New System.Text.StringBuilder(255)

        'iniファイルからデータを取得
        GetPrivateProfileString("fmcti", "w_top", "default", retVal, 255, inipath)

        Return retVal.ToString

    End Function

    ''' <summary>
    ''' Restores and activates the window before the repeat check, so even a duplicate message
    ''' brings the form forward.
    ''' </summary>
    Private Sub PrintData(ByVal SearchString As String)

        Me.WindowState = FormWindowState.Normal
        Me.Activate()

        '１台目モニター収納の場合はFilemakerに最上位を渡す
        If (chk_monitor = 1) Then
            SendKeys.Send("{HOME}")
        End If

        Dim QueryNumber As String

        Dim len As Integer

        ' Suppresses repeated messages for the same call. Prev_SearchString is updated before
        ' validation, so a rejected string also blocks an identical one that follows it.
        If (SearchString = Prev_SearchString) Then
            Exit Sub
        Else
            Prev_SearchString = SearchString
        End If

        cti_count = cti_count + 1

        ' In sample mode the fourth accepted message and every later one clears the display and
        ' stops here. Counts 1 to 3 pass through.
        If (cti_count > 3 And InStr(1, username, "サンプル") <> 0) Then
            Tx1Number.Clear()
            Tx1.Clear()
            Rx1.Clear()
            Rx1.Text = "着信が2回を超えました。" + vbCrLf + "サンプルモードは着信2回まで試用できます。再度試用する場合はソフトを起動し直してください。"
            Exit Sub
        End If

        '計算のため数字以外をすべて削除
        QueryNumber = New String(Array.FindAll(SearchString.ToCharArray, Function(c) c Like "[0-9]"))

        ' Keeps the digits from the 10th one onward and drops the first nine. For example, 19
        ' digits leave the last 10, while nine or fewer digits leave an empty string that fails
        ' the length test.
        QueryNumber = Mid(QueryNumber, 10)
        len = QueryNumber.Length

        ' Marker letters are tested on the raw string, not the digits, in this order. A status
        ' message therefore wins over any digits it carries, and a string with no marker and five
        ' or fewer digits is dropped without display or logging.
        If (InStr(1, SearchString, "E") <> 0) Then
            Tx1Number.Text = "取得エラー"
        ElseIf (InStr(1, SearchString, "P") <> 0) Then
            Tx1Number.Text = "非通知着信"
        ElseIf (InStr(1, SearchString, "C") <> 0) Then
            Tx1Number.Text = "公衆電話"
        ElseIf (InStr(1, SearchString, "O") <> 0) Then
            Tx1Number.Text = "表示圏外"
        ElseIf (InStr(1, SearchString, "S") <> 0) Then
            Tx1Number.Text = "サービス競合"
        ElseIf (len > 5) Then
            Tx1Number.Text = QueryNumber
        Else
            Exit Sub
        End If

        Dim ymd As String = DateTime.Now.ToString("MM月dd日(ddd) HH時mm分着信")
        Dim rxlog As String

        Tx1.Text = ymd
        ' The newest entry is placed at the top of Rx1, and the same text becomes the log line.
        rxlog = "(" + Format(Now, "HH:mm") + ") " + Tx1Number.Text
        Rx1.Text = rxlog + vbCrLf + Rx1.Text

        DetectedLabel.Visible = True
        ' Starts the blink sequence run by BlinkTimer_Tick. Tag is the remaining tick count, and
        ' Button3 stays disabled until it reaches zero.
        BlinkTimer.Tag = 22
        DetectedLabel.Visible = True
        DetectedLabel.BackColor = Color.Yellow
        BlinkTimer.Enabled = True

        Button3.Enabled = False

        If (chk_log = 1) Then
            Dim m As IO.StreamWriter

            Try
                ' Appends one line in Shift_JIS. A failure is only reported by a note added to Tx1
                ' and does not stop the FileMaker hand-off.
                m = New IO.StreamWriter(logpath, True, System.Text.Encoding.GetEncoding("shift_jis"))
                m.WriteLine(rxlog)
                m.Close()
            Catch ex As Exception
                Me.WindowState = FormWindowState.Normal
                Me.Activate()
                Tx1.Text = Tx1.Text + "　※ログを記録出来ませんでした。"
            End Try
        End If

        Tx1Number.Focus()

        ' Only a real number (more than five digits) reaches FileMaker. The clipboard is filled
        ' before the file is opened and the script runs, and the 300 ms pause gives the launched
        ' file time to open before the COM call.
        If (len > 5) Then
            My.Computer.Clipboard.Clear()
            My.Computer.Clipboard.SetText(QueryNumber)
            System.Diagnostics.Process.Start(fmtargetpath)
            System.Threading.Thread.Sleep(300)

            fmcallscript()
        End If

    End Sub

    Private Sub SerialPort1_DataReceived(ByVal sender As System.Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles SerialPort1.DataReceived

        ' DataReceived runs on a worker thread. The 100 ms wait lets more of the message arrive
        ' before ReadExisting, and Invoke moves the window changes and PrintData onto the UI thread.
        System.Threading.Thread.Sleep(100)

        Try
            Me.Invoke(New MethodInvoker(Sub()
                                            Me.WindowState = FormWindowState.Normal
                                            Me.Activate()
                                        End Sub))
            Dim rowData As String = SerialPort1.ReadExisting()
            Dim myDelegate As DataDelegate = AddressOf PrintData
            ' Invoke blocks until PrintData finishes on the UI thread, including the FileMaker
            ' hand-off. Any exception from the read or Invoke is swallowed here.
            Me.Invoke(myDelegate, New Object() {rowData})
        Catch ex As Exception
        End Try

    End Sub

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim top_w_op As String = getIniFileString10(inipath, "fmcti", "w_left")
        Dim top_l_op As String = getIniFileString11(inipath, "fmcti", "w_top")

        Dim screenHight As Integer = System.Windows.Forms.Screen.GetWorkingArea(Me).Height
        Dim screenWidth As Integer = System.Windows.Forms.Screen.GetWorkingArea(Me).Width
        Dim w_height As Integer = Me.Size.Height
        Dim w_width As Integer = Me.Size.Width

        ' GetPrivateProfileString returns the "default" sentinel for a missing key. If either
        ' coordinate is absent, the window goes to the bottom-right of the working area, 30 pixels
        ' above its bottom edge. Otherwise the saved strings are converted to coordinates.
        If (top_w_op = "default" Or top_l_op = "default") Then
            SetDesktopLocation(screenWidth - w_width, screenHight - w_height - 30)
        Else
            SetDesktopLocation(top_w_op, top_l_op)
        End If

        If (InStr(1, username, "サンプル") <> 0) Then
            Tx1.Text = "サンプルモードで起動します。"
        Else
            Tx1.Text = username
        End If

        Tx1Number.Focus()

        ' Removes the previous session's log, so with logging on the file holds only this run's
        ' calls.
        Call IO.File.Delete(logpath)

        ' Without an ini file no port is opened here. Settei shows the settings dialog and then
        ' loads settings and opens the port itself.
        If (IO.File.Exists(inipath) = True) Then
            Call Settei_load()
            Call port_open()
        Else
            MsgBox("設定画面で初期設定を登録してください。")
            Call Settei()
        End If

        Err.Clear()

    End Sub

    ''' <summary>
    ''' Reads the port name and three on/off flags. A flag counts as on only for the exact value
    ''' "1", and any other value, including the missing-key sentinel, means off. It then applies
    ''' TopMost and launches the FileMaker file.
    ''' </summary>
    Sub Settei_load()

        Dim iniStr1 As String = getIniFileString1(inipath, "fmcti", "comno")
        Dim iniStr7 As String
        Dim iniStr8 As String
        Dim iniStr9 As String

        If (iniStr1 = "default") Then
            comno = "COM9"
        Else
            comno = iniStr1
        End If

        iniStr7 = getIniFileString7(inipath, "fmcti", "chk_log")
        If (iniStr7 = "1") Then
            chk_log = 1
        Else
            chk_log = 0
        End If

        iniStr8 = getIniFileString8(inipath, "fmcti", "chk_monitor")
        If (iniStr8 = "1") Then
            chk_monitor = 1
        Else
            chk_monitor = 0
        End If

        iniStr9 = getIniFileString9(inipath, "fmcti", "chk_w_topmost")
        If (iniStr9 = "1") Then
            chk_w_topmost = 1
        Else
            chk_w_topmost = 0
        End If

        If (chk_w_topmost = 1) Then
            TopMost = True
        Else
            TopMost = False
        End If

        Call Fm_load()

    End Sub

    ''' <summary>
    ''' Opens the FileMaker file through its Windows file association. A launch failure only shows a
    ''' message.
    ''' </summary>
    Sub Fm_load()

        If (fmfilename.Length = 0) Then
            Exit Sub
        End If

        Try
            System.Diagnostics.Process.Start(fmtargetpath)
        Catch ex As Exception
            MsgBox(fmfilename + " を起動できませんでした。")
        End Try

    End Sub

    ''' <summary>
    ''' Sets the line to 9600 baud, 7 data bits, even parity and 1 stop bit before opening. A busy
    ''' or missing port shows a message and leaves Button4 enabled for a retry.
    ''' </summary>
    Sub port_open()
        Me.SerialPort1.PortName = comno
        Me.SerialPort1.BaudRate = 9600
        Me.SerialPort1.Parity = IO.Ports.Parity.Even
        Me.SerialPort1.DataBits = 7
        Me.SerialPort1.StopBits = IO.Ports.StopBits.One

        Try
            SerialPort1.Open()
        Catch ex As Exception
            MsgBox(comno + "のポートを開くことが出来ませんでした。")
            ' 例外が発生した時に、画面にエラーを表示する
        End Try

        If (SerialPort1.IsOpen()) Then
            Label3.Text = "ポートOpen " + comno
            Label3.ForeColor = Color.Blue
            Button4.Enabled = False
        Else
            Label3.Text = "ポートClose " + comno
            Label3.ForeColor = Color.Red
            Button4.Enabled = True
        End If

        ' TimerCTI then keeps refreshing the port status display after this one-time update.
        TimerCTI.Enabled = True

    End Sub

    Private Sub Form1_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If MessageBox.Show("FM-CTIを終了しますか?", "FM-CTI終了確認", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.No Then
            '「いいえ」が選択された場合
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Runs only after the Closing confirmation was accepted. The saved Left/Top are what
    ''' Form1_Load reads back as w_left and w_top.
    ''' </summary>
    Private Sub Form1_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        If (SerialPort1.IsOpen() = True) Then
            SerialPort1.Close()
        End If

        WritePrivateProfileString("fmcti", "w_left", Me.Left, inipath)
        WritePrivateProfileString("fmcti", "w_top", Me.Top, inipath)


    End Sub

    ''' <summary>
    ''' Each tick lowers Tag by one from the 22 set by PrintData or Button3, so the label stays up
    ''' for 21 ticks. Even counts show yellow with an elapsed count, for example Tag 20 gives
    ''' (22-20)/2+2 = 3, and Tag 2 gives 12. Odd counts show white, and zero hides the label and
    ''' re-enables Button3.
    ''' </summary>
    Private Sub BlinkTimer_Tick(sender As Object, e As EventArgs) Handles BlinkTimer.Tick

        'タグのカウントを減らしてカウントが０になったときにタイマーを無効にする
        BlinkTimer.Tag -= 1

        Dim retsu As String

        If BlinkTimer.Tag <= 0 Then

            DetectedLabel.Text = "着信"
            DetectedLabel.Visible = False
            BlinkTimer.Enabled = False
            Button3.Enabled = True

        ElseIf BlinkTimer.Tag Mod 2 = 0 Then
            DetectedLabel.BackColor = Color.Yellow
            retsu = (22 - BlinkTimer.Tag) / 2 + 2
            DetectedLabel.Text = "着信" + retsu + "秒"
        Else
            DetectedLabel.BackColor = Color.White
        End If

    End Sub

    ''' <summary>
    ''' Starts the FileMaker application through COM and opens fmtargetpath through its Documents
    ''' collection, trying three accounts in turn. Each later attempt runs only when the one before
    ''' it throws. The first account that opens the file runs fmscript, shows FileMaker and releases
    ''' its document objects. A message appears only if all three fail.
    ''' </summary>
    Sub fmcallscript()

        Dim FileMaker As FMPRO70Lib.Application
        Dim FmDB As FMPRO70Lib.Documents
        Dim FmFile1 As FMPRO70Lib.Document
        Dim f1 As Object

        ' CreateObject sits outside the Try, so a failure to create the COM object propagates to
        ' the caller, PrintData or Button3_Click.
        FileMaker = CreateObject("FMPRO.Application")

        Try

            FmDB = FileMaker.Documents()

            Try

                f1 = FmDB.Open(fmtargetpath, "admin", "0000")
                f1.DoFMScript(fmscript)
                FileMaker.Visible = True
                FmFile1 = FmDB.Active
                Threading.Thread.Sleep(300)

                If Not FmFile1 Is Nothing Then
                    System.Runtime.InteropServices.Marshal.FinalReleaseComObject(FmFile1)
                    FmFile1 = Nothing
                End If
                If Not f1 Is Nothing Then
                    System.Runtime.InteropServices.Marshal.FinalReleaseComObject(f1)
                    f1 = Nothing
                End If

            Catch ex As Exception
                Dim f2 As Object
                Dim FmFile2 As FMPRO70Lib.Document
                Try

                    f2 = FmDB.Open(fmtargetpath, "sample", "0000")
                    f2.DoFMScript(fmscript)
                    FileMaker.Visible = True
                    FmFile2 = FmDB.Active
                    Threading.Thread.Sleep(300)

                    If Not FmFile2 Is Nothing Then
                        System.Runtime.InteropServices.Marshal.FinalReleaseComObject(FmFile2)
                        FmFile2 = Nothing
                    End If
                    If Not f2 Is Nothing Then
                        System.Runtime.InteropServices.Marshal.FinalReleaseComObject(f2)
                        f2 = Nothing
                    End If

                Catch ex2 As Exception
                    Dim f As Object
                    Dim fm As FMPRO70Lib.Document
                    Try
                        'test用
                        f = FmDB.Open(fmtargetpath, fmaccount, fmpassword)
                        f.DoFMScript(fmscript)
                        FileMaker.Visible = True
                        fm = FmDB.Active
                        Threading.Thread.Sleep(300)

                        If Not fm Is Nothing Then
                            System.Runtime.InteropServices.Marshal.FinalReleaseComObject(fm)
                            fm = Nothing
                        End If
                        If Not f Is Nothing Then
                            System.Runtime.InteropServices.Marshal.FinalReleaseComObject(f)
                            f = Nothing
                        End If

                    Catch ex3 As Exception

                        Me.WindowState = FormWindowState.Normal
                        Me.Activate()
                        MsgBox("スクリプト起動時にエラーが発生しました。")

                    End Try
                End Try

            Finally

                ' The nested Finally blocks release the Documents collection and then the
                ' Application on every path, including failure. The forced collection that follows
                ' lets any remaining runtime callable wrappers be cleaned up.
                If Not FmDB Is Nothing Then
                    System.Runtime.InteropServices.Marshal.FinalReleaseComObject(FmDB)
                    FmDB = Nothing
                End If

            End Try

        Finally

            ' 終了処理
            If Not FileMaker Is Nothing Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(FileMaker)
                FileMaker = Nothing
            End If

        End Try

        System.GC.Collect()

    End Sub

    ''' <summary>
    ''' Simulates a call with a fixed number, using the same display, blink, log and FileMaker steps
    ''' as PrintData. It skips the repeat check, the sample limit and the length test, and the log
    ''' line is marked as a test.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click

        Dim SearchString = "0123456789"

        DetectedLabel.Visible = True
        BlinkTimer.Tag = 22
        DetectedLabel.Visible = True
        DetectedLabel.BackColor = Color.Yellow
        BlinkTimer.Enabled = True

        Button3.Enabled = False

        Tx1Number.Text = SearchString
        Rx1.Text = "(テスト) " + SearchString + vbCrLf + Rx1.Text

        Dim ymd As String = DateTime.Now.ToString("MM月dd日(ddd) HH時mm分着信")
        Dim rxlog As String
        Tx1.Text = ymd

        If (chk_log = 1) Then

            rxlog = "(" + Format(Now, "HH:mm") + ") " + SearchString + " 着信テスト"
            Dim m As IO.StreamWriter

            Try
                m = New IO.StreamWriter(logpath, True, System.Text.Encoding.GetEncoding("shift_jis"))
                m.WriteLine(rxlog)
                m.Close()
            Catch ex As Exception
                Me.WindowState = FormWindowState.Normal
                Me.Activate()
                Tx1.Text = Tx1.Text + "　※ログを記録出来ませんでした。"
            End Try
        End If

        My.Computer.Clipboard.Clear()
        My.Computer.Clipboard.SetText(SearchString)
        System.Diagnostics.Process.Start(fmtargetpath)
        System.Threading.Thread.Sleep(300)

        fmcallscript()

    End Sub

    ''' <summary>
    ''' Re-evaluates the port state on every tick, so the label and Button4 follow a port that
    ''' closes after port_open, for example when Settei closes it.
    ''' </summary>
    Private Sub TimerCTI_Tick(sender As Object, e As EventArgs) Handles TimerCTI.Tick
        If (SerialPort1.IsOpen() = False) Then
            Label3.Text = "ポートClose " + comno
            Label3.ForeColor = Color.Red
            Button4.Enabled = True
        Else
            Label3.Text = "ポートOpen " + comno
            Label3.ForeColor = Color.Blue
            Button4.Enabled = False
        End If
    End Sub


    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        Call Settei()

    End Sub

    ''' <summary>
    ''' Closes the port before the modal settings dialog and hides this form while it is open.
    ''' Afterwards it re-reads the ini and reopens the port, so changes made in Form2 take effect
    ''' without a restart.
    ''' </summary>
    Sub Settei()

        If (SerialPort1.IsOpen() = True) Then
            SerialPort1.Close()

            Label3.Text = "ポートClose " + comno
            Label3.ForeColor = Color.Red
            Button4.Enabled = True

        End If

        Threading.Thread.Sleep(100)

        Me.Hide()
        Dim sette = New Form2()
        sette.ShowDialog()
        Me.Show()
        Call Settei_load()
        Call port_open()
        Tx1Number.Focus()

    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        Call port_open()
    End Sub

End Class
