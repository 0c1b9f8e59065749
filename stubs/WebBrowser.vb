' Stand-in for the Windows Forms WebBrowser control, compiled in only where the OS is not Windows:
' Mono's control needs a browser engine that is not available there. It keeps only the members
' that Form1 calls, and hands loading pages, cookies and form submission on to AngleSharp.
Imports AngleSharp
Imports AngleSharp.Dom
Imports AngleSharp.Html.Dom

Public Class WebBrowser
    Private ReadOnly contexto As IBrowsingContext = BrowsingContext.[New](Configuration.Default.WithDefaultLoader().WithDefaultCookies())
    Private cargando As Task(Of IDocument)
    Private pagina As IDocument

    ''' <summary>
    ''' Loads on the thread pool, so Form1's waits with Application.DoEvents see the page arrive. A
    ''' server that does not answer shows an empty page, as a browser shows its error page.
    ''' </summary>
    Private Sub Carga(ByVal abre As Func(Of Task(Of IDocument)))
        cargando = Task.Run(Async Function()
                                Dim documento As IDocument = Nothing
                                Try
                                    documento = Await abre()
                                Catch
                                End Try
                                If documento Is Nothing Then documento = Await contexto.OpenNewAsync()
                                Return documento
                            End Function)
    End Sub

    ''' <summary>The page shown: the previous one until a load has finished.</summary>
    Private Function Actual() As IDocument
        If cargando IsNot Nothing AndAlso cargando.IsCompleted Then
            pagina = cargando.Result
            cargando = Nothing
        End If
        Return pagina
    End Function

    Public Sub Navigate(ByVal urlString As String)
        Carga(Function() contexto.OpenAsync(urlString))
    End Sub

    Public ReadOnly Property ReadyState As WebBrowserReadyState
        Get
            If Actual() IsNot Nothing AndAlso cargando Is Nothing Then Return WebBrowserReadyState.Complete
            If cargando Is Nothing Then Return WebBrowserReadyState.Uninitialized
            Return WebBrowserReadyState.Loading
        End Get
    End Property

    Public ReadOnly Property Url As Uri
        Get
            If Actual() Is Nothing Then Return Nothing
            Return New Uri(pagina.Url)
        End Get
    End Property

    Public ReadOnly Property DocumentText As String
        Get
            If Actual() Is Nothing Then Return ""
            Return pagina.Source.Text
        End Get
    End Property

    Public ReadOnly Property Document As HtmlDocument
        Get
            If Actual() Is Nothing Then Return Nothing
            Return New HtmlDocument(Me, pagina)
        End Get
    End Property

    Public Class HtmlDocument
        Private ReadOnly navegador As WebBrowser
        Private ReadOnly documento As IDocument

        Friend Sub New(ByVal navegador As WebBrowser, ByVal documento As IDocument)
            Me.navegador = navegador
            Me.documento = documento
        End Sub

        Public ReadOnly Property All As HtmlElementCollection
            Get
                Return New HtmlElementCollection(navegador, documento)
            End Get
        End Property

        Public ReadOnly Property Body As HtmlElement
            Get
                Return New HtmlElement(navegador, documento.Body)
            End Get
        End Property
    End Class

    Public Class HtmlElementCollection
        Private ReadOnly navegador As WebBrowser
        Private ReadOnly documento As IDocument

        Friend Sub New(ByVal navegador As WebBrowser, ByVal documento As IDocument)
            Me.navegador = navegador
            Me.documento = documento
        End Sub

        ''' <summary>The element whose id or name is elementId; Nothing when the page has none.</summary>
        Public Function Item(ByVal elementId As String) As HtmlElement
            For Each elemento As IElement In documento.All
                If elemento.Id = elementId OrElse elemento.GetAttribute("name") = elementId Then
                    Return New HtmlElement(navegador, elemento)
                End If
            Next
            Return Nothing
        End Function
    End Class

    Public Class HtmlElement
        Private ReadOnly navegador As WebBrowser
        Private ReadOnly elemento As IElement

        Friend Sub New(ByVal navegador As WebBrowser, ByVal elemento As IElement)
            Me.navegador = navegador
            Me.elemento = elemento
        End Sub

        ''' <summary>On an input this is its value, as a browser fills it in.</summary>
        Public WriteOnly Property InnerText As String
            Set(value As String)
                If TypeOf elemento Is IHtmlInputElement Then
                    CType(elemento, IHtmlInputElement).Value = value
                Else
                    elemento.TextContent = value
                End If
            End Set
        End Property

        Public ReadOnly Property InnerHtml As String
            Get
                Return elemento.InnerHtml
            End Get
        End Property

        ''' <summary>"click" on a submit or image input sends its form; the answer becomes the page shown.</summary>
        Public Function InvokeMember(ByVal methodName As String) As Object
            Dim entrada = TryCast(elemento, IHtmlInputElement)
            If methodName = "click" AndAlso entrada IsNot Nothing AndAlso entrada.Form IsNot Nothing Then
                navegador.Carga(Function() entrada.Form.SubmitAsync(entrada))
            End If
            Return Nothing
        End Function
    End Class
End Class
