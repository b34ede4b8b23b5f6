Imports FxAgro

<Collection("Servidores")>
Public Class Inicio
    <Fact>
    Public Sub Leer_conexiones_toma_la_predeterminada_con_la_clave_descifrada()
        Preparar("CONEXIONES")
        Funciones.Leer_conexiones()
        Assert.Equal("server=127.0.0.1," & Servidores.PuertoSql & "; initial catalog=CONEXIONES;user id=sa;password=demo ;connect timeout = 5", Funciones.Str_Conexion)
        Assert.Equal("CONEXIONES", Funciones.BaseDatos)

        Dim Carpeta As String = Preparar("SIN_INI")
        File.Delete(Path.Combine(Carpeta, "conexiones.ini"))
        Funciones.Leer_conexiones()
        Assert.Equal("", Funciones.Str_Conexion)
    End Sub

    <Fact>
    Public Sub Sin_conexiones_la_ventana_abre_y_no_hace_nada_mas()
        File.Delete(Path.Combine(Preparar("VENTANA"), "conexiones.ini"))
        Using Ventana As New Principal
            Ventana.Show()
            Assert.True(Ventana.Visible)
            Assert.Equal("...", Ventana.Texto_Licenciado_a.Text)
            Assert.True(Ventana.B_Analizar.Enabled)
            Assert.False(Ventana.B_Bajar.Enabled Or Ventana.B_Subir.Enabled Or Ventana.B_Ejecutar_SQL.Enabled)
            Assert.True(Ventana.B_Salir.Enabled)
            Ventana.B_Salir.PerformClick()
            Assert.False(Ventana.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub El_encabezado_muestra_licencia_y_version_y_lista_los_scripts_en_espera()
        Dim Carpeta As String = Preparar("ENCABEZADO")
        Escribir(Carpeta, "Script_SQL/uno.sql", "SELECT 1")
        Using Ventana As New Principal
            Ventana.Show()
            Assert.Equal("Cliente de Prueba", Ventana.Texto_Licenciado_a.Text)
            Assert.Equal("Licencia 0001", Ventana.Texto_Numero_Licencia.Text)
            Assert.Equal("Version_6", Ventana.Texto_Version.Text)
            Assert.Equal({"uno.sql Ejecutar"}, Filas())
            Assert.True(Ventana.B_Ejecutar_SQL.Enabled)
            Assert.False(Ventana.B_Analizar.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub Con_clave_equivocada_no_hay_encabezado()
        Preparar("CLAVE", "otra")
        Using Ventana As New Principal
            Dim Mensajes As List(Of String) = Responder("OK", AddressOf Ventana.Show)
            Assert.StartsWith("Trae SQL : Login failed for user 'sa'.", Mensajes.First)
            Assert.Equal("...", Ventana.Texto_Licenciado_a.Text)
            Assert.Equal("...", Ventana.Texto_Version.Text)
        End Using
    End Sub
End Class
