Imports System.IO
Imports System.Text
Imports System.Security.Cryptography
''' <summary>
''' Holds a file path and strings that the caller sets. Only p_Hash reads the file itself; name,
''' type, size and date are just stored values.
''' </summary>
Public Class Archivo
    Private miPathArchivo As String
    Private miNombre As String
    Private miTipo As String
    Private miPeso As String
    Private miHash As String
    Private miFechaModificacion As String
    ''' <summary>
    ''' Only stores the path. The file is not opened until p_Hash is read, so a missing file raises
    ''' an exception there.
    ''' </summary>
    Public Sub New(ByVal PathArchivo As String)
        miPathArchivo = PathArchivo
    End Sub

    Public Property p_Nombre() As String
        Set(ByVal value As String)
            miNombre = value
        End Set
        Get
            Return miNombre
        End Get
    End Property
    Public Property p_Tipo() As String
        Set(ByVal value As String)
            miTipo = value
        End Set
        Get
            Return miTipo
        End Get
    End Property
    Public Property p_Peso() As String
        Set(ByVal value As String)
            miPeso = value
        End Set
        Get
            Return miPeso
        End Get
    End Property
    Public Property p_FechaModificacion() As String
        Set(ByVal value As String)
            miFechaModificacion = value
        End Set
        Get
            Return miFechaModificacion
        End Get
    End Property
    Public ReadOnly Property p_Hash() As String
        Get
            ' Each read opens a new stream and hashes the whole file again. FileShare.ReadWrite
            ' lets this work while other processes are writing to the file.
            Dim fi As New FileStream(miPathArchivo, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)

            Return Me.getHash(fi, New MD5CryptoServiceProvider)
        End Get
    End Property
    ''' <summary>
    ''' Closes the stream passed to it in Finally, whether hashing succeeds or throws.
    ''' </summary>
    Private Function getHash(ByVal fs As FileStream, ByVal hash As HashAlgorithm) As String
        Dim iniPos As Long = fs.Position
        Try

            fs.Seek(0, SeekOrigin.Begin)


            Dim sb As New System.Text.StringBuilder
            For Each b As Byte In hash.ComputeHash(fs)
                ' "X2" gives two uppercase hex digits per byte, so byte 10 becomes "0A" and the
                ' 16-byte MD5 digest becomes a 32-character string.
                sb.Append(b.ToString("X2"))
            Next
            Return sb.ToString

        Finally
            fs.Seek(iniPos, SeekOrigin.Begin)
            fs.Close()
        End Try
    End Function
End Class
