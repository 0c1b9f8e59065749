''' <summary>
''' Fills TextBox1 with fixed Spanish help text when the form loads: how to prepare a text file with
''' one rut per line and no dots, run the query, and open the resulting ConsultaS file in Excel as
''' UTF-8.
''' </summary>
Public Class Form2
    Private Sub Form2_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The vbCrLf breaks put each step on its own line in a multiline box, and the doubled
        ' breaks leave a blank line between the three question sections.
        TextBox1.Text = "Cómo realizo la consulta?" & vbCrLf &
        "1.-Debe generar un archivo de texto donde en cada línea vaya solo un rut, sin puntos." & vbCrLf &
        "ejemplo: 12345678-5" & vbCrLf &
        "2.-Presione botón cargar archivo." & vbCrLf &
        "3.-Presione botón consultar." & vbCrLf & vbCrLf &
        "Cómo veo los resultados de la consulta?" & vbCrLf &
        "1.-La aplicación generará un archivo de texto con el nombre ConsultaS." & vbCrLf & vbCrLf &
        "Cómo leo el archivo desde Excel?" & vbCrLf &
        "1.-Debe entrar a Excel." & vbCrLf &
        "2.-Ir al menú archivo, opción abrir." & vbCrLf &
        "3.-Escoger opción todos los archivos (*.*)." & vbCrLf &
        "4.-Seleccionar archivo generado por la aplicación." & vbCrLf &
        "5.-En la opción Origen del archivo seleccionar 65001: Unicode (UTF-8)." & vbCrLf &
        "6.-Presionar botón siguiente y luego botón finalizar."
    End Sub
End Class
