Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Démarre le serveur web de remplacement (stubs/ServeurWeb) sur un port libre de 127.0.0.1, fait
''' pointer les réglages des urls sur lui, et l'arrête à la fin.
''' </summary>
Public Class ServeurWebFixture
    Implements IDisposable

    Private ReadOnly _Processus As Process
    Private ReadOnly _Requetes As New List(Of String)
    Public ReadOnly Adresse As String

    Public Sub New()
        ' Binding a listener to port 0 lets the system choose a free port, which is then released
        ' for the server to use.
        Dim _Port = PortLibre()
        Adresse = "http://127.0.0.1:" & _Port & "/"
        Dim _Exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ServeurWeb.exe")
        ' Under Mono the executable is launched through mono with its quoted path; otherwise it
        ' starts directly with the port as argument.
        Dim _Info = If(Type.GetType("Mono.Runtime") Is Nothing, New ProcessStartInfo(_Exe, _Port.ToString()), New ProcessStartInfo("mono", """" & _Exe & """ " & _Port))
        _Info.UseShellExecute = False
        ' Standard output carries both the "pret" handshake and, afterwards, one line per request
        ' received.
        _Info.RedirectStandardOutput = True
        _Processus = Process.Start(_Info)
        ' Blocks until the server's first line. Anything other than "pret", including Nothing at
        ' the end of the stream, stops the setup.
        If _Processus.StandardOutput.ReadLine() <> "pret" Then Throw New InvalidOperationException("serveur web non démarré")
        ' This thread drains the rest of stdout into _Requetes so ARecu can poll it; being a
        ' background thread, it does not keep the test process alive.
        Dim _Lecture As New Threading.Thread(
            Sub()
                Dim _Ligne = _Processus.StandardOutput.ReadLine()
                While _Ligne IsNot Nothing
                    ' The same lock is taken by ARecu, which reads the list while this thread
                    ' appends to it.
                    SyncLock _Requetes
                        _Requetes.Add(_Ligne)
                    End SyncLock
                    _Ligne = _Processus.StandardOutput.ReadLine()
                End While
            End Sub)
        _Lecture.IsBackground = True
        _Lecture.Start()
        ' Process-wide URL templates pointing at the local server; the {0} and {1} placeholders
        ' are left for the code under test to fill.
        Environment.SetEnvironmentVariable("BELDATIA_URL_REPORTING", Adresse & "reporting?{0}graphique={1}")
        Environment.SetEnvironmentVariable("GFXGATEWAY_URL_REQUETES", Adresse & "attestation/")
    End Sub

    ''' <summary>Vrai dès que le serveur a écrit cette requête (« méthode chemin »), faux après 5 s.</summary>
    Public Function ARecu(ByVal ipRequete As String) As Boolean
        ' 50 tries 100 ms apart give the 5 s limit.
        For i = 1 To 50
            SyncLock _Requetes
                If _Requetes.Contains(ipRequete) Then Return True
            End SyncLock
            Threading.Thread.Sleep(100)
        Next
        Return False
    End Function

    Public Shared Function PortLibre() As Integer
        Dim _Ecoute As New TcpListener(IPAddress.Loopback, 0)
        _Ecoute.Start()
        Dim _Port = DirectCast(_Ecoute.LocalEndpoint, IPEndPoint).Port
        _Ecoute.Stop()
        Return _Port
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' WaitForExit ensures the process has ended before its handle is released; closing stdout
        ' also ends the reading thread's loop.
        _Processus.Kill()
        _Processus.WaitForExit()
        _Processus.Dispose()
    End Sub
End Class
