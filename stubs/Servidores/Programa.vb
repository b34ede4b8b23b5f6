' Inicia los servidores de prueba que se piden (ver README):
'   Servidores sql PUERTO CARPETA_BASES USUARIO CLAVE   http PUERTO CARPETA_ARBOL
Module Programa
    Sub Main(ByVal Argumentos As String())
        Dim i As Integer = 0
        While i < Argumentos.Length
            If Argumentos(i) = "sql" Then
                Call New ServidorSql(CInt(Argumentos(i + 1)), Argumentos(i + 2), Argumentos(i + 3), Argumentos(i + 4)).Iniciar()
                i += 5
            ElseIf Argumentos(i) = "http" Then
                Call New ServidorActualizaciones(CInt(Argumentos(i + 1)), Argumentos(i + 2)).Iniciar()
                i += 3
            Else
                Console.Error.WriteLine("Uso: Servidores [sql PUERTO CARPETA USUARIO CLAVE] [http PUERTO CARPETA]")
                Environment.Exit(2)
            End If
        End While
        Console.WriteLine("listo")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
