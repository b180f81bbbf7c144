' Stand-in for the cloud server that ReaderToCloud sends its badges to. It serves HTTP on 127.0.0.1 at the
' port given first on its command line; the accounts follow as pairs of login and password:
'   mono CloudServer.exe 8080 Mario segreto
' "vps.php?ReaderToCloud^login^password^badge^" with a known account is recorded on standard output
' (time, login, badge) and answered OK; any other request is answered "Accesso negato" and not recorded.
Imports System.Net

Module CloudServer
    Sub Main(args As String())
        Dim accounts As New Dictionary(Of String, String)
        For i = 1 To args.Length - 2 Step 2
            accounts(args(i)) = args(i + 1)
        Next
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        listener.Start()
        Do
            Dim context = listener.GetContext()
            Dim fields = Uri.UnescapeDataString(context.Request.Url.PathAndQuery).Split("^"c)
            Dim answer = "Accesso negato"
            If fields.Length = 5 AndAlso fields(0) = "/vps.php?ReaderToCloud" AndAlso accounts.ContainsKey(fields(1)) AndAlso accounts(fields(1)) = fields(2) Then
                Console.WriteLine(Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & fields(1) & " " & fields(3))
                answer = "OK"
            End If
            Dim bytes = Text.Encoding.UTF8.GetBytes(answer)
            context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            context.Response.Close()
        Loop
    End Sub
End Module
