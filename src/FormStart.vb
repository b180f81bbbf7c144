Imports Microsoft.Win32
Imports System.IO
Imports System.Threading
Imports System.Net

Public Class FormStart
    ''' <summary>
    ''' Scratch values for the reader calls: ii holds each call's return code, where zero is treated
    ''' as success, and jj receives the tag type from rf_request.
    ''' </summary>
    Dim ii, jj As Integer
    Dim port As Integer
    Dim mm As Byte
    ''' <summary>
    ''' buf1 receives the serial-number bytes from rf_anticoll, and b1 receives how many of them are
    ''' valid.
    ''' </summary>
    Dim buf1(200) As Byte
    Dim buf2(200) As Byte
    Dim s1 As String
    Dim b1, b2, b3 As Byte

    Dim TextBadge As String = ""
    ''' <summary>
    ''' The last badge accepted by the tick, used to ignore repeat reads of the same card.
    ''' DataLetura holds the time it was accepted.
    ''' </summary>
    Dim TextBadgeBak As String = ""
    Dim Login As String = ""
    Dim Password As String = ""
    Dim Server As String = ""
    Dim DateNow As Date = Now
    Dim DataLetura As Date = Now

    ''' <summary>
    ''' Loads the saved credentials from the current user's registry key, creating the key on first
    ''' run, and writes them back so the values exist afterwards. It then finds the reader's COM
    ''' port number.
    ''' </summary>
    Private Sub FormStart_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim rkAncor As RegistryKey
        rkAncor = Registry.CurrentUser.OpenSubKey("Software\\LORVETRO Software\\ReaderToCloud", True)
        If rkAncor Is Nothing Then
            rkAncor = Registry.CurrentUser.CreateSubKey("Software\\LORVETRO Software\\ReaderToCloud")
        End If
        Login = rkAncor.GetValue("Nome Utente", "")
        Password = rkAncor.GetValue("Password", "")
        Server = rkAncor.GetValue("Server", "https://www.lannotra.it/vps.php")
        'user e psw di sviluppo
#If DEBUG Then
        If Application.StartupPath.ToUpper.Contains("\BIN") Then
            Login = "AdminRFID"
            Password = "PASSWORD_PLACEHOLDER"
        End If
#End If
        rkAncor.SetValue("Nome Utente", Login)
        rkAncor.SetValue("Password", Password)
        rkAncor.Close()
        rkAncor = Nothing

        TextLogin.Text = Login.Trim
        TextPsw.Text = Password.Trim

        'verifico l'esistenza del driver
        Dim RaspCrtPort As String = ""
        Dim search As System.Management.ManagementObjectSearcher
        Dim result As System.Management.ManagementObject
        ' The port is chosen by the WMI description text. If several ports match "CP210", the last
        ' one enumerated wins.
        search = New System.Management.ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_SerialPort")
        For Each result In search.Get()
            If InStr(result.Item("Description"), "CP210") > 0 Then RaspCrtPort = result.Item("DeviceID")
        Next
        search = Nothing
        If RaspCrtPort <> "" Then
            ' Takes the digits after "COM". Padding keeps Mid in range: "COM3" becomes "3  ", so
            ' Val gives 3, and "COM12" gives 12. If no port matches, port stays 0.
            port = Val(Mid(RaspCrtPort & "     ", 4, 3))
        End If
    End Sub

    ''' <summary>
    ''' Port 0 means no reader was found, so the program ends here. Otherwise polling starts. The
    ''' form stays visible only when no login is stored, so the user can enter one.
    ''' </summary>
    Private Sub FormStart_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        If port = 0 Then
            MsgBox("Non è stato rilevato nessun lettore RFID !!!", MsgBoxStyle.Critical, "Errore inizializzazione!")
            End
        End If
        Me.Text = Me.Text & "  (COM:" & Trim(Str(port)) & ")"
        TimerLoop.Enabled = True
        If TextLogin.Text.Trim <> "" Then Me.Hide()
    End Sub

    ''' <summary>
    ''' Closing only hides the window, so polling keeps running. Esci_Click is the only place in
    ''' this class that ends the program.
    ''' </summary>
    Private Sub FormStart_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        e.Cancel = True
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Sends the text as a GET query appended to the server address, with spaces as %20. It returns
    ''' the body with anything matching &lt;...&gt; removed. Any exception, including network or
    ''' HTTP errors, gives "".
    ''' </summary>
    Function ConnectTo(ByRef Testo As String) As String
        Try
            ' TLS 1.2 is set for the whole process before each request.
            System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

            Dim request As WebRequest = WebRequest.Create(Server & "?ReaderToCloud" & Testo.Replace(" ", "%20").Trim)
            ' richiesta GET attraverso internet
            Dim response As WebResponse = request.GetResponse()
            ' restituisce (riceve) la risposta con lo stato della richesta e le informazioni nell'header
            ' ottiene la risposta in una stream
            Using dataStream As IO.Stream = response.GetResponseStream
                'apro il flusso dalla risposta e lo leggo con il reader
                Dim reader As New IO.StreamReader(dataStream, System.Text.Encoding.UTF8)
                'converto lo stream nella stringa che la pagina web invia eliminand i tag html
                Dim responseFromServer As String = System.Text.RegularExpressions.Regex.Replace(reader.ReadToEnd(), "<.*?>", String.Empty)
                ConnectTo = responseFromServer
            End Using
            response.Close()
        Catch Err As Exception
            ConnectTo = ""
        End Try
    End Function

    ''' <summary>
    ''' Polls the reader once. It opens the port, requests a card and reads its serial, then sends a
    ''' new badge to the server and shows the result for about a second. On any nonzero return code
    ''' it jumps to lb10, so TextBadge stays "NULL" and nothing is sent.
    ''' </summary>
    Private Sub TimerLoop_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerLoop.Tick
        On Error Resume Next
        If port = 0 Then Exit Sub
        'se ho letto 10 secondi fa o più azzero il valore precedente
        If DateDiff(DateInterval.Second, DataLetura, Now) >= 10 Then TextBadgeBak = ""
        TextBadge = "NULL"
        ii = rf_light(0, 2)
        ii = rf_init_com(port, 9600)
        If ii <> 0 Then GoTo lb10
        ii = rf_request(0, &H52, jj)
        If ii <> 0 Then GoTo lb10
        ii = rf_anticoll(0, 4, buf1(0), b1)
        If ii <> 0 Then GoTo lb10
        s1 = ""
        For i As Integer = 0 To b1 - 1
            ' Each byte becomes two uppercase hex digits, so 10 gives "0A" and 255 gives "FF".
            ' Only the first b1 bytes are used.
            s1 = s1 & Strings.Right("00" & Hex(buf1(i)), 2)
        Next i
        TextBadge = UCase(Trim(s1))

        ii = rf_light(0, 1)
lb10:
        ii = rf_light(0, 0) 'reset led

        ' Exits on no card, or on the same card still inside the 10-second window.
        If TextBadge = "NULL" Or TextBadgeBak = TextBadge Then Exit Sub
        TextBadgeBak = TextBadge
        DataLetura = Now
        ' Builds the query as ^login^password^badge^. For example, login "a" and badge "0A1B" give
        ' "?ReaderToCloud^a^...^0A1B^" after the server address.
        Dim Testo = "^" & Login & "^" & Password & "^" & TextBadge & "^"
        Dim Risposta = ConnectTo(Testo)
        Me.Show()
        ii = rf_beep(0, 10)
        Label1.Text = TextBadge
        Label1.Refresh()
        'qui verifica risposta con esito
        If Risposta.Contains("OK") Then
            Me.BackColor = Color.LimeGreen
        Else
            Me.BackColor = Color.Red
        End If
        DateNow = Now.AddSeconds(1)
        ' The timer is stopped during the pause so no tick runs while the result is on screen.
        ' DoEvents keeps the window painting while the loop sleeps in 100 ms steps.
        TimerLoop.Enabled = False
        Do
            Application.DoEvents()
            Thread.Sleep(100)
        Loop Until Now >= DateNow
        TimerLoop.Enabled = True
        Me.Hide()
        Me.BackColor = Color.Orange
        Label1.Text = ""
    End Sub

    ''' <summary>
    ''' Saves the trimmed entries to the registry and to the fields, so the next tick sends the new
    ''' credentials.
    ''' </summary>
    Private Sub ButtonSalva_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSalva.Click
        Dim rkAncor As RegistryKey
        rkAncor = Registry.CurrentUser.OpenSubKey("Software\\LORVETRO Software\\ReaderToCloud", True)
        If rkAncor Is Nothing Then
            rkAncor = Registry.CurrentUser.CreateSubKey("Software\\LORVETRO Software\\ReaderToCloud")
        End If
        rkAncor.SetValue("Nome Utente", TextLogin.Text.Trim)
        rkAncor.SetValue("Password", TextPsw.Text.Trim)
        Login = TextLogin.Text.Trim
        Password = TextPsw.Text.Trim
        rkAncor.Close()
        rkAncor = Nothing
    End Sub

    Private Sub Mostra_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Mostra.Click
        Me.Show()
    End Sub

    Private Sub Esci_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Esci.Click
        ' The tray icon is hidden before End, so it does not stay in the notification area after
        ' the process exits.
        NotifyIcon1.Visible = False
        TimerLoop.Enabled = False
        End
    End Sub
End Class

''' <summary>
''' Native entry points of the reader library. Byte parameters passed ByRef receive the first
''' element of a buffer, as with buf1(0) in the tick, where the library writes its output.
''' </summary>
Module mo_declare
    '   RF功能
    Public Declare Function rf_init_com Lib "MasterRD.dll" (ByVal port As Integer, ByVal baud As Integer) As Integer
    Public Declare Function rf_ClosePort Lib "MasterRD.dll" () As Integer
    Public Declare Function rf_request Lib "MasterRD.dll" (ByVal icdev As Short, ByVal model As Byte, ByRef TagType As Short) As Integer
    Public Declare Function rf_anticoll Lib "MasterRD.dll" (ByVal icdev As Short, ByVal bcnt As Byte, ByRef ppsnr As Byte, ByRef pRLength As Byte) As Integer
    Public Declare Function rf_select Lib "MasterRD.dll" (ByVal icdev As Short, ByRef pSnr As Byte, ByVal srclen As Byte, ByRef size As Byte) As Integer
    Public Declare Function rf_M1_authentication2 Lib "MasterRD.dll" (ByVal icdev As Short, ByVal model As Byte, ByVal block As Byte, ByRef key As Byte) As Integer
    Public Declare Function rf_M1_read Lib "MasterRD.dll" (ByVal icdev As Short, ByVal block As Byte, ByRef buff As Byte, ByRef pLen As Byte) As Integer
    Public Declare Function rf_M1_write Lib "MasterRD.dll" (ByVal icdev As Short, ByVal block As Byte, ByRef buff As Byte) As Integer

    Public Declare Function rf_halt Lib "MasterRD.dll" (ByVal icdev As Short) As Integer
    Public Declare Function rf_light Lib "MasterRD.dll" (ByVal icdev As Short, ByVal ccol As Integer) As Integer
    Public Declare Function rf_beep Lib "MasterRD.dll" (ByVal icdev As Short, ByVal Bbeep As Integer) As Integer


End Module
