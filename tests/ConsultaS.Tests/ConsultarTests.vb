Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Xunit

''' <summary>
''' Loading a file, querying its ruts and stopping a run, as a user does them: ConsultaS as its own
''' process under the X display, driven with xdotool, against the SIAGF stand-in (stubs/Siagf) on a
''' free port.
''' </summary>
Public Class ConsultarTests
    Implements IDisposable

    Private ReadOnly carpeta As String = AppDomain.CurrentDomain.BaseDirectory
    ''' <summary>
    ''' Each test instance gets a fresh folder. It serves as HOME for ConsultaS and holds the copied
    ''' program, and Dispose deletes it with all its contents.
    ''' </summary>
    Private ReadOnly casa As String = Path.Combine(Path.GetTempPath(), "consultas-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly escritorio As String = Path.Combine(casa, "Desktop")
    Private ReadOnly pedidos As New List(Of String)
    Private siagf As Process
    Private ReadOnly puerto As Integer = PuertoLibre()
    Private programa As Process
    Private idVentana As String

    Public Sub New()
        Directory.CreateDirectory(escritorio)
        Sirve(puerto)
    End Sub

    ''' <summary>Starts the SIAGF stand-in on this port, with any further arguments, and waits for its login page.</summary>
    Private Sub Sirve(ByVal puertoSiagf As Integer, Optional ByVal argumentos As String = "")
        ' The extra arguments are appended without a separator, so a caller supplies its own
        ' leading space, as " 1" does in ExpiredSessionLogsInAgain.
        siagf = Inicia("mono", "Siagf.exe " & puertoSiagf & argumentos, carpeta)
        AddHandler siagf.OutputDataReceived, Sub(s, e)
                                                 SyncLock pedidos
                                                     If e.Data IsNot Nothing Then pedidos.Add(e.Data)
                                                 End SyncLock
                                             End Sub
        siagf.BeginOutputReadLine()
        ' Readiness is proven by the login page's txtEaCode field. Until the listener is up, the
        ' download throws, and that counts as not ready yet.
        Espera(Function()
                   Try
                       Return New WebClient().DownloadString("http://127.0.0.1:" & puertoSiagf & "/siagf/").Contains("txtEaCode")
                   Catch
                       Return False
                   End Try
               End Function)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' programa stays Nothing when a test fails before Abre, and it has already exited when
        ' Cierra succeeded.
        If programa IsNot Nothing AndAlso Not programa.HasExited Then programa.Kill()
        siagf.Kill()
        Directory.Delete(casa, True)
    End Sub

    Private Shared Function PuertoLibre() As Integer
        Dim oyente As New TcpListener(IPAddress.Loopback, 0)
        oyente.Start()
        PuertoLibre = CType(oyente.LocalEndpoint, IPEndPoint).Port
        oyente.Stop()
    End Function

    Private Shared Function Inicia(ByVal archivo As String, ByVal argumentos As String, ByVal directorio As String) As Process
        Dim inicio As New ProcessStartInfo(archivo, argumentos) With {.WorkingDirectory = directorio, .UseShellExecute = False, .RedirectStandardOutput = True}
        Return Process.Start(inicio)
    End Function

    Private Shared Function Ejecuta(ByVal archivo As String, ByVal argumentos As String) As String
        Dim proceso As Process = Inicia(archivo, argumentos, Path.GetTempPath())
        ' All output is read before WaitForExit, so a child that writes a lot cannot stall on its
        ' pipe while this side waits for it to exit.
        Dim salida As String = proceso.StandardOutput.ReadToEnd()
        proceso.WaitForExit()
        Return salida.Trim()
    End Function

    Private Shared Sub Espera(ByVal condicion As Func(Of Boolean))
        ' The condition is polled every 200 ms. After 60 s, Assert.True fails the test with "timed
        ' out" instead of hanging it.
        Dim limite As DateTime = DateTime.Now.AddSeconds(60)
        While Not condicion()
            Assert.True(DateTime.Now < limite, "timed out")
            Thread.Sleep(200)
        End While
    End Sub

    Private Shared Function BuscaVentana(ByVal nombre As String) As String
        ' xdotool prints one window id per line for each match of the name pattern, and only the
        ' first is kept. No match gives an empty string, which the callers test for.
        Return Ejecuta("xdotool", "search --name """ & nombre & """").Split(ControlChars.Lf)(0)
    End Function

    Private Function Consultas() As Integer
        SyncLock pedidos
            Return pedidos.FindAll(Function(p) p.Contains("procConsultaCausante")).Count
        End SyncLock
    End Function

    ''' <summary>Starts ConsultaS with both hosts set, as the built config sets them, and waits for its window.</summary>
    Private Sub Abre(ByVal produccion As String, ByVal qa As String, ByVal ParamArray ruts As String())
        Dim aplicacion As String = Path.Combine(casa, "app")
        Directory.CreateDirectory(aplicacion)
        ' Working from a private copy lets each test rewrite the config without touching the built
        ' one.
        For Each archivo As String In Directory.GetFiles(carpeta, "*.dll").Concat({Path.Combine(carpeta, "ConsultaS.exe")})
            File.Copy(archivo, Path.Combine(aplicacion, Path.GetFileName(archivo)))
        Next
        File.WriteAllText(Path.Combine(aplicacion, "ConsultaS.exe.config"),
                          File.ReadAllText(Path.Combine(carpeta, "ConsultaS.exe.config")).Replace("http://127.0.0.1:8080", produccion).Replace("http://127.0.0.1:8081", qa))
        File.WriteAllLines(Path.Combine(escritorio, "ruts.txt"), ruts)
        Dim inicio As New ProcessStartInfo("mono", "ConsultaS.exe") With {.WorkingDirectory = aplicacion, .UseShellExecute = False}
        ' With HOME set to casa, the desktop that ConsultaS and its Open dialog use is escritorio,
        ' where the tests write ruts.txt and read ConsultaS0.txt and ConsultaS1.txt.
        inicio.EnvironmentVariables("HOME") = casa
        ' MONO_IOMAP=all lets Mono map Windows-style paths, with backslashes or mismatched case,
        ' onto the file system.
        inicio.EnvironmentVariables("MONO_IOMAP") = "all"
        programa = Process.Start(inicio)
        Espera(Function() BuscaVentana("ConsultaS 2022-2 v1.8") <> "")
        idVentana = BuscaVentana("ConsultaS 2022-2 v1.8")
        ' The pause gives the form time to finish drawing before the first click lands on it.
        Thread.Sleep(1000)
    End Sub

    ''' <summary>Clicks a point given in Form1's designer coordinates, scaled to the window as shown.</summary>
    Private Sub Clic(ByVal x As Integer, ByVal y As Integer)
        Dim g As Match = Regex.Match(Ejecuta("xdotool", "getwindowgeometry --shell " & idVentana), "X=(\d+)\s+Y=(\d+)\s+WIDTH=(\d+)\s+HEIGHT=(\d+)")
        ' 428×355 are treated as the designer's size and scaled to the real window. For example, a
        ' window at X=100 that is 856 wide maps x=63 to 100 + 63·856/428 = 226.
        Dim px As Integer = g.Groups(1).Value + x * g.Groups(3).Value / 428
        Dim py As Integer = g.Groups(2).Value + y * g.Groups(4).Value / 355
        Ejecuta("xdotool", "mousemove " & px & " " & py)
        Thread.Sleep(300)
        Ejecuta("xdotool", "click 1")
        Thread.Sleep(300)
    End Sub

    ''' <summary>Waits for a window and gives it the keyboard, as a click on it would; Xvfb runs no window manager to do it.</summary>
    Private Shared Sub Enfoca(ByVal nombre As String)
        Espera(Function() BuscaVentana(nombre) <> "")
        Thread.Sleep(500)
        Ejecuta("xdotool", "windowfocus " & BuscaVentana(nombre))
        Thread.Sleep(300)
    End Sub

    Private Shared Sub Escribe(ByVal texto As String)
        ' The text goes onto the command line unquoted, so each call types a single word.
        Ejecuta("xdotool", "type --delay 30 " & texto)
    End Sub

    ''' <summary>Cargar archivo, ruts.txt in the dialog (which opens on the desktop), then the three boxes and Consultar.</summary>
    Private Sub Consulta(ByVal clave As String, ByVal produccion As Boolean)
        Clic(63, 296)
        Enfoca("^Open$")
        Escribe("ruts.txt")
        Ejecuta("xdotool", "key Return")
        ' The pause lets the dialog close and the file load before the boxes are filled.
        Thread.Sleep(800)
        Clic(142, 86)
        Escribe("10106")
        Clic(142, 146)
        Escribe("prueba1")
        Clic(142, 204)
        Escribe(clave)
        ' Clearing the Produccion box switches the program to the QA host, as
        ' ProduccionSwitchesHost shows on the form.
        If Not produccion Then Clic(335, 209)
        Clic(200, 296)
    End Sub

    ''' <summary>Waits for the closing message, answers it and waits for the program to end.</summary>
    Private Sub Cierra()
        ' The anchored pattern matches only the message box titled exactly ConsultaS, not the main
        ' window "ConsultaS 2022-2 v1.8".
        Enfoca("^ConsultaS$")
        Ejecuta("xdotool", "key Return")
        Espera(Function() programa.HasExited)
    End Sub

    <Fact>
    Public Sub ConsultarWritesOneLinePerPeriodRow()
        Abre("http://127.0.0.1:" & puerto, "http://127.0.0.1:1", "12.345.678-5", "   ", "12345678-6", "11111111-1")
        Consulta("clave1", True)
        Cierra()
        Dim lineas As String() = File.ReadAllLines(Path.Combine(escritorio, "ConsultaS0.txt"))
        ' The expected count is 1 header + 5 lines for the known rut + 1 line each for the other
        ' three ruts = 9.
        Assert.Equal(9, lineas.Length)
        Assert.StartsWith("Rut Causante" & vbTab & "Rut Beneficiario", lineas(0))
        ' The rut is written without its dots. The final "A" matches fffecha(202202, "1 -
        ' 398.443") in FormTests.
        Assert.Equal(String.Join(vbTab, "12345678-5", "21234567-0", "Jose Muñoz Soto", "01/03/2022", "01/02/2022", "31/12/2022", "Caja Los Andes",
                                 "Asignacion Familiar", "Hijo", "76543210-3", "Comercial Sur Ltda.", "Vigente", "202202", "1 - 398.443", "15597", "A"), lineas(1))
        Assert.EndsWith(vbTab & "202201" & vbTab & "366.988 - 536.023" & vbTab & "9571" & vbTab & "B", lineas(2))
        Assert.StartsWith("12345678-5" & vbTab & "22345678-1" & vbTab & "Maria Muñoz Soto", lineas(4))
        Assert.EndsWith(vbTab & "2015" & vbTab & "1 - 252.882" & vbTab & "7744" & vbTab & "A", lineas(5))
        ' The blank line keeps its place in the output, with an empty rut column.
        Assert.Equal(vbTab & "Rut incorrecto.", lineas(6))
        Assert.Equal("12345678-6" & vbTab & "Rut incorrecto.", lineas(7))
        Assert.Equal("11111111-1" & vbTab & "Causante no existe", lineas(8))
    End Sub

    ''' <summary>Sessions last one second, so some searches land on the login page; those ruts are queried again after a new login.</summary>
    <Fact>
    Public Sub ExpiredSessionLogsInAgain()
        siagf.Kill()
        Dim breve As Integer = PuertoLibre()
        Sirve(breve, " 1")
        ' With one-second sessions and 100 searches, some searches reach the login page and force
        ' a new login.
        Abre("http://127.0.0.1:" & breve, "http://127.0.0.1:1", Enumerable.Repeat("12345678-5", 100).ToArray())
        Consulta("clave1", True)
        Cierra()
        ' 100 ruts × 5 lines + 1 header = 501, so each rut was written exactly once, including
        ' those retried after logging in again.
        Assert.Equal(501, File.ReadAllLines(Path.Combine(escritorio, "ConsultaS0.txt")).Length)
    End Sub

    <Fact>
    Public Sub WrongPasswordWritesNoFile()
        Abre("http://127.0.0.1:" & puerto, "http://127.0.0.1:1", "12345678-5")
        Consulta("mala", True)
        Enfoca("^ConsultaS$")
        ' This answers the program's message after the failed login.
        Ejecuta("xdotool", "key Return")
        Assert.Contains(pedidos, Function(p) p.Contains("messError=El%20nombre%20de%20usuario%20y/o"))
        Assert.Equal(0, Consultas())
        Assert.False(File.Exists(Path.Combine(escritorio, "ConsultaS0.txt")))
    End Sub

    ''' <summary>
    ''' Production points at a closed port and QA at the stand-in, so rows prove the QA host was
    ''' used. ConsultaS0.txt exists already, so the run writes ConsultaS1.txt.
    ''' </summary>
    <Fact>
    Public Sub ClosingDuringRunStopsAfterCurrentRut()
        ' Because ConsultaS0.txt already exists, the run must write ConsultaS1.txt.
        File.WriteAllText(Path.Combine(escritorio, "ConsultaS0.txt"), "")
        Abre("http://127.0.0.1:1", "http://127.0.0.1:" & puerto, Enumerable.Repeat("12345678-5", 300).ToArray())
        Consulta("clave1", False)
        ' Waiting for at least three searches makes the close arrive in the middle of the run.
        Espera(Function() Consultas() >= 3)
        ' There is no window manager under Xvfb, so python-xlib sends the WM_DELETE_WINDOW message
        ' that a close button would send.
        Ejecuta("/usr/bin/python3", "-c ""import sys; from Xlib import display, protocol, X; d = display.Display(); w = d.create_resource_object('window', int(sys.argv[1])); " &
                "w.send_event(protocol.event.ClientMessage(window=w, client_type=d.intern_atom('WM_PROTOCOLS'), data=(32, [d.intern_atom('WM_DELETE_WINDOW'), X.CurrentTime, 0, 0, 0]))); d.flush()"" " & idVentana)
        Espera(Function() BuscaVentana("^ConsultaS$") <> "")
        ' The main window keeps the same id while the message shows, so closing did not end the
        ' program at once.
        Assert.Equal(idVentana, BuscaVentana("ConsultaS 2022-2 v1.8"))
        Cierra()
        Dim lineas As String() = File.ReadAllLines(Path.Combine(escritorio, "ConsultaS1.txt"))
        ' Each search counted wrote its 5 lines, so the rut in progress was finished before
        ' stopping. At most 299 searches means the run stopped before the end of the 300 ruts.
        Assert.Equal(Consultas() * 5 + 1, lineas.Length)
        Assert.InRange(Consultas(), 3, 299)
    End Sub
End Class
