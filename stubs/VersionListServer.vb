' Stand-in for the server of the versions list (clsUpdate.VersionFile), which can't be reached from
' here: answers every HTTP request on 127.0.0.1, on a free port, with the versions text it is given,
' written in the parts it is given with a pause between them, until it is disposed. Point
' System.Net.WebRequest.DefaultWebProxy at Address to reach it.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Public Class VersionListServer
    Implements IDisposable
    Private ReadOnly Listener As New TcpListener(IPAddress.Loopback, 0)
    Private ReadOnly Response As New List(Of Byte())

    Public Sub New(ParamArray Parts() As String)
        Dim body() As Byte = Encoding.UTF8.GetBytes(String.Concat(Parts))
        ' HTTP/1.0, so the client does not try to reuse a connection that is closed after each answer.
        Dim head As String = $"HTTP/1.0 200 OK{vbCrLf}Content-Length: {body.Length}{vbCrLf}{vbCrLf}"
        ' The head goes out with the first part, so a list given in one part is written at once.
        Response.AddRange(Parts.Select(Function(part, i) Encoding.UTF8.GetBytes(If(i = 0, head, "") & part)))
        Listener.Start()
        Dim Serving As New Threading.Thread(AddressOf Serve) With {.IsBackground = True}
        Serving.Start()
    End Sub

    Public ReadOnly Property Address As String
        Get
            Return $"http://127.0.0.1:{CType(Listener.LocalEndpoint, IPEndPoint).Port}/"
        End Get
    End Property

    Private Sub Serve()
        Try
            While True
                Using client = Listener.AcceptTcpClient(), stream = client.GetStream()
                    Dim reader As New IO.StreamReader(stream)
                    ' The request's head ends with an empty line; its path is not looked at.
                    While reader.ReadLine() <> ""
                    End While
                    For Each part As Byte() In Response
                        If part IsNot Response(0) Then Threading.Thread.Sleep(50)
                        stream.Write(part, 0, part.Length)
                    Next
                End Using
            End While
        Catch ex As Exception
            ' Dispose stopped the listener.
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Listener.Stop()
    End Sub
End Class
