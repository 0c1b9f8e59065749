' Stand-in for the SIAGF site, so that Form1 can log in and query ruts on this machine. It serves
' on 127.0.0.1 at the port given on its command line, from the users and beneficiaries in
' siagf.txt beside it, the pages that Form1 reads: login, query form and result. A second argument
' gives the seconds a session lasts from its login, as the site's sessions expire; without it they
' never end.
Imports System.Collections.Generic
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Web

Module Siagf
    Private ReadOnly usuarios As New List(Of String())
    Private ReadOnly causantes As New Dictionary(Of String, StringBuilder)
    Private ReadOnly sesiones As New Dictionary(Of String, DateTime)
    Private duracion As TimeSpan = TimeSpan.MaxValue
    Private ReadOnly conSesion As String() = {"/siagf/ea/inicio.jsp", "/siagf/parte4_1/consulta/consultaCausante.jsp", "/siagf/parte4_1/consulta/procConsultaCausante.jsp"}

    Sub Main(ByVal args As String())
        Dim ultimo As StringBuilder = Nothing
        If args.Length > 1 Then duracion = TimeSpan.FromSeconds(args(1))
        For Each linea As String In File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "siagf.txt"))
            Dim campos As String() = linea.Split(ControlChars.Tab)
            Select Case campos(0)
                Case "usuario"
                    usuarios.Add(campos)
                Case "causante"
                    If Not causantes.ContainsKey(campos(1)) Then causantes(campos(1)) = New StringBuilder
                    ultimo = causantes(campos(1))
                    ultimo.Append("<tr>" & Celda("<input type=""checkbox"">"))
                    For c As Integer = 1 To 12
                        ' Columns 1, 2, 8, 9 and 12 carry their text in a link or a tooltip.
                        Select Case c
                            Case 1, 2
                                ultimo.Append(Celda("<a href=""javascript:consCausante('" & campos(c) & "')"">" & campos(c) & "</a>"))
                            Case 8, 9, 12
                                ultimo.Append(Celda("<div align=""center"" onmouseover=""Tip('" & campos(c) & "')"">" & campos(c) & "</div>"))
                            Case Else
                                ultimo.Append(Celda(campos(c)))
                        End Select
                    Next
                    ultimo.Append(Celda("Ver") & "</tr>" & vbLf)
                Case "periodo"
                    ultimo.Append("<tr><td></td><td colspan=""13""><table><tr>")
                    For c As Integer = 1 To 3
                        ultimo.Append("<td width=""17%"">" & campos(c) & "</td>")
                    Next
                    ultimo.Append("</tr></table></td></tr>" & vbLf)
            End Select
        Next

        Dim servidor As New HttpListener
        servidor.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        servidor.Start()
        Console.WriteLine("SIAGF stand-in on http://127.0.0.1:" & args(0))
        While True
            Dim contexto As HttpListenerContext = servidor.GetContext()
            Try
                Atiende(contexto.Request, contexto.Response)
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
                contexto.Response.StatusCode = 500
            End Try
            contexto.Response.Close()
        End While
    End Sub

    ''' <summary>The class name starts 45 characters before the cell's text, as Form1 reads it.</summary>
    Private Function Celda(ByVal texto As String) As String
        Return "<td class=""tbColorLinCeldaFdoBlca"" align=""right"" nowrap>" & texto & "</td>"
    End Function

    Private Sub Atiende(ByVal pedido As HttpListenerRequest, ByVal respuesta As HttpListenerResponse)
        Dim formulario As New Specialized.NameValueCollection
        If pedido.HttpMethod = "POST" Then
            Using lector As New StreamReader(pedido.InputStream, pedido.ContentEncoding)
                formulario = HttpUtility.ParseQueryString(lector.ReadToEnd())
            End Using
        End If
        Dim sesion As Cookie = pedido.Cookies("JSESSIONID")
        Dim conectado As Boolean = sesion IsNot Nothing AndAlso sesiones.ContainsKey(sesion.Value) AndAlso DateTime.Now - sesiones(sesion.Value) < duracion
        Console.WriteLine(pedido.HttpMethod & " " & pedido.Url.PathAndQuery)
        ' Without a live session these pages give the login page, which lacks their fields.
        If Not conectado AndAlso conSesion.Contains(pedido.Url.AbsolutePath) Then
            respuesta.Redirect("/siagf/index.jsp")
            Return
        End If

        Select Case pedido.Url.AbsolutePath
            Case "/siagf/", "/siagf/index.jsp"
                Pagina(respuesta, "<p>" & HttpUtility.HtmlEncode(pedido.QueryString("messError")) & "</p>" &
                       "<form method=""post"" action=""/siagf/ea/login.jsp"">" &
                       "<input type=""text"" name=""txtEaCode"" id=""txtEaCode"">" &
                       "<input type=""text"" name=""txtLogin"" id=""txtLogin"">" &
                       "<input type=""password"" name=""txtPass"" id=""txtPass"">" &
                       "<input type=""image"" name=""imageField"" id=""imageField"" alt=""Ingresar""></form>")
            Case "/siagf/ea/login.jsp"
                For Each usuario As String() In usuarios
                    If usuario(1) = formulario("txtEaCode") AndAlso usuario(2) = formulario("txtLogin") AndAlso usuario(3) = formulario("txtPass") Then
                        Dim nueva As String = Guid.NewGuid().ToString("N")
                        sesiones.Add(nueva, DateTime.Now)
                        respuesta.AppendHeader("Set-Cookie", "JSESSIONID=" & nueva & "; Path=/siagf")
                        respuesta.Redirect("/siagf/ea/inicio.jsp")
                        Return
                    End If
                Next
                respuesta.Redirect("/siagf/index.jsp?messError=" & Uri.EscapeUriString("El nombre de usuario y/o la clave ingresada no es correcta"))
            Case "/siagf/ea/inicio.jsp"
                Pagina(respuesta, "<p>Bienvenido</p>")
            Case "/siagf/parte4_1/consulta/consultaCausante.jsp"
                Pagina(respuesta, "<form method=""post"" action=""procConsultaCausante.jsp"">" &
                       "<input type=""text"" name=""txtRut"" id=""txtRut"">" &
                       "<input type=""submit"" name=""busq"" id=""busq"" value=""Buscar""></form>")
            Case "/siagf/parte4_1/consulta/procConsultaCausante.jsp"
                Dim rut As String = formulario("txtRut")
                If rut Is Nothing OrElse Not causantes.ContainsKey(rut) Then
                    Pagina(respuesta, "<p>El causante " & HttpUtility.HtmlEncode(rut) & " no existe.</p>")
                Else
                    Pagina(respuesta, "<table>" & vbLf & causantes(rut).ToString & "</table>")
                End If
            Case Else
                respuesta.StatusCode = 404
        End Select
    End Sub

    Private Sub Pagina(ByVal respuesta As HttpListenerResponse, ByVal cuerpo As String)
        Dim datos As Byte() = Encoding.UTF8.GetBytes("<html><head><title>SIAGF</title></head><body>" & vbLf & cuerpo & vbLf & "</body></html>")
        respuesta.ContentType = "text/html; charset=utf-8"
        respuesta.OutputStream.Write(datos, 0, datos.Length)
    End Sub
End Module
