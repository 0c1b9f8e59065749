' Reads a text file of ruts, logs into the Siagf site with an in-code WebBrowser, queries each
' valid rut on the causante page, scrapes the result table and writes tab-separated rows to a new
' file on the Desktop. Button1 picks the input file and re-enables the credential boxes, and
' Button2 checks the credentials, calls conecta to log in, then loops over the lines through
' limpia, ValidaRut, the page navigation, limpiat, the cell parsing, mitad and fffecha. The field
' i is both the loop counter and a stop flag: Form1_FormClosing and a failed re-login set it to
' 10000000 so the For loop ends after the current rut. RutaSiagf and RutaSiagfLogin are shared by
' conecta and Button2, and CheckBox1 switches them between two settings.
Imports System.IO
Imports System.Array
Public Class Form1

    ''' <summary>
    ''' Path of the input file. Button1 sets it before enabling Button2, and Button2 reads the file
    ''' twice: once to count lines, once line by line.
    ''' </summary>
    Dim nombre As String
    ''' <summary>
    ''' One browser instance serves both conecta and the query loop, so the query pages load in
    ''' whatever session the last login left in it.
    ''' </summary>
    Dim WebBrowser1 As New WebBrowser
    ''' <summary>
    ''' Kept as a field rather than a loop local so Form1_FormClosing can see that a run is in
    ''' progress (i &gt; 0) and push it past the loop's upper bound to stop the run.
    ''' </summary>
    Dim i As Integer
    ''' <summary>
    ''' Base address of the site. Every page address used here is built from it at the moment of
    ''' use, so a change through CheckBox1 takes effect on the next navigation, even mid-run,
    ''' because DoEvents lets the checkbox handler run.
    ''' </summary>
    Dim RutaSiagf As String = My.Settings.RutaSiagf
    ''' <summary>
    ''' conecta treats login as successful only when the browser reaches exactly this address, so it
    ''' must be rebuilt whenever RutaSiagf changes, as CheckBox1 does.
    ''' </summary>
    Dim RutaSiagfLogin As String = RutaSiagf & "/siagf/ea/inicio.jsp"

    ''' <summary>
    ''' Lets the user choose the rut file; a valid choice enables the run button and clears the
    ''' credential boxes so they are entered again for each new file.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim openFile As New OpenFileDialog
        openFile.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.Desktop
        openFile.Filter = "Archivo de texto (*.txt)|*.txt"
        If openFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            nombre = openFile.FileName
            ' The comparison is case-sensitive, so a file ending in ".TXT" gets the message even
            ' though the dialog filter showed it.
            If nombre.Substring(nombre.Length - 4, 4) = ".txt" Then
                Button2.Enabled = True
                TextBox1.Text = ""
                TextBox2.Text = ""
                TextBox3.Text = ""
                TextBox1.Enabled = True
                TextBox2.Enabled = True
                TextBox3.Enabled = True
            Else
                MsgBox("Solo archivos de texto.")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs the whole batch: access checks, login, then one query per input line, writing results
    ''' as it goes and ending the application when done.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim ok As Boolean = True
        Dim cantidadrut As Integer
        Dim periodo As Integer
        Dim tramo As String
        ' Access needs the first box to equal "10106" exactly, the second to have at least 5
        ' characters and the third at least 2. Any failure only clears ok; the file is still
        ' counted on the next line.
        If TextBox1.Text.Length < 5 Or TextBox2.Text.Length < 5 Or TextBox3.Text.Length < 2 Or TextBox1.Text <> "10106" Then
            MsgBox("no ha ingresado todos los datos de acceso o no esta autorizado para el uso de esta aplicación.")
            ok = False
        End If
        'revisa el archivo indicado
        cantidadrut = System.IO.File.ReadAllLines(nombre).Length
        ' The empty-file message is shown only when the credential check passed, so the user never
        ' gets both messages.
        If cantidadrut < 1 And ok = True Then
            MsgBox("No se pueden encontrar rut en el archivo.")
            ok = False
        End If
        ' At most 1,000,000 lines are processed; lines past the cap are never read from the
        ' stream.
        Dim cantidadrutMax As Integer = 1000000
        If cantidadrut > cantidadrutMax Then
            cantidadrut = cantidadrutMax
        End If
        If ok Then
            'crea un array con los datos de acceso.
            Dim acceso() As String = {TextBox1.Text, TextBox2.Text, TextBox3.Text, cantidadrut}

            ' conecta returns True when login failed, so True here means no access.
            If conecta(acceso) Then
                ok = False
                MsgBox("Sin acceso al Siagf.")
            End If

            If ok Then
                'define la barra de progreso.
                ProgressBar1.Maximum = cantidadrut
                ProgressBar1.Minimum = 0
                Dim texto As String = ""
                Dim filaPeriodo As String = ""
                Dim salida As String = ""
                Dim salida2 As String = ""
                Dim rut As String
                Dim linea As String
                Dim archivo As String = gArchivo()
                Dim noExiste As String = "no existe."
                ' The marker that precedes every data cell. The cell text is taken 45 characters
                ' after the marker's start, which only holds for the markup left after limpiat, so
                ' changing limpiat shifts every cell.
                Dim marcaCelda As String = "tbColorLinCeldaFdoBlca" 'se repetira para el codigo, el estado y el tramo
                Dim finCelda As String = "</td>"
                ' Marks the period cells; the period value is taken 5 characters after this
                ' marker's start.
                Dim marcaPeriodo As String = "17%"
                Dim indice As Integer = 0
                ' A second pass over the same file; since the count came from ReadAllLines, each
                ' loop pass reads exactly one line.
                Dim sFile As StreamReader = New StreamReader(nombre)
                Dim sWrite As StreamWriter
                ' gArchivo returns a name that does not exist yet, so this never overwrites
                ' earlier results.
                sWrite = File.CreateText(archivo)

                ' Sixteen columns: the twelve beneficiary cells, then period, range text, amount
                ' and the letter from fffecha.
                sWrite.WriteLine("Rut Causante" & vbTab & "Rut Beneficiario" & vbTab & "Nombre Beneficiario" & vbTab & "Fecha Transacción" & vbTab & "Fecha Reconocimiento" & vbTab & "Fecha Extinción" & vbTab & "Entidad administradora" & vbTab & "Tipo Beneficio" & vbTab & "Tipo causante" & vbTab & "Rut empleador" & vbTab & "Nombre empleador" & vbTab & "Estado" & vbTab & "Periodo" & vbTab & "Tramo" & vbTab & "Monto" & vbTab & "Letra tramo")
                Dim siagfUrl As String
                'inician las consultas.
                For i = 1 To cantidadrut
                    ' limpia removes dots, commas and spaces so "12.345.678-5" reaches ValidaRut
                    ' as "12345678-5".
                    rut = limpia(sFile.ReadLine())
                    ' ok is cleared for every rut and set again only when the result page has
                    ' loaded; it gates the parsing loop below.
                    ok = False
                    Dim estado As Boolean = False 'verifica si se consigue la informacion del Siagf
                    ' Each rut's page is parsed from its start.
                    indice = 0
                    ' Invalid ruts get a "Rut incorrecto." row without any web request.
                    If ValidaRut(rut) Then
                        'consigue el html con los datos.
                        While estado = False
                            Try
                                ' Reloads the query form for every rut, then waits until it has
                                ' fully loaded before touching its fields.
                                WebBrowser1.Navigate(RutaSiagf & "/siagf/parte4_1/consulta/consultaCausante.jsp")
                                While WebBrowser1.ReadyState <> WebBrowserReadyState.Complete
                                    Application.DoEvents()
                                End While
                                ' Fills the rut field and clicks the search control by their
                                ' element names on the query form.
                                WebBrowser1.Document.All.Item("txtRut").InnerText = rut
                                WebBrowser1.Document.All.Item("busq").InvokeMember("click")
                                siagfUrl = RutaSiagf & "/siagf/parte4_1/consulta/procConsultaCausante.jsp"
                                Application.DoEvents()
                                ' Clicking busq only starts a navigation. This loop waits for the
                                ' exact result address, then the next loop waits for that page to
                                ' finish loading. Any other page that finishes loading, such as the
                                ' login page once the session has expired, throws, and the Catch
                                ' logs in again.
                                While siagfUrl <> WebBrowser1.Url.ToString
                                    ' The thrown message is the address actually reached, though
                                    ' the Catch below does not read it.
                                    If WebBrowser1.ReadyState = WebBrowserReadyState.Complete And WebBrowser1.Url.ToString <> siagfUrl And
                                        WebBrowser1.Url.ToString <> RutaSiagf & "/siagf/parte4_1/consulta/consultaCausante.jsp" Then
                                        Throw New Exception(WebBrowser1.Url.ToString)
                                    End If
                                    Application.DoEvents()
                                End While
                                ' Reaching the result address is not enough; its body must be
                                ' complete before it is searched or copied.
                                While WebBrowser1.ReadyState <> WebBrowserReadyState.Complete
                                    Application.DoEvents()
                                End While
                                ' estado is set before the body is read, so an exception on the
                                ' following lines, such as limpiat not finding the cell marker,
                                ' still runs conecta in the Catch but no longer repeats the query.
                                estado = True
                                ok = True
                                ' A page containing "no existe." yields one row with the rut and
                                ' "Causante no existe", and clearing ok skips the table parsing.
                                If WebBrowser1.Document.Body.InnerHtml.IndexOf(noExiste) > 0 Then
                                    linea = rut & vbTab & "Causante no existe"
                                    ok = False
                                    sWrite.WriteLine(linea)
                                    sWrite.Flush()
                                End If
                                ' The cleaned HTML is what all the offset arithmetic below works
                                ' on.
                                texto = limpiat(WebBrowser1.DocumentText)
                            Catch ex As Exception
                                ' A failed login ends the run after this rut, as closing the
                                ' window does.
                                If conecta(acceso) Then
                                    MsgBox("Sin acceso al Siagf.")
                                    estado = True
                                    ' Pushes the counter past the loop's bound so the For loop
                                    ' ends after this rut; the clamp further down brings it back
                                    ' for the progress bar.
                                    i = 10000000
                                End If
                            End Try
                        End While
                        'verificara el tramo y su fecha.
                        While ok
                            Try
                                linea = ""
                                'entrega el nombre, fecha nacimiento, el rut beneficiario.
                                Dim celda As Integer = 1
                                Do
                                    indice = texto.IndexOf(marcaCelda, indice) + 45
                                    ' The length of the cell text, up to its closing tag.
                                    Dim largo As Integer = texto.IndexOf(finCelda, indice) - indice
                                    If celda > 1 And celda < 14 Then
                                        If celda = 2 Or celda = 3 Or celda = 9 Or celda = 10 Or celda = 13 Then
                                            linea = linea & mitad(texto.Substring(indice, largo)) & vbTab
                                        Else
                                            linea = linea & texto.Substring(indice, largo) & vbTab
                                        End If
                                    End If
                                    celda = celda + 1
                                Loop Until celda > 14
                                'Lee la fecha
                                Dim celdaPeriodo As Integer = 0
                                ' Stays True if this record has no complete period row, so the
                                ' twelve columns are still written once on their own.
                                Dim sinPeriodos As Boolean = True
                                ' Period cells are consumed while a period marker comes before the
                                ' next data cell marker, or when no data cell marker is left but a
                                ' period marker is. For example, with the next data marker at
                                ' position 900 and the next period marker at 700 the loop
                                ' continues; with the period marker at 1200 it stops and the next
                                ' record is parsed.
                                While texto.IndexOf(marcaCelda, indice) > texto.IndexOf(marcaPeriodo, indice) And texto.IndexOf(marcaPeriodo, indice) > 0 Or
                                    texto.IndexOf(marcaCelda, indice) = -1 And texto.IndexOf(marcaPeriodo, indice) > 0
                                    ' Every period row has three such cells in order: period,
                                    ' range text and amount. celdaPeriodo counts them and resets after
                                    ' the third.
                                    celdaPeriodo = celdaPeriodo + 1
                                    indice = texto.IndexOf(marcaPeriodo, indice) + 5
                                    Dim largoPeriodo As Integer = texto.IndexOf(finCelda, indice) - indice
                                    filaPeriodo = filaPeriodo & texto.Substring(indice, largoPeriodo) & vbTab
                                    If celdaPeriodo = 1 Then
                                        ' The cell text is converted to Integer, for example
                                        ' "202202" to 202202; text that is not a number throws and
                                        ' the Catch ends parsing for this rut.
                                        periodo = texto.Substring(indice, largoPeriodo)
                                    End If
                                    If celdaPeriodo = 2 Then
                                        ' The range text, such as "1 - 398.443", is kept as is and
                                        ' matched literally by fffecha.
                                        tramo = texto.Substring(indice, largoPeriodo)
                                    End If
                                    If celdaPeriodo >= 3 Then
                                        celdaPeriodo = 0
                                        Dim monto As Integer = texto.Substring(indice, largoPeriodo)
                                        ' Each full row repeats the beneficiary's twelve columns.
                                        filaPeriodo = linea & filaPeriodo & fffecha(periodo, tramo)
                                        ' A written row is the twelve tab-ended beneficiary
                                        ' fields, then period, range and amount each followed by a
                                        ' tab, then the letter, for example ending in
                                        ' "202202<tab>1 - 398.443<tab>amount<tab>A".
                                        sWrite.WriteLine(filaPeriodo)
                                        sWrite.Flush()
                                        sinPeriodos = False
                                        filaPeriodo = ""
                                    End If
                                    ' With no data cell marker left, this is the page's last
                                    ' record, so the outer loop ends after its period rows.
                                    If texto.IndexOf(marcaCelda, indice) = -1 Then
                                        ok = False
                                    End If

                                End While
                                ' filaPeriodo is emptied here so partial period text does not
                                ' prefix the next record's rows.
                                If sinPeriodos Then
                                    filaPeriodo = ""
                                    sWrite.WriteLine(linea)
                                    sWrite.Flush()
                                End If
                                ' Ends the loop when neither kind of marker remains after this
                                ' record.
                                If texto.IndexOf(marcaCelda, indice) = -1 And texto.IndexOf(marcaPeriodo, indice) = -1 Then
                                    ok = False
                                End If

                            Catch ex As Exception
                                ' Any parsing exception stops work on this rut; rows already
                                ' written and flushed stay in the output.
                                ok = False
                            End Try
                        End While
                    Else
                        ' The row holds the cleaned rut, not the raw line.
                        linea = rut & vbTab & "Rut incorrecto."
                        sWrite.WriteLine(linea)
                        sWrite.Flush()
                    End If
                    ' After a stop request the counter is far above the bar's maximum, and setting
                    ' a ProgressBar value past its maximum throws, so it is brought back into
                    ' range.
                    If i > cantidadrut Then
                        i = cantidadrut
                    End If
                    ProgressBar1.Value = i
                    ' The labels show the current rut, the previous one and the one before it;
                    ' salida and salida2 shift by one each pass.
                    Label4.Text = rut
                    Label5.Text = salida
                    Label6.Text = salida2
                    salida2 = salida
                    salida = rut
                Next
                ' Both files are closed only here, but each row was flushed when written, so
                ' output survives an interrupted run.
                sWrite.Close()
                sFile.Close()
                MsgBox("En la ubicación " & archivo & "Se ha generado un archivo de TEXTO separado por ; con los resultados de la búsqueda.")
                End
            End If

        End If
    End Sub
    ''' <summary>
    ''' Loads the site's start page, fills the three access fields from acceso(0) to acceso(2),
    ''' submits, and waits. Returns False when the browser reaches RutaSiagfLogin and True when it
    ''' reaches the error address or anything throws.
    ''' </summary>
    Private Function conecta(ByVal acceso As Array)
        ' Only this exact error address is recognised as a rejected login, message text included.
        Dim rutaError As String = RutaSiagf & "/siagf/index.jsp?messError=El nombre de usuario y/o la clave ingresada no es correcta"
        Dim sinAcceso As Boolean = False
        ' Navigate is outside the Try, so only failures after it are turned into a True result.
        WebBrowser1.Navigate(RutaSiagf & "/siagf/")
        Try
            While WebBrowser1.ReadyState <> WebBrowserReadyState.Complete
                Application.DoEvents()
            End While
            WebBrowser1.Document.All.Item("txtEaCode").InnerText = acceso(0)
            WebBrowser1.Document.All.Item("txtLogin").InnerText = acceso(1)
            WebBrowser1.Document.All.Item("txtPass").InnerText = acceso(2)
            WebBrowser1.Document.All.Item("imageField").InvokeMember("click")
            ' If Url is Nothing, ToString throws and the Catch reports no access.
            While RutaSiagfLogin <> WebBrowser1.Url.ToString
                If rutaError = WebBrowser1.Url.ToString Then
                    sinAcceso = True
                    Exit While
                End If
                Application.DoEvents()
            End While
        Catch ex As Exception
            sinAcceso = True
        End Try

        Return sinAcceso
    End Function

    ' entrega el nombre del archivo de salida.
    Private Function gArchivo()
        Dim i As Integer = 0
        ' Tries ConsultaS0.txt, ConsultaS1.txt and so on until a name is free. The local i hides
        ' the field of the same name.
        While My.Computer.FileSystem.FileExists(My.Computer.FileSystem.SpecialDirectories.Desktop + "\ConsultaS" & i & ".txt")
            i = i + 1
        End While

        ' For example, with ConsultaS0.txt and ConsultaS1.txt already on the Desktop, this returns
        ' the path of ConsultaS2.txt.
        Return My.Computer.FileSystem.SpecialDirectories.Desktop + "\ConsultaS" & i & ".txt"
    End Function

    ''' <summary>
    ''' Only dots, commas and spaces are removed; the hyphen is kept because ValidaRut needs it, and
    ''' tabs or other characters stay.
    ''' </summary>
    Private Function limpia(ByVal rut As String)
        rut = Replace(rut, ".", "") 'elimina el punto de los rut
        rut = Replace(rut, ",", "") 'elimina la coma de los rut
        rut = Replace(rut, " ", "") 'elimina el espacio de los rut
        Return rut
    End Function

    ''' <summary>
    ''' Returns True only when the input is a body, a hyphen and the matching check digit. Nothing
    ''' and an empty string, such as a line of spaces after limpia, return False.
    ''' </summary>
    Private Function ValidaRut(ByVal rutc As String) As Boolean
        Dim validacion As Boolean
        If String.IsNullOrEmpty(rutc) Then
            validacion = False
        Else
            'realiza la validacion
            Dim texto As String
            Dim vrut As String = ""
            Dim digito As Integer = 2
            Dim n As Integer = 0
            Dim suma As Integer = 0
            Dim rutlargo As Integer
            ' Upper-casing lets a lowercase "k" check digit match the "K" computed below.
            rutc = rutc.ToUpper
            rutlargo = rutc.Length
            Try
                ' Drops the last two characters, assumed to be "-" and the check digit. A
                ' one-character input makes Substring throw and the body becomes "000000"; a
                ' two-character input gives an empty body.
                texto = rutc.Substring(0, rutc.Length - 2)   'Quita verificador
            Catch
                texto = "000000"
            End Try

            ' Walks the zero-padded eight-digit body from right to left with weights 2 to 7 and
            ' then 2 and 3 again. For "12345678": 8*2 + 7*3 + 6*4 + 5*5 + 4*6 + 3*7 + 2*2 + 1*3 =
            ' 138.
            For i As Integer = 8 To 1 Step -1

                Try
                    ' Padding on every pass is harmless: once the body is eight characters, adding
                    ' zeros and keeping the last eight returns the same text.
                    texto = "000000" + texto
                    texto = texto.Substring(texto.Length - 8, 8)  'deriva un substring de 8 caracteres
                    n = CInt(Mid(texto, i, 1))  'Crea el multiplo

                    suma = suma + n * digito 'suma 

                    digito += 1 'aumenta el dijito para multiplicador 2,3,4,5,6,7 y de nuevo 2,3,4

                    If digito = 8 Then digito = 2
                Catch
                    ' A character that is not a digit makes CInt throw, and the sum is replaced by
                    ' 11, discarding what was added so far.
                    suma = 11
                End Try

            Next

            ' Continuing the example, 138 Mod 11 is 6 and 11 - 6 gives "5", so "12345678-5" is
            ' accepted.
            vrut = CStr(11 - (suma Mod 11)) ' crea el verificador

            ' A remainder of 1 gives 10, written "K"; a remainder of 0 gives 11, written "0".
            If vrut = "10" Then vrut = "K"
            If vrut = "11" Then vrut = "0"

            texto = texto & "-" & vrut

            ' The rebuilt value is eight padded digits, "-" and the check digit. Keeping only the
            ' last rutlargo characters drops the padding so it can equal the input: "00000001-9"
            ' is cut to "1-9". Input without a hyphen, such as "123456785", or longer than the rebuilt
            ' value never matches.
            texto = Strings.Right(texto, rutlargo)

            ' Leading zeros in the input still match: "01-9" equals the last four characters of
            ' "00000001-9".
            If texto = rutc Then
                validacion = True
            End If
        End If
        Return validacion
    End Function

    ''' <summary>
    ''' While a run is in progress, closing is cancelled and the counter is pushed past the loop's
    ''' bound, so the run stops after the current rut and then reaches the End in Button2. Before
    ''' any run i is 0 and the form closes normally.
    ''' </summary>
    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If i > 0 Then
            i = 10000000
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Cuts the page to start five characters before the first cell marker and strips link and
    ''' tooltip wrappers and some entities. The fixed offsets in Button2 are measured on this
    ''' output, so each Replace here affects them. A page without the marker makes the first
    ''' Substring throw.
    ''' </summary>
    Private Function limpiat(ByVal texto As String) ' Elimina etiquetas html
        texto = texto.Substring(texto.IndexOf("tbColorLinCeldaFdoBlca") - 5)
        ' Removing these wrappers leaves each cell's text directly after its opening tag, which
        ' the fixed offset of 45 relies on.
        texto = Replace(texto, "<a href=" & Chr(34) & "javascript:consCausante('", "")
        texto = Replace(texto, "<div align=" & Chr(34) & "center" & Chr(34) & " onmouseover=" & Chr(34) & "Tip('", "")
        ' Removing the closing quote-bracket of the tooltip and link attributes completes the
        ' unwrapping begun above.
        texto = Replace(texto, "')" & Chr(34) & ">", "")
        texto = Replace(texto, "</a>", "")
        texto = Replace(texto, "</div>", "")
        ' Order matters here. "&nbsp;" and "acute;" are removed before "&", so "Jos&eacute;"
        ' becomes "Jose". "&ntilde;" survives as "ntilde;" until the last two lines, which turn
        ' "Mu&ntilde;oz" into "Muñoz". Other entities keep their name without the ampersand.
        texto = Replace(texto, "&nbsp;", "")
        texto = Replace(texto, "acute;", "")
        texto = Replace(texto, "&", "")
        texto = Replace(texto, "Ntilde;", "Ñ")
        texto = Replace(texto, "ntilde;", "ñ")
        Return texto
    End Function

    ''' <summary>
    ''' A leading "(" drops the first four characters, then the first half is kept, rounding down:
    ''' "AB12AB12" becomes "AB12". An empty cell stays empty.
    ''' </summary>
    Private Function mitad(ByVal campo As String)
        ' For example, "(ab)XYXY" becomes "XYXY" and then "XY". A value starting with "(" but
        ' shorter than four characters makes Substring throw.
        If Mid(campo, 1, 1) = "(" Then
            campo = campo.Substring(4)
        End If
        ' Math.Floor returns a Double, converted implicitly to the Integer length Substring
        ' expects.
        campo = campo.Substring(0, Math.Floor(campo.Length / 2))
        Return campo
    End Function

    ''' <summary>
    ''' Returns a letter for a period value and an integer, by exact match within that period's
    ''' list: listed values give "A", "B" or "C", 0 gives "D", anything else "E", and an unlisted
    ''' period also gives "E". For example, (202202, 15597) gives "A" and (202202, 15598) gives "E".
    ''' </summary>
    Private Function ffecha(ByVal fecha As Integer, ByVal tramoi As Integer)
        Dim tramo As String
        Select Case fecha
            Case 202202
                Select Case tramoi
                    Case 15597
                        tramo = "A"
                    Case 9571
                        tramo = "B"
                    Case 3025
                        tramo = "C"
                    Case 0
                        tramo = "D"
                    Case Else
                        tramo = "E"
                End Select
            Case 202201
                Select Case tramoi
                    Case 14366
                        tramo = "A"
                    Case 8815
                        tramo = "B"
                    Case 2786
                        tramo = "C"
                    Case 0
                        tramo = "D"
                    Case Else
                        tramo = "E"
                End Select
            Case 202102
                Select Case tramoi
                    Case 13832
                        tramo = "A"
                    Case 8488
                        tramo = "B"
                    Case 2683
                        tramo = "C"
                    Case 0
                        tramo = "D"
                    Case Else
                        tramo = "E"
                End Select
            Case 202101
                Select Case tramoi
                    Case 13832
                        tramo = "A"
                    Case 8488
                        tramo = "B"
                    Case 2683
                        tramo = "C"
                    Case 0
                        tramo = "D"
                    Case Else
                        tramo = "E"
                End Select
            Case 202003
                Select Case tramoi
                    Case 13401
                        tramo = "A"
                    Case 8224
                        tramo = "B"
                    Case 2599
                        tramo = "C"
                    Case 0
                        tramo = "D"
                    Case Else
                        tramo = "E"
                End Select
            Case 202002
                Select Case tramoi
                    Case 13155
                        tramo = "A"
                    Case 8073
                        tramo = "B"
                    Case 2551
                        tramo = "C"
                    Case 0
                        tramo = "D"
                    Case Else
                        tramo = "E"
                End Select
            Case 202001
                Select Case tramoi
                    Case 13155
                        tramo = "A"
                    Case 8073
                        tramo = "B"
                    Case 2551
                        tramo = "C"
                    Case 0
                        tramo = "D"
                    Case Else
                        tramo = "E"
                End Select
            Case 201902
                Select Case tramoi
                    Case 12364
                        tramo = "A"
                    Case 7587
                        tramo = "B"
                    Case 2398
                        tramo = "C"
                    Case 0
                        tramo = "D"
                    Case Else
                        tramo = "E"
                End Select
            Case 201901
                Select Case tramoi
                    Case 12364
                        tramo = "A"
                    Case 7587
                        tramo = "B"
                    Case 2398
                        tramo = "C"
                    Case 0
                        tramo = "D"
                    Case Else
                        tramo = "E"
                End Select

            Case 201803
                Select Case tramoi
                    Case 11887
                        tramo = "A"
                    Case 7259
                        tramo = "B"
                    Case 2295
                        tramo = "C"
                    Case 0
                        tramo = "D"
                    Case Else
                        tramo = "E"
                End Select
            Case 201802
                Select Case tramoi
                    Case 11337
                        tramo = "A"
                    Case 6957
                        tramo = "B"
                    Case 2199
                        tramo = "C"
                    Case 0
                        tramo = "D"
                    Case Else
                        tramo = "E"
                End Select
            Case 201801
                Select Case tramoi
                    Case 11337
                        tramo = "A"
                    Case 6957
                        tramo = "B"
                    Case 2199
                        tramo = "C"
                    Case 0
                        tramo = "D"
                    Case Else
                        tramo = "E"
                End Select
            Case 201702
                Select Case tramoi
                    Case 11091
                        tramo = "A"
                    Case 6806
                        tramo = "B"
                    Case 2151
                        tramo = "C"
                    Case 0
                        tramo = "D"
                    Case Else
                        tramo = "E"
                End Select
            Case 201701
                Select Case tramoi
                    Case 10844
                        tramo = "A"
                    Case 6655
                        tramo = "B"
                    Case 2104
                        tramo = "C"
                    Case 0
                        tramo = "D"
                    Case Else
                        tramo = "E"
                End Select
            Case 201602
                Select Case tramoi
                    Case 10577
                        tramo = "A"
                    Case 6491
                        tramo = "B"
                    Case 2052
                        tramo = "C"
                    Case 0
                        tramo = "D"
                    Case Else
                        tramo = "E"
                End Select

            Case 201601
                Select Case tramoi
                    Case 10269
                        tramo = "A"
                    Case 6302
                        tramo = "B"
                    Case 1992
                        tramo = "C"
                    Case 0
                        tramo = "D"
                    Case Else
                        tramo = "E"
                End Select
            Case 2016
                Select Case tramoi
                    Case 10269
                        tramo = "A"
                    Case 6302
                        tramo = "B"
                    Case 1992
                        tramo = "C"
                    Case 0
                        tramo = "D"
                    Case Else
                        tramo = "E"
                End Select
            Case 2015
                Select Case tramoi
                    Case 9899
                        tramo = "A"
                    Case 6075
                        tramo = "B"
                    Case 1920
                        tramo = "C"
                    Case 0
                        tramo = "D"
                    Case Else
                        tramo = "E"
                End Select
            Case 2014
                Select Case tramoi
                    Case 9242
                        tramo = "A"
                    Case 5672
                        tramo = "B"
                    Case 1793
                        tramo = "C"
                    Case 0
                        tramo = "D"
                    Case Else
                        tramo = "E"
                End Select
            Case 2013
                Select Case tramoi
                    Case 8626
                        tramo = "A"
                    Case 5294
                        tramo = "B"
                    Case 1673
                        tramo = "C"
                    Case 0
                        tramo = "D"
                    Case Else
                        tramo = "E"
                End Select
            Case 2012
                Select Case tramoi
                    Case 7744
                        tramo = "A"
                    Case 5221
                        tramo = "B"
                    Case 1650
                        tramo = "C"
                    Case 0
                        tramo = "D"
                    Case Else
                        tramo = "E"
                End Select
            Case 2011
                Select Case tramoi
                    Case 7170
                        tramo = "A"
                    Case 5064
                        tramo = "B"
                    Case 1600
                        tramo = "C"
                    Case 0
                        tramo = "D"
                    Case Else
                        tramo = "E"
                End Select
            Case 2010
                Select Case tramoi
                    Case 6776
                        tramo = "A"
                    Case 4902
                        tramo = "B"
                    Case 1549
                        tramo = "C"
                    Case 0
                        tramo = "D"
                    Case Else
                        tramo = "E"
                End Select
            Case 2009
                Select Case tramoi
                    Case 6500
                        tramo = "A"
                    Case 4830
                        tramo = "B"
                    Case 1526
                        tramo = "C"
                    Case 0
                        tramo = "D"
                    Case Else
                        tramo = "E"
                End Select
            Case 2008
                Select Case tramoi
                    Case 5765
                        tramo = "A"
                    Case 4514
                        tramo = "B"
                    Case 1470
                        tramo = "C"
                    Case 0
                        tramo = "D"
                    Case Else
                        tramo = "E"
                End Select
            Case 2007
                Select Case tramoi
                    Case 5993
                        tramo = "A"
                    Case 4223
                        tramo = "B"
                    Case 1375
                        tramo = "C"
                    Case 0
                        tramo = "D"
                    Case Else
                        tramo = "E"
                End Select
            Case 2006
                Select Case tramoi
                    Case 4126
                        tramo = "A"
                    Case 4014
                        tramo = "B"
                    Case 1307
                        tramo = "C"
                    Case 0
                        tramo = "D"
                    Case Else
                        tramo = "E"
                End Select
            Case Else
                tramo = "E"
        End Select
        Return tramo
    End Function

    ''' <summary>
    ''' Returns a letter for a period value and a range text, both matched exactly. Within a listed
    ''' period the four ranges give "A" to "D" and "0 - 0" gives "E"; any other text leaves the
    ''' default "-", except for 2016, whose Case Else gives "E". An unlisted period gives "E". For
    ''' example, (202202, "398.444 - 581.968") gives "B", while "1-398.443" without spaces gives
    ''' "-".
    ''' </summary>
    Private Function fffecha(ByVal fecha As Integer, ByVal tramoi As String) 'trae las fechas.
        ' The default is what callers receive for an unrecognised range in a listed period.
        Dim tramo As String = "-"
        Select Case fecha
            Case 202202
                Select Case tramoi
                    Case "1 - 398.443"
                        tramo = "A"
                    Case "398.444 - 581.968"
                        tramo = "B"
                    Case "581.969 - 907.672"
                        tramo = "C"
                    Case "907.673 - 999.999.999"
                        tramo = "D"
                    Case "0 - 0"
                        tramo = "E"
                End Select
            Case 202201
                Select Case tramoi
                    Case "1 - 366.987"
                        tramo = "A"
                    Case "366.988 - 536.023"
                        tramo = "B"
                    Case "536.024 - 836.014"
                        tramo = "C"
                    Case "836.015 - 999.999.999"
                        tramo = "D"
                    Case "0 - 0"
                        tramo = "E"
                End Select

            Case 202102
                Select Case tramoi
                    Case "1 - 353.356"
                        tramo = "A"
                    Case "353.357 - 516.114"
                        tramo = "B"
                    Case "516.115 - 804.962"
                        tramo = "C"
                    Case "804.963 - 999.999.999"
                        tramo = "D"
                    Case "0 - 0"
                        tramo = "E"
                End Select
            Case 202101
                Select Case tramoi
                    Case "1 - 353.356"
                        tramo = "A"
                    Case "353.357 - 516.114"
                        tramo = "B"
                    Case "516.115 - 804.962"
                        tramo = "C"
                    Case "804.963 - 999.999.999"
                        tramo = "D"
                    Case "0 - 0"
                        tramo = "E"
                End Select
            Case 202003
                Select Case tramoi
                    Case "1 - 342.346"
                        tramo = "A"
                    Case "342.347 - 500.033"
                        tramo = "B"
                    Case "500.034 - 779.882"
                        tramo = "C"
                    Case "779.883 - 999.999.999"
                        tramo = "D"
                    Case "0 - 0"
                        tramo = "E"
                End Select
            Case 202002
                Select Case tramoi
                    Case "1 - 336.055"
                        tramo = "A"
                    Case "336.056 - 490.844"
                        tramo = "B"
                    Case "490.845 - 765.550"
                        tramo = "C"
                    Case "765.551 - 999.999.999"
                        tramo = "D"
                    Case "0 - 0"
                        tramo = "E"
                End Select
            Case 202001
                Select Case tramoi
                    Case "1 - 336.055"
                        tramo = "A"
                    Case "336.056 - 490.844"
                        tramo = "B"
                    Case "490.845 - 765.550"
                        tramo = "C"
                    Case "765.551 - 999.999.999"
                        tramo = "D"
                    Case "0 - 0"
                        tramo = "E"
                End Select
            Case 201902
                Select Case tramoi
                    Case "1 - 315.841"
                        tramo = "A"
                    Case "315.842 - 461.320"
                        tramo = "B"
                    Case "461.321 - 719.502"
                        tramo = "C"
                    Case "719.503 - 999.999.999"
                        tramo = "D"
                    Case "0 - 0"
                        tramo = "E"
                End Select
            Case 201901
                Select Case tramoi
                    Case "1 - 315.841"
                        tramo = "A"
                    Case "315.842 - 461.320"
                        tramo = "B"
                    Case "461.321 - 719.502"
                        tramo = "C"
                    Case "719.503 - 999.999.999"
                        tramo = "D"
                    Case "0 - 0"
                        tramo = "E"
                End Select
            Case 201803
                Select Case tramoi
                    Case "1 - 302.200"
                        tramo = "A"
                    Case "302.201 - 441.395"
                        tramo = "B"
                    Case "441.396 - 688.427"
                        tramo = "C"
                    Case "688.428 - 999.999.999"
                        tramo = "D"
                    Case "0 - 0"
                        tramo = "E"
                End Select
            Case 201802
                Select Case tramoi
                    Case "1 - 289.608"
                        tramo = "A"
                    Case "289.609 - 423.004"
                        tramo = "B"
                    Case "423.005 - 659.743"
                        tramo = "C"
                    Case "659.744 - 999.999.999"
                        tramo = "D"
                    Case "0 - 0"
                        tramo = "E"
                End Select
            Case 201801
                Select Case tramoi
                    Case "1 - 289.608"
                        tramo = "A"
                    Case "289.609 - 423.004"
                        tramo = "B"
                    Case "423.005 - 659.743"
                        tramo = "C"
                    Case "659.744 - 999.999.999"
                        tramo = "D"
                    Case "0 - 0"
                        tramo = "E"
                End Select
            Case 201702
                Select Case tramoi
                    Case "1 - 283.312"
                        tramo = "A"
                    Case "283.313 - 413.808"
                        tramo = "B"
                    Case "413.809 - 645.400"
                        tramo = "C"
                    Case "645.401 - 999.999.999"
                        tramo = "D"
                    Case "0 - 0"
                        tramo = "E"
                End Select
            Case 201701
                Select Case tramoi
                    Case "1 - 277.016"
                        tramo = "A"
                    Case "277.017 - 404.613"
                        tramo = "B"
                    Case "404.614 - 631.058"
                        tramo = "C"
                    Case "631.059 - 999.999.999"
                        tramo = "D"
                    Case "0 - 0"
                        tramo = "E"
                End Select
            Case 201602
                Select Case tramoi
                    Case "1 - 270.196"
                        tramo = "A"
                    Case "270.197 - 394.651"
                        tramo = "B"
                    Case "394.652 - 615.521"
                        tramo = "C"
                    Case "615.522 - 999.999.999"
                        tramo = "D"
                    Case "0 - 0"
                        tramo = "E"
                End Select
            Case 201601
                Select Case tramoi
                    Case "1 - 262.326"
                        tramo = "A"
                    Case "262.327 - 383.156"
                        tramo = "B"
                    Case "383.157 - 597.593"
                        tramo = "C"
                    Case "597.594 - 999.999.999"
                        tramo = "D"
                    Case "0 - 0"
                        tramo = "E"
                End Select
            ' Unlike the other periods, this one maps every unlisted range text to "E" instead of
            ' leaving "-".
            Case 2016
                Select Case tramoi
                    Case "1 - 262.326"
                        tramo = "A"
                    Case "262.327 - 383.156"
                        tramo = "B"
                    Case "383.157 - 597.593"
                        tramo = "C"
                    Case "597.594 - 999.999.999"
                        tramo = "D"
                    Case Else
                        tramo = "E"
                End Select
            Case 2015
                Select Case tramoi
                    Case "1 - 252.882"
                        tramo = "A"
                    Case "252.883 - 369.362"
                        tramo = "B"
                    Case "369.363 - 576.080"
                        tramo = "C"
                    Case "576.081 - 999.999.999"
                        tramo = "D"
                    Case "0 - 0"
                        tramo = "E"
                End Select
            Case 2014
                Select Case tramoi
                    Case "1 - 236.094"
                        tramo = "A"
                    Case "236.095 - 344.840"
                        tramo = "B"
                    Case "344.841 - 537.834"
                        tramo = "C"
                    Case "537.835 - 999.999.999"
                        tramo = "D"
                    Case "0 - 0"
                        tramo = "E"
                End Select
            Case 2013
                Select Case tramoi
                    Case "1 - 220.354"
                        tramo = "A"
                    Case "220.355 - 321.851"
                        tramo = "B"
                    Case "321.852 - 501.978"
                        tramo = "C"
                    Case "501.979 - 999.999.999"
                        tramo = "D"
                    Case "0 - 0"
                        tramo = "E"
                End Select
            Case 2012
                Select Case tramoi
                    Case "1 - 202.516"
                        tramo = "A"
                    Case "202.517 - 317.407"
                        tramo = "B"
                    Case "317.408 - 495.047"
                        tramo = "C"
                    Case "495.048 - 9.999.999"
                        tramo = "D"
                    Case "0 - 0"
                        tramo = "E"
                End Select
            Case 2011
                Select Case tramoi
                    Case "1 - 187.515"
                        tramo = "A"
                    Case "187.516 - 307.863"
                        tramo = "B"
                    Case "307.864 - 480.162"
                        tramo = "C"
                    Case "480.163 - 999.999.999"
                        tramo = "D"
                    Case "0 - 0"
                        tramo = "E"
                End Select
            Case 2010
                Select Case tramoi
                    Case "1 - 177.212"
                        tramo = "A"
                    Case "177.213 - 298.028"
                        tramo = "B"
                    Case "298.029 - 464.823"
                        tramo = "C"
                    Case "464.824 - 999.999.999"
                        tramo = "D"
                    Case "0 - 0"
                        tramo = "E"
                End Select
            Case 2009
                Select Case tramoi
                    Case "1 - 144.448"
                        tramo = "A"
                    Case "144.449 - 282.929"
                        tramo = "B"
                    Case "282.930 - 441.274"
                        tramo = "C"
                    Case "441.275 - 0"
                        tramo = "D"
                    Case "0 - 0"
                        tramo = "E"
                End Select
            Case 2008
                Select Case tramoi
                    Case "1 - 135.124"
                        tramo = "A"
                    Case "135.125 - 264.667"
                        tramo = "B"
                    Case "264.668 - 412.791"
                        tramo = "C"
                    Case "412.792 - 0"
                        tramo = "D"
                    Case "0 - 0"
                        tramo = "E"
                End Select
            Case 2007
                Select Case tramoi
                    Case "1 - 128.445"
                        tramo = "A"
                    Case "128.446 - 251.585"
                        tramo = "B"
                    Case "251.586 - 392.387"
                        tramo = "C"
                    Case "392.388 - 0"
                        tramo = "D"
                    Case "0 - 0"
                        tramo = "E"
                End Select
            Case 2006
                Select Case tramoi
                    Case "1 - 122.329"
                        tramo = "A"
                    Case "122.330 - 239.605"
                        tramo = "B"
                    Case "239.606 - 373.702"
                        tramo = "C"
                    Case "373.703 - 999.999"
                        tramo = "D"
                    Case "0 - 0"
                        tramo = "E"
                End Select
            ' Period values not listed above, including any that the period cell converts to, give
            ' "E".
            Case Else
                tramo = "E"

        End Select
        Return tramo
    End Function

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ' Opens Form2 through its default instance.
        Form2.Show()
    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Shows the address the session will use, which starts as the value from
        ' My.Settings.RutaSiagf.
        TextBox4.Text = RutaSiagf
    End Sub

    ''' <summary>
    ''' Checked selects the RutaSiagf setting and unchecked selects RutaSiagfQA; the login address
    ''' is rebuilt in both branches so conecta compares against the matching site.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        If CheckBox1.Checked Then
            RutaSiagf = My.Settings.RutaSiagf
            RutaSiagfLogin = RutaSiagf & "/siagf/ea/inicio.jsp"
        Else
            RutaSiagf = My.Settings.RutaSiagfQA
            RutaSiagfLogin = RutaSiagf & "/siagf/ea/inicio.jsp"
        End If
        TextBox4.Text = RutaSiagf
    End Sub
End Class
