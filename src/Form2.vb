' Shows and saves serial-port and option settings kept in one ini file in the working directory.
' On load, the form fills fixed text fields, offers COM1 to COM15 and restores the saved port,
' using COM9 when none is stored. Only if the ini file already exists does it also restore three
' check boxes from the fmcti section; it then lists the COM devices Windows reports. On close, it
' writes the port and three flags back to that section, so the next load sees them. Every ini read
' and write goes through the Win32 profile-string calls declared below, all on inipath.
Imports System.Management
Imports System.Runtime.InteropServices
Imports System.Text


Public Class Form2

    ' copies a string into the specified section of an .ini file.
    '     lpAppName: name of the section to write to.
    '     lpKeyName: name of the entry to write to.
    '     lpString: string to be written to the file.
    '     lpFileName: path of the initialization file.
    <DllImport("KERNEL32.DLL", EntryPoint:="WritePrivateProfileString")> _
    Public Shared Function WritePrivateProfileString( _
        ByVal lpAppName As String, _
        ByVal lpKeyName As String, _
        ByVal lpString As String, _
        ByVal lpFileName As String) As Integer
    End Function

    ' puts strings into a string buffer from an .ini file.
    '     lpAppName: name of the section in which to search.
    '     lpKeyName: name of the entry to search for.
    '     lpDefault: value returned when the entry is missing.
    '     lpReturnedString: buffer that receives the string.
    '     nSize: maximum buffer size for the returned string.
    '     lpFileName: path of the initialization file.
    <DllImport("KERNEL32.DLL", EntryPoint:="GetPrivateProfileString")> _
    Public Shared Function GetPrivateProfileString( _
        ByVal lpAppName As String, _
        ByVal lpKeyName As String, _
        ByVal lpDefault As String, _
        ByVal lpReturnedString As StringBuilder, _
        ByVal nSize As Integer, _
        ByVal lpFileName As String) As Integer
    End Function


    ''' <summary>
    ''' Read once when the form object is built, so the ini file follows the process working
    ''' directory at that moment, which need not be the executable's folder.
    ''' </summary>
    Public stCurrentDir As String = System.IO.Directory.GetCurrentDirectory() '「現在のディレクトリ」を取得
    Public ininame As String = "FM-CTIv3setting.ini" '■★初期設定ファイルの名称を記載してください。※このフォルダの中に作成されます。
    ''' <summary>
    ''' Every read and write in this class uses this path, and the helpers below ignore any file
    ''' name passed to them.
    ''' </summary>
    Public inipath As String = stCurrentDir + "\" + ininame
    ''' <summary>
    ''' Held as a string, so the integer 1 becomes "1". Load sets it to "1" or "0" from
    ''' chk_w_topmost only when the ini file exists; otherwise it stays "1".
    ''' </summary>
    Public ini_window As String = 1

    ''' <summary>
    ''' Reads comno from the fmcti section of inipath, and the three parameters are not used, so
    ''' section, key and file are fixed. A missing key or file gives "default", and the
    ''' 255-character buffer leaves room for at most 254 characters of value.
    ''' </summary>
    Private Function getIniFileString1(ByVal fileName As String, _
        ByVal sesName As String, ByVal KeyName As String) As String
        Dim strBuff As System.Text.StringBuilder = New System.Text.StringBuilder(255)
        GetPrivateProfileString("fmcti", "comno", "default", strBuff, 255, inipath)

        Return strBuff.ToString
    End Function

    Private Function getIniFileString7(ByVal fileName As String, _
ByVal sesName As String, ByVal KeyName As String) As String
        ' Same pattern for chk_log, so a missing entry yields "default", which Load treats like
        ' anything other than "1".
        Dim strBuff As System.Text.StringBuilder = New System.Text.StringBuilder(255)
        GetPrivateProfileString("fmcti", "chk_log", "default", strBuff, 255, inipath)

        Return strBuff.ToString
    End Function

    ' monitor 
    Private Function getIniFileString8(ByVal fileName As String, _
ByVal sesName As String, ByVal KeyName As String) As String
        Dim strBuff As System.Text.StringBuilder = New System.Text.StringBuilder(255)
        GetPrivateProfileString("fmcti", "chk_monitor", "default", strBuff, 255, inipath)

        Return strBuff.ToString
    End Function

    ' topmost   
    Private Function getIniFileString9(ByVal fileName As String, _
ByVal sesName As String, ByVal KeyName As String) As String
        Dim strBuff As System.Text.StringBuilder = New System.Text.StringBuilder(255)
        GetPrivateProfileString("fmcti", "chk_w_topmost", "default", strBuff, 255, inipath)

        Return strBuff.ToString
    End Function


    Private Sub Form2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        TextBox1.Text = "着信顧客管理.fmp12"
        TextBox2.Text = "user"
        TextBox3.Text = "0000"
        TextBox4.Text = "着信番号貼り付け"

        TextBox1.Enabled = False
        TextBox2.Enabled = False
        TextBox3.Enabled = False
        TextBox4.Enabled = False
        ComboBox1.Items.Clear()
        ComboBox1.Items.Add("COM1")
        ComboBox1.Items.Add("COM2")
        ComboBox1.Items.Add("COM3")
        ComboBox1.Items.Add("COM4")
        ComboBox1.Items.Add("COM5")
        ComboBox1.Items.Add("COM6")
        ComboBox1.Items.Add("COM7")
        ComboBox1.Items.Add("COM8")
        ComboBox1.Items.Add("COM9")
        ComboBox1.Items.Add("COM10")
        ComboBox1.Items.Add("COM11")
        ComboBox1.Items.Add("COM12")
        ComboBox1.Items.Add("COM13")
        ComboBox1.Items.Add("COM14")
        ComboBox1.Items.Add("COM15")
        ' With CheckBox2 and CheckBox3 enabled here, the close handler's Enabled = Checked test
        ' reduces to whether each box is checked.
        CheckBox2.Enabled = 1
        CheckBox3.Enabled = 1
        '初期設定ファイル読込
        Dim com_val As String = getIniFileString1(inipath, "fmcti", "comno")
        ' A missing file or key gives "default", so a first run shows COM9, and any other stored
        ' text is assigned as is.
        If com_val = "default" Then
            ComboBox1.Text = "COM9"
        Else
            ComboBox1.Text = com_val
        End If

        ' The check boxes are restored only when the file exists; otherwise they keep their
        ' designer states and ini_window keeps "1".
        If System.IO.File.Exists(inipath) Then
            'ファイルが存在した時の処理
            Dim chk_log As String = getIniFileString7(inipath, "fmcti", "chk_log")
            ' Only the exact string "1" checks the box; "0", "default" or other text leaves it
            ' unchanged.
            If chk_log = "1" Then
                CheckBox2.Checked = 1
            End If

            Dim chk_monitor As String = getIniFileString8(inipath, "fmcti", "chk_monitor")
            If chk_monitor = "1" Then
                CheckBox3.Checked = 1
            End If

            Dim chk_wtopmost As String = getIniFileString9(inipath, "fmcti", "chk_w_topmost")
            If chk_wtopmost = "1" Then
                CheckBox4.Checked = 1
                ini_window = 1
            Else
                ini_window = 0
            End If
        End If

        refresh_port_select()
        ' Gives Button1 the initial focus instead of the first control in tab order.
        Me.ActiveControl = Button1
    End Sub

    '設定を初期設定ファイルに保存するときのコード
    Private Sub Form2_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Dim chk1 As String
        Dim chk2 As String
        Dim chk3 As String

        ' Because CheckBox2 was enabled at load, this stores "1" when it is checked and "0" when
        ' not, the strings Load compares against.
        If CheckBox2.Enabled = CheckBox2.Checked Then
            chk1 = 1
        Else
            chk1 = 0
        End If
        If CheckBox3.Enabled = CheckBox3.Checked Then
            chk2 = 1
        Else
            chk2 = 0
        End If
        If CheckBox4.Enabled = CheckBox4.Checked Then
            chk3 = 1
        Else
            chk3 = 0
        End If
        ' Write values to the settings file in 
        ' the fmcti section.
        WritePrivateProfileString("fmcti", _
            "comno", ComboBox1.Text, inipath)
        ' WritePrivateProfileString creates the file when it is absent, so after the first close
        ' the next load takes the File.Exists branch.
        WritePrivateProfileString("fmcti", _
            "chk_log", chk1, inipath)
        WritePrivateProfileString("fmcti", _
        "chk_monitor", chk2, inipath)
        WritePrivateProfileString("fmcti", _
        "chk_w_topmost", chk3, inipath)

    End Sub
    Private Sub refresh_port_select()

        ' The list is rebuilt from scratch on every call, starting with this header line.
        TextBox5.Text = "現在接続されているCOM番号リスト" & vbCrLf

        ' WMI query for Plug and Play devices whose name contains "(COM", e.g. "USB Serial Port
        ' (COM3)" would be listed.
        Dim searcher As New ManagementObjectSearcher _
          ("Select * from Win32_PNPEntity Where (Name like '%(COM%)')")

        Dim col As ManagementObjectCollection = searcher.Get()

        For Each queryObject As ManagementObject In col
            Dim st As String = queryObject("Name").ToString
            TextBox5.AppendText(st & vbCrLf)
            ' Each result, then the collection and the searcher, are disposed to release their WMI
            ' resources.
            queryObject.Dispose()
        Next
        col.Dispose()
        searcher.Dispose()
    End Sub
    ''' <summary>
    ''' Lets the user rescan after plugging in or removing a device without reopening the form.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        refresh_port_select()
    End Sub

End Class
