Imports FxAgro

<Collection("Servidores")>
Public Class Scripts
    <Fact>
    Public Sub Ejecutar_SQL_corre_cada_script_y_lo_borra_aunque_uno_falle()
        ' The folder name given to Preparar is the same one the second test's server paths use
        ' under Carpeta_Clientes, and scripts go into its Script_SQL subfolder.
        Dim Carpeta As String = Preparar("EJECUTAR")
        Escribir(Carpeta, "Script_SQL/a.sql", "CREATE TABLE Prueba (Id int, Nombre varchar(20)); INSERT INTO dbo.Prueba VALUES (1, 'uno');")
        Escribir(Carpeta, "Script_SQL/b.sql", "UPDATE dbo.INT_Configuracion SET Numero_Licencia = 'Licencia 0002'")
        Escribir(Carpeta, "Script_SQL/c.sql", "SELECT * FROM No_Existe")
        Using Ventana As New Principal
            Ventana.Show()
            ' Collects the messages shown while the click runs, replying OK to each.
            Dim Mensajes As List(Of String) = Responder("OK", AddressOf Ventana.B_Ejecutar_SQL.PerformClick)
            ' Only c.sql fails, and its error is the single message reported.
            Assert.StartsWith("Ejecuta SQL : SQLite Error 1: 'no such table: No_Existe'.", Assert.Single(Mensajes))
            ' Rows are sorted before comparing, so this check does not depend on the order scripts
            ' ran in.
            Assert.Equal({"a.sql OK", "b.sql OK", "c.sql OK"}, Filas().OrderBy(Function(f) f))
            ' Every script is deleted after the run, the failed c.sql included.
            Assert.Empty(Directory.GetFiles(Path.Combine(Carpeta, "Script_SQL")))
            Assert.True(Ventana.B_Analizar.Enabled)
            Assert.False(Ventana.B_Ejecutar_SQL.Enabled)
        End Using
        ' Read after the window closes, this shows a.sql and b.sql were committed even though
        ' c.sql failed.
        Dim Tabla As DataTable = Funciones.Trae_Sql("SELECT TOP 1 p.Nombre, c.Numero_Licencia FROM dbo.Prueba p, dbo.INT_Configuracion c")
        Assert.Equal("uno", Tabla.Rows(0)("Nombre"))
        Assert.Equal("Licencia 0002", Tabla.Rows(0)("Numero_Licencia"))
    End Sub

    <Fact>
    Public Sub Los_scripts_del_servidor_detienen_el_analisis_y_se_bajan_para_ejecutar()
        Dim Carpeta As String = Preparar("SCRIPTS")
        Escribir(Servidor("Carpeta_Clientes/SCRIPTS/Script_SQL"), "x.sql", "UPDATE INT_Configuracion SET Licenciado_a = 'Nuevo Cliente'")
        Escribir(Servidor("Carpeta_Clientes/SCRIPTS/Script_SQL"), "y.sql", "SELECT 1")
        Escribir(Servidor("Carpeta_Clientes/SCRIPTS/Script_SQL"), "w.sql", "SELECT 2")
        ' The report sits on the server beside the scripts, yet only the three scripts become
        ' rows.
        Escribir(Servidor("ReportesSTD"), "r.rpt", "r")
        Using Ventana As New Principal
            Ventana.Show()
            Ventana.B_Analizar.PerformClick()
            Assert.Equal({"w.sql Descargar", "x.sql Descargar", "y.sql Descargar"}, Filas())
            ' The button text gives the number of pending downloads.
            Assert.Equal("Descargar    3 Archivos", Ventana.B_Bajar.Text)

            'w.sql ya no esta en el servidor: su descarga falla y no se ejecuta
            File.Delete(Servidor("Carpeta_Clientes/SCRIPTS/Script_SQL/w.sql"))
            Ventana.B_Bajar.PerformClick()
            Assert.Equal({"w.sql Error", "x.sql Ejecutar", "y.sql Ejecutar"}, Filas())
            ' Each script is gone from the server afterwards, whether its download worked or not.
            Assert.Empty(Directory.GetFiles(Servidor("Carpeta_Clientes/SCRIPTS/Script_SQL")))
            Assert.Equal("SELECT 1", File.ReadAllText(Path.Combine(Carpeta, "Script_SQL", "y.sql")))

            Ventana.B_Ejecutar_SQL.PerformClick()
            ' w.sql keeps its Error status and is not executed.
            Assert.Equal({"w.sql Error", "x.sql OK", "y.sql OK"}, Filas())
        End Using
        Assert.Equal("Nuevo Cliente", Funciones.Trae_Sql("SELECT Licenciado_a FROM INT_Configuracion").Rows(0)(0))
    End Sub
End Class
