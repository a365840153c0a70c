''' <summary>
''' Checks that a PC answers on a TCP port: Connect opens a connection within the timeout and
''' closes it again. It throws when the connection fails or the timeout passes.
''' </summary>
Public Class cliConnector
    Public Sub Connect(endpoint As System.Net.IPEndPoint, timeoutMs As Integer)
        Using client As New System.Net.Sockets.TcpClient(endpoint.AddressFamily)
            Dim attempt = client.ConnectAsync(endpoint.Address, endpoint.Port)
            Try
                If Not attempt.Wait(timeoutMs) Then
                    Throw New TimeoutException("No answer from " & endpoint.ToString() & " within " & timeoutMs & " ms.")
                End If
            Catch ex As AggregateException
                Throw ex.InnerException
            End Try
        End Using
    End Sub
End Class
