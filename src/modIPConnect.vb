' Runs a TCP server that answers license queries. ListenToNewConnection blocks accepting clients
' on a configured port and hands each connection to its own thread running ListenToConnection.
' Every message received triggers a license check and a one-line reply. StopStreamServer sets a
' shared flag and closes the last accepted client, the last started thread and the listener;
' stopping the listener makes the blocking accept throw, which the empty Catch turns into a normal
' exit.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.IO

Module modIPConnect

    '----------------------------------------------------------------------------------------------------
    'Purpose : Implements the ListenerThread. This starts up a new thread for each client that requests
    '          a connection.
    '----------------------------------------------------------------------------------------------------

    Private client As New TcpClient

    Public Sub ListenToNewConnection()
        Dim localAdd As Net.IPEndPoint

        ' The port is read through Bechwin_Eintrag with the section, key and value "1009", and the
        ' listener binds on every IPv4 address.
        localAdd = New Net.IPEndPoint(System.Net.IPAddress.Any, Bechwin_Eintrag("Softwareschutz", "ServerPort-BIM", "1009"))
        server = New TcpListener(localAdd)
        server.Start()
        Try

            While True
                ' Only the newest connection is kept here, so StopStreamServer closes that one
                ' alone.
                client = server.AcceptTcpClient()
                Dim conn As New Connection
                conn.stream = client.GetStream
                conn.streamr = New StreamReader(conn.stream)
                conn.streamw = New StreamWriter(conn.stream)
                ' conAnswer likewise remembers only the most recently started thread.
                conAnswer = New System.Threading.Thread(AddressOf ListenToConnection)
                conAnswer.start(conn)
            End While
        Catch
        End Try
    End Sub

    Private Structure Connection
        Public stream As NetworkStream
        Public streamw As StreamWriter
        Public streamr As StreamReader
    End Structure

    '----------------------------------------------------------------------------------------------------
    'Purpose : Waits for a message from the client. When a message arrives, the result of the license
    '          check is sent back to the client
    '----------------------------------------------------------------------------------------------------
    Private Sub ListenToConnection(ByVal c As Connection)
        ' The array has 1025 bytes; its content is never inspected, so any nonzero read counts as
        ' a request.
        Dim myReadBuffer(1024) As Byte
        Dim receive As Integer
        Dim answer As String = ""

        Try
            receive = c.stream.Read(myReadBuffer, 0, myReadBuffer.Length())
            ' Read returns 0 once the client closes its side, which ends this connection's thread.
            While receive <> 0
                If (bClose = True) Then
                    c.stream.Close()
                    Exit While
                End If

                If (checklicense(answer, False) = False) Then
                    answer = False
                Else
                    ' The success reply is "True", then Chr(143) as a separator, then the text
                    ' checklicense left in answer; a failed check sends just "False".
                    answer = True & Chr(143) & answer
                End If
                c.streamw.WriteLine(answer)
                c.streamw.Flush()

                receive = c.stream.Read(myReadBuffer, 0, myReadBuffer.Length())
            End While
        Catch
        End Try
    End Sub

    Private server As TcpListener
    Private bClose As Boolean
    Private conAnswer
    Public Sub StopStreamServer()
        ' Connection threads test this flag only after their next message arrives.
        bClose = True
        If Not IsNothing(client) Then
            client.Close()
        End If
        If Not IsNothing(conAnswer) Then
            conAnswer.abort()
        End If
        If Not IsNothing(server) Then
            server.Stop()
        End If
    End Sub

End Module
