' Accepts TCP clients on a port, 10888 unless one is given, and writes each broadcast message as
' an ASCII line ending in CRLF to the clients in its list. The listener binds in the constructor;
' StartAccepting runs AcceptLoop on a background thread that adds clients to a shared list, which
' Broadcast and StopAccepting use under the same lock.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Public NotInheritable Class TcpBroadcaster

    Private _listener As TcpListener
    Private _clients As List(Of TcpClient)
    Private _acceptThread As Thread
    Private _port As Integer = 10888
    Private _syncRoot As Object = New Object()

    Public Sub New()
        Me.Initialize()
    End Sub

    Public Sub New(ByVal port As Integer)
        Me._port = port
        Me.Initialize()
    End Sub

    Private Sub Initialize()
        Me._listener = New TcpListener(IPAddress.Any, Me._port)
        Me._listener.Start()
        Me._clients = New List(Of TcpClient)()
    End Sub

    Public Sub StartAccepting()
        Me._acceptThread = New Thread(New ThreadStart(AddressOf Me.AcceptLoop))
        Me._acceptThread.IsBackground = True
        Me._acceptThread.Start()
    End Sub

    Public Sub StopAccepting()
        If Me._acceptThread IsNot Nothing Then
            If Me._acceptThread.ThreadState <> ThreadState.Aborted Then
                ' Abort raises ThreadAbortException in AcceptLoop, which its Catch blocks turn
                ' into a quiet exit.
                Me._acceptThread.Abort()
            End If
        End If
        Me._listener.Stop()
        SyncLock Me._syncRoot
            Me._clients.ForEach(Sub(c As TcpClient) c.Close())
            Me._clients.Clear()
        End SyncLock
    End Sub

    Private Sub AcceptLoop()
        Dim client As TcpClient
        Try
            Do
                Try
                    client = Me._listener.AcceptTcpClient()
                    ' A write to a stalled client waits up to 1000 ms, during which Broadcast
                    ' still holds the lock.
                    client.SendTimeout = 1000
                    ' Disconnected clients are closed and removed by Broadcast.
                    SyncLock Me._syncRoot
                        Me._clients.Add(client)
                    End SyncLock
                Catch ex As ThreadAbortException
                    Return
                Catch ex As Exception
                End Try
            Loop
        Catch ex As ThreadAbortException
        End Try
    End Sub

    Public Sub Broadcast(ByVal message As String)
        Dim data As Byte() = Encoding.ASCII.GetBytes(message & vbCrLf)
        Dim i As Integer = 0
        SyncLock Me._syncRoot
            ' The index advances only when the client stays, because RemoveAt shifts the next
            ' client into slot i.
            While i < Me._clients.Count
                Try
                    ' Connected reflects the last I/O, so a dropped peer is usually removed only
                    ' on a later broadcast after a write to it failed; write errors are swallowed.
                    If Me._clients(i).Connected Then
                        Me._clients(i).GetStream().Write(data, 0, data.Length)
                    Else
                        Me._clients(i).Close()
                        Me._clients.RemoveAt(i)
                        Continue While
                    End If
                Catch ex As IOException
                Catch ex As SocketException
                Catch ex As Exception
                End Try
                i += 1
            End While
        End SyncLock
    End Sub
End Class
