Imports System.Diagnostics
Imports System.IO
Imports System.Net.Sockets
Imports Xunit

''' <summary>
''' Starts the stand-in Telrolin server (stubs/telrolin_server.py) on a free loopback port, points
''' the library's settings at it, and stops it when the tests end.
''' </summary>
Public Class StandInServer
    Implements IDisposable

    Public Shared ReadOnly Port As Integer = FreePort()
    Public Const ApiKey As String = "PARTNER-KEY-0001"
    Private ReadOnly _Process As Process

    Public Sub New()
        ' Under Mono the test host has no entry assembly, so application settings come from no
        ' configuration file: the service addresses are pointed at the stand-in here instead.
        Global.EVROVAN.My.MySettings.Default("XmlRpcUrl") = String.Format("http://127.0.0.1:{0}/Xmlrpc/rpc", Port)
        Global.EVROVAN.My.MySettings.Default("RestBaseUrl") = String.Format("http://127.0.0.1:{0}/Rest/1/", Port)
        Dim root = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(root, "stubs", "telrolin_server.py"))
            root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        _Process = Process.Start(New ProcessStartInfo("python3", String.Format("""{0}"" --port {1}", Path.Combine(root, "stubs", "telrolin_server.py"), Port)) With {.UseShellExecute = False})
        For attempt = 1 To 100
            Try
                Using client As New TcpClient("127.0.0.1", Port)
                    Return
                End Using
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Throw New InvalidOperationException("The stand-in server did not start.")
    End Sub

    Private Shared Function FreePort() As Integer
        Dim listener As New TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim free = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
        Return free
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not _Process.HasExited Then _Process.Kill()
    End Sub
End Class

''' <summary>The tests of an assembly share one stand-in server.</summary>
<CollectionDefinition("server")>
Public Class ServerCollection
    Implements ICollectionFixture(Of StandInServer)
End Class

''' <summary>Waits for one Completed event and keeps its arguments.</summary>
Public Class Completion(Of T)
    Private ReadOnly _Done As New Threading.ManualResetEvent(False)
    Private _Args As T

    Public Sub Handler(ByVal sender As Object, ByVal e As T)
        _Args = e
        _Done.Set()
    End Sub

    ''' <summary>A Completion hooked to the named Completed event of the service.</summary>
    Public Shared Function [On](ByVal service As Object, ByVal eventName As String) As Completion(Of T)
        Dim completion As New Completion(Of T)
        Dim info = service.GetType().GetEvent(eventName)
        info.AddEventHandler(service, [Delegate].CreateDelegate(info.EventHandlerType, completion, "Handler"))
        Return completion
    End Function

    Public Function Wait() As T
        If Not _Done.WaitOne(15000) Then Throw New TimeoutException("No Completed event was raised.")
        Return _Args
    End Function
End Class

''' <summary>A caller's cache in memory that counts the lookups it answers.</summary>
Public Class CountingCache
    Implements Global.EVROVAN.Services.ICacheAdapter
    Private ReadOnly _Items As New Concurrent.ConcurrentDictionary(Of String, Object)
    Public Hits As Integer

    Public Function GetData(Of T)(ByVal key As String) As T Implements Global.EVROVAN.Services.ICacheAdapter.GetData
        Dim value As Object = Nothing
        If Not _Items.TryGetValue(key, value) Then Return Nothing
        Threading.Interlocked.Increment(Hits)
        Return CType(value, T)
    End Function

    Public Sub SetData(Of T)(ByVal key As String, ByVal value As T) Implements Global.EVROVAN.Services.ICacheAdapter.SetData
        _Items(key) = value
    End Sub
End Class
