' Edits the CliCfg.ini file in the application's startup folder. On load it shows the address from
' the first "SearchList=" line that parses as an IP address, or ticks the checkbox when the file
' is missing. On OK, a ticked checkbox deletes the file. Otherwise the typed address is checked
' and the whole file is rewritten from the template. The checkbox itself only controls whether the
' address box can be edited.
Partial Public Class FormSetRockey

    Const PRE_ADDR As String = "SearchList="
    ''' <summary>
    ''' Template with one placeholder, {0}, filled by String.Format when OK is clicked; only the
    ''' TCPUDP SearchList receives the address, and the other sections are always written as fixed
    ''' text.
    ''' </summary>
    Dim CONFIG_TXT As String = "[Common] " + System.Environment.NewLine + "Timeout=8 " + System.Environment.NewLine + "SearchFlag=1" + System.Environment.NewLine + System.Environment.NewLine + "[TCPUDP]" + System.Environment.NewLine + "bUsedTCP=1" + System.Environment.NewLine + "bUsedUDP=1" + System.Environment.NewLine + "TCPPort=3152" + System.Environment.NewLine + "UDPPort=3152" + System.Environment.NewLine + "SearchList={0}" + System.Environment.NewLine + System.Environment.NewLine + "[IPX]" + System.Environment.NewLine + "bUsed=0" + System.Environment.NewLine + "IPXPort=3152" + System.Environment.NewLine + "SearchList=00-A0-0C-13-0E-D2,00-00-B4-B2-ED-7B" + System.Environment.NewLine + System.Environment.NewLine + "[NetBios]" + System.Environment.NewLine + "bUsed=0" + System.Environment.NewLine + "RegGrpName=FTNetServer" + System.Environment.NewLine + "SearchList=FTNetServer001"

    <STAThread()> Shared Sub Main()
        Application.Run(New FormSetRockey())
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub FormSetRockey_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim IPADDR As String = "192.168.1.1"
        Dim FileName As String = Application.StartupPath + "\CliCfg.ini"
        '读取现有的设置
        If System.IO.File.Exists(FileName) Then
            Try
                Dim aFile As System.IO.StreamReader = System.IO.File.OpenText(FileName)
                Dim lineIn As String = aFile.ReadLine
                While lineIn IsNot Nothing
                    If lineIn.Length > PRE_ADDR.Length AndAlso lineIn.Substring(0, PRE_ADDR.Length) = PRE_ADDR Then
                        Try
                            ' A value that fails to parse throws and is ignored, so the loop
                            ' continues with later lines.
                            Dim ipa As Net.IPAddress = Net.IPAddress.Parse(lineIn.Substring(PRE_ADDR.Length))
                            IPADDR = ipa.ToString()
                            Exit While
                        Catch ex As Exception

                        End Try
                    End If
                    lineIn = aFile.ReadLine
                End While
                aFile.Close()
            Catch ex As Exception

            End Try
            ' Still the default address if no line parsed or reading failed.
            Me.TextBoxAddress.Text = IPADDR
        Else
            ' Setting this raises CheckedChanged, which makes the address box read-only.
            CheckBox1.Checked = True
        End If

    End Sub

    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        Dim FileName As String = Application.StartupPath + "\CliCfg.ini"
        '检查AUTO
        If CheckBox1.Checked Then
            If System.IO.File.Exists(FileName) Then
                ' The automatic option is stored as the file's absence, which Load reads back by
                ' ticking the box.
                System.IO.File.Delete(FileName)
            End If
            Me.Close()
        Else
            Dim IPADD As String = ""
            Try
                ' On a parse failure IPADD stays empty, so nothing is written and the form stays
                ' open after the message.
                Dim ipa As Net.IPAddress = Net.IPAddress.Parse(Me.TextBoxAddress.Text)
                IPADD = ipa.ToString()
            Catch ex As Exception
                MessageBox.Show("输入的IP地址错误,请检查!", "错误", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
            If IPADD.Length > 0 Then
                Try
                    ' Overwrites the entire file, and the form closes only if the write succeeds.
                    Dim sw As System.IO.StreamWriter = System.IO.File.CreateText(Application.StartupPath + "\CliCfg.ini")
                    sw.Write(String.Format(CONFIG_TXT, IPADD))
                    sw.Close()
                    Me.Close()
                Catch ex As Exception

                End Try
            End If
        End If


    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        If CheckBox1.Checked Then
            ' Read-only rather than disabled, so the loaded address stays visible.
            Me.TextBoxAddress.ReadOnly = True
        Else
            Me.TextBoxAddress.ReadOnly = False
        End If
    End Sub
End Class
