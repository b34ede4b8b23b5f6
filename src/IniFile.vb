Imports System.IO
Imports System.Text
Public Class IniFile
    Private miSecciones As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)

    Public Sub New(ByVal PathArchivo As String)
        'conexiones.ini es ANSI: Latin-1 deja llegar enteros los caracteres 128-255
        Dim Seccion As Dictionary(Of String, String) = Nothing
        For Each Linea As String In File.ReadAllLines(PathArchivo, Encoding.GetEncoding(28591))
            Linea = Linea.Trim(" "c, ControlChars.Tab)
            If Linea.StartsWith("[") AndAlso Linea.EndsWith("]") Then
                Seccion = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                miSecciones(Linea.Substring(1, Linea.Length - 2)) = Seccion
            ElseIf Seccion IsNot Nothing AndAlso Linea.Contains("=") Then
                Seccion(Linea.Substring(0, Linea.IndexOf("=")).Trim) = Linea.Substring(Linea.IndexOf("=") + 1).Trim(" "c, ControlChars.Tab)
            End If
        Next
    End Sub

    Public Function GetString(ByVal Seccion As String, ByVal Clave As String, ByVal Predeterminado As String) As String
        If miSecciones.ContainsKey(Seccion) AndAlso miSecciones(Seccion).ContainsKey(Clave) Then
            Return miSecciones(Seccion)(Clave)
        End If
        Return Predeterminado
    End Function
End Class
