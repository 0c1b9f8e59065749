Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The start, help, the host choice and closing before a run, on Form1 as My.Application creates it, and Form1's rules.</summary>
Public Class FormTests
    ''' <summary>
    ''' This builds the main form the way the application does. It creates My.MyApplication through
    ''' its non-public constructor, calls OnCreateMainForm to set MainForm, and then shows the form.
    ''' </summary>
    Private Shared Function Principal() As Form
        Dim tipo As Type = GetType(ConsultaS.Form1).Assembly.GetType("ConsultaS.My.MyApplication")
        Dim aplicacion As Object = Activator.CreateInstance(tipo, True)
        tipo.GetMethod("OnCreateMainForm", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(aplicacion, Nothing)
        Dim form As Form = tipo.GetProperty("MainForm", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(aplicacion)
        form.Show()
        ' Pumping messages lets the form's load-time handlers run before the tests read its
        ' controls.
        Application.DoEvents()
        Return form
    End Function

    Private Shared Function Llama(ByVal metodo As String, ParamArray argumentos As Object()) As Object
        Using form As New ConsultaS.Form1
            ' The private method runs on a fresh Form1 that is never shown, and the form is
            ' disposed afterwards.
            Return GetType(ConsultaS.Form1).GetMethod(metodo, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form, argumentos)
        End Using
    End Function

    <Fact>
    Public Sub StartShowsProductionHostAndConsultarDisabled()
        Dim form As Form = Principal()
        Assert.Equal("ConsultaS 2022-2 v1.8", form.Text)
        Assert.Equal("https://siagf.paperless.cl", form.Controls("TextBox4").Text)
        Assert.False(form.Controls("Button2").Enabled)
        Assert.False(form.Controls("TextBox1").Enabled)
        form.Close()
    End Sub

    <Fact>
    Public Sub AyudaOpensHelp()
        Dim form As Form = Principal()
        CType(form.Controls("Button3"), Button).PerformClick()
        Application.DoEvents()
        ' Single fails the test unless exactly one Form2 is open.
        Dim ayuda As Form = Application.OpenForms.OfType(Of ConsultaS.Form2)().Single()
        Assert.True(ayuda.Visible)
        Assert.StartsWith("Cómo realizo la consulta?" & vbCrLf & "1.-Debe generar un archivo de texto", ayuda.Controls("TextBox1").Text)
        ayuda.Close()
        form.Close()
    End Sub

    <Fact>
    Public Sub ProduccionSwitchesHost()
        Dim form As Form = Principal()
        Dim produccion As CheckBox = form.Controls("CheckBox1")
        ' Setting Checked updates TextBox4 before the next line runs, so the assert reads the new
        ' host.
        produccion.Checked = False
        Assert.Equal("https://siagfqa.paperless.cl", form.Controls("TextBox4").Text)
        produccion.Checked = True
        Assert.Equal("https://siagf.paperless.cl", form.Controls("TextBox4").Text)
        form.Close()
    End Sub

    <Fact>
    Public Sub ClosingBeforeAnyRunCloses()
        Dim form As Form = Principal()
        form.Close()
        Application.DoEvents()
        ' Closing a form opened with Show disposes it, so IsDisposed shows that the close went
        ' through.
        Assert.True(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub ValidaRutChecksDigitAndHyphen()
        Assert.True(CBool(Llama("ValidaRut", "12345678-5")))
        ' K is accepted as a check digit.
        Assert.True(CBool(Llama("ValidaRut", "10000013-K")))
        Assert.True(CBool(Llama("ValidaRut", "10000004-0")))
        ' The same rut that passes with a hyphen is rejected without one.
        Assert.False(CBool(Llama("ValidaRut", "123456785")))
    End Sub

    <Fact>
    Public Sub FffechaMapsPeriodAndRange()
        Assert.Equal("A", Llama("fffecha", 202202, "1 - 398.443"))
        Assert.Equal("-", Llama("fffecha", 202202, "1 - 366.987"))
        ' A four-digit year, like a 1999 period, gives E regardless of the range.
        Assert.Equal("E", Llama("fffecha", 2016, "1 - 366.987"))
        Assert.Equal("E", Llama("fffecha", 199901, "1 - 398.443"))
    End Sub
End Class
