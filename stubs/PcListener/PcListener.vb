' Stand-in for the stand-in PC's SMB service: listens on TCP port 445 at 0.0.0.0 (or the address
' given as the first argument), accepts each connection and closes it, until killed. The lookup
' only checks that the port answers.
Module PcListener
    Sub Main(args As String())
        Dim listener As New System.Net.Sockets.TcpListener(System.Net.IPAddress.Parse(If(args.Length > 0, args(0), "0.0.0.0")), 445)
        listener.Start()
        Do
            listener.AcceptTcpClient().Close()
        Loop
    End Sub
End Module
