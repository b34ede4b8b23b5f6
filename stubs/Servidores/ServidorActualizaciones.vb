' Servidor de prueba en lugar del servidor de actualizaciones (no es el real): un servidor HTTP
' pequeno sobre un arbol de carpetas. La operacion SOAP Archivos lista los archivos de una
' carpeta; bajo FxUpdate/ entrega (GET), guarda (POST o PUT) y borra (DELETE) archivos.
' Las rutas no distinguen mayusculas, como en el servidor Windows.
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml.Linq

Public Class ServidorActualizaciones
    Private ReadOnly miRaiz As String
    Private ReadOnly miEscucha As New HttpListener

    Public Sub New(ByVal Puerto As Integer, ByVal Raiz As String)
        miRaiz = Raiz
        miEscucha.Prefixes.Add("http://*:" & Puerto & "/")
    End Sub

    Public Sub Iniciar()
        Directory.CreateDirectory(miRaiz)
        miEscucha.Start()
        Task.Run(Sub()
                     Do
                         Dim Contexto As HttpListenerContext = miEscucha.GetContext()
                         Task.Run(Sub() Atender(Contexto))
                     Loop
                 End Sub)
    End Sub

    Private Sub Atender(ByVal Contexto As HttpListenerContext)
        Dim Pedido As HttpListenerRequest = Contexto.Request
        Dim Partes As String() = Pedido.Url.AbsolutePath.Split("/"c, StringSplitOptions.RemoveEmptyEntries).Select(AddressOf Uri.UnescapeDataString).ToArray
        Dim Respuesta As Byte() = {}
        Try
            If Pedido.HttpMethod = "POST" AndAlso Partes.Length > 0 AndAlso Partes.Last.EndsWith(".asmx", StringComparison.OrdinalIgnoreCase) Then
                Respuesta = Soap(XDocument.Load(Pedido.InputStream))
                Contexto.Response.ContentType = "text/xml; charset=utf-8"
            ElseIf Partes.Length > 1 AndAlso Partes(0).Equals("FxUpdate", StringComparison.OrdinalIgnoreCase) Then
                Dim Ruta As String = Resolver(Partes.Skip(1))
                Select Case Pedido.HttpMethod
                    Case "GET"
                        Respuesta = File.ReadAllBytes(Ruta)
                    Case "POST", "PUT"
                        Directory.CreateDirectory(Path.GetDirectoryName(Ruta))
                        File.WriteAllBytes(Ruta, Contenido(Pedido))
                    Case "DELETE"
                        If Not File.Exists(Ruta) Then Throw New FileNotFoundException(Ruta)
                        File.Delete(Ruta)
                End Select
            Else
                Contexto.Response.StatusCode = 404
            End If
        Catch ex As Exception When TypeOf ex Is FileNotFoundException OrElse TypeOf ex Is DirectoryNotFoundException
            Contexto.Response.StatusCode = 404
        End Try
        Contexto.Response.OutputStream.Write(Respuesta, 0, Respuesta.Length)
        Contexto.Response.Close()
    End Sub

    'Archivos(carpeta): un elemento archivo por archivo, con los valores que el programa calcula para los locales
    Private Function Soap(ByVal Pedido As XDocument) As Byte()
        Dim Operacion As XElement = Pedido.Root.Elements.First(Function(e) e.Name.LocalName = "Body").Elements.First
        If Operacion.Name.LocalName <> "Archivos" Then Throw New FileNotFoundException(Operacion.Name.LocalName)
        Dim Carpeta As String = Resolver(Operacion.Elements.First(Function(e) e.Name.LocalName = "carpeta").Value.Split({"\"c, "/"c}, StringSplitOptions.RemoveEmptyEntries))
        Dim Lista As New XElement("archivos")
        If Directory.Exists(Carpeta) Then
            For Each Archivo As FileInfo In New DirectoryInfo(Carpeta).GetFiles().OrderBy(Function(a) a.Name, StringComparer.OrdinalIgnoreCase)
                Lista.Add(New XElement("archivo",
                                       New XAttribute("nombre", Archivo.Name),
                                       New XAttribute("fecha_modificacion", Archivo.LastWriteTime.ToString()),
                                       New XAttribute("tipo", Archivo.Extension),
                                       New XAttribute("peso", Math.Round(Archivo.Length / 1024).ToString()),
                                       New XAttribute("hash", Convert.ToHexString(MD5.HashData(File.ReadAllBytes(Archivo.FullName))))))
            Next
        End If
        Dim Soap_ As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
        Dim Ns As XNamespace = Operacion.Name.Namespace
        Dim Sobre As New XElement(Soap_ + "Envelope", New XAttribute(XNamespace.Xmlns + "soap", Soap_.NamespaceName),
                                  New XElement(Soap_ + "Body", New XElement(Ns + "ArchivosResponse", New XElement(Ns + "ArchivosResult", Lista))))
        Return Encoding.UTF8.GetBytes(Sobre.ToString(SaveOptions.DisableFormatting))
    End Function

    'El archivo de un formulario multipart (el que manda WebClient.UploadFile) o el cuerpo entero
    Private Shared Function Contenido(ByVal Pedido As HttpListenerRequest) As Byte()
        Dim Cuerpo As New MemoryStream
        Pedido.InputStream.CopyTo(Cuerpo)
        Dim Bytes As Byte() = Cuerpo.ToArray
        Dim Tipo As String = If(Pedido.ContentType, "")
        If Not Tipo.StartsWith("multipart/form-data") Then Return Bytes
        Dim Texto As String = Encoding.Latin1.GetString(Bytes)
        Dim Inicio As Integer = Texto.IndexOf(vbCrLf & vbCrLf) + 4
        Dim Final As Integer = Texto.LastIndexOf(vbCrLf & "--" & Tipo.Substring(Tipo.IndexOf("boundary=") + 9).Trim(""""c))
        Return Bytes.Skip(Inicio).Take(Final - Inicio).ToArray
    End Function

    'La ruta bajo la raiz, buscando cada parte sin distinguir mayusculas
    Private Function Resolver(ByVal Partes As IEnumerable(Of String)) As String
        Dim Ruta As String = miRaiz
        For Each Parte In Partes
            Dim Existente As String = If(Directory.Exists(Ruta), Directory.EnumerateFileSystemEntries(Ruta).FirstOrDefault(Function(e) Path.GetFileName(e).Equals(Parte, StringComparison.OrdinalIgnoreCase)), Nothing)
            Ruta = If(Existente, Path.Combine(Ruta, Parte))
        Next
        Return Ruta
    End Function
End Class
