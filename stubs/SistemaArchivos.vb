' Reemplazo de un solo miembro de la biblioteca de Visual Basic bajo Mono: ahi
' My.Computer.FileSystem.DeleteFile(archivo, UIOption, RecycleOption) busca un directorio,
' lanza DirectoryNotFoundException y deja el archivo. Se compila dentro del programa; las
' llamadas quedan como estan y el resto de FileSystem es el de la biblioteca.
Namespace My
    Partial Friend Class MyComputer
        Public Shadows ReadOnly Property FileSystem() As SistemaArchivos
            Get
                Return New SistemaArchivos
            End Get
        End Property
    End Class

    Friend Class SistemaArchivos
        Inherits Microsoft.VisualBasic.FileIO.FileSystem

        'Aqui no hay papelera: el archivo se borra siempre
        Public Shared Shadows Sub DeleteFile(ByVal file As String, ByVal showUI As FileIO.UIOption, ByVal recycle As FileIO.RecycleOption)
            System.IO.File.Delete(file)
        End Sub
    End Class
End Namespace
