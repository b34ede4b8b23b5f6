Imports FxAgro

<Collection("Servidores")>
Public Class Actualizacion
    'Un arbol con un archivo igual, uno cambiado, nuevos en cada carpeta, un Thumbs.db y un reporte especial propio
    Private Function Preparar_Arbol(ByVal Base As String, Optional ByVal Argumentos As String() = Nothing) As String
        Dim Carpeta As String = Preparar(Base, Argumentos:=Argumentos)
        Escribir(Servidor("ReportesSTD"), "Igual.rpt", "igual")
        Escribir(Servidor("ReportesSTD"), "Cambiado.rpt", "nuevo")
        Escribir(Servidor("ReportesSTD"), "Thumbs.db", "t")
        Escribir(Servidor("Librerias"), "Lib.dll", "lib")
        Escribir(Servidor("Version_6"), "FX.exe", "fx")
        Escribir(Servidor("Carpeta_Clientes/" & Base & "/Reportes"), "Especial.rpt", "especial")
        Escribir(Servidor("Carpeta_Clientes/" & Base & "/Main"), "Main.cfg", "main")
        Escribir(Carpeta, "Reportes/Igual.rpt", "igual")
        Escribir(Carpeta, "Reportes/Cambiado.rpt", "viejo")
        Escribir(Carpeta, "Main.cfg", "main")
        Escribir(Carpeta, "Reportes Especiales/Propio.rpt", "propio")
        Return Carpeta
    End Function

    <Fact>
    Public Sub Analizar_lista_lo_nuevo_lo_cambiado_y_lo_que_subir()
        Dim Carpeta As String = Preparar_Arbol("ANALISIS")
        Using Ventana As New Principal
            Ventana.Show()
            'Un archivo que otro programa tiene abierto para leer igual se compara
            Using Abierto As New FileStream(Path.Combine(Carpeta, "Reportes", "Igual.rpt"), FileMode.Open, FileAccess.Read, FileShare.Read)
                Ventana.B_Analizar.PerformClick()
            End Using
            Assert.Equal({"Cambiado.rpt Actualizar", "Lib.dll Descargar", "FX.exe Descargar", "Especial.rpt Descargar", "Propio.rpt Subir"}, Filas())
            Assert.Equal("Descargar    4 Archivos", Ventana.B_Bajar.Text)
            Assert.True(Ventana.B_Bajar.Enabled)
            Assert.Equal("Subir al Servidor    1 Archivos", Ventana.B_Subir.Text)
            Assert.False(Ventana.B_Subir.Enabled)
            Assert.False(Ventana.Mensaje.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub Descargar_trae_cada_archivo_a_su_carpeta()
        Dim Carpeta As String = Preparar_Arbol("DESCARGA")
        Using Ventana As New Principal
            Ventana.Show()
            Ventana.B_Analizar.PerformClick()
            Ventana.B_Bajar.PerformClick()
            Assert.Equal({"Cambiado.rpt  Ok  ", "Lib.dll  Ok  ", "FX.exe  Ok  ", "Especial.rpt  Ok  ", "Propio.rpt Subir"}, Filas())
            Assert.False(Ventana.B_Bajar.Enabled)
        End Using
        Assert.Equal("nuevo", File.ReadAllText(Path.Combine(Carpeta, "Reportes", "Cambiado.rpt")))
        Assert.Equal("lib", File.ReadAllText(Path.Combine(Carpeta, "Lib.dll")))
        Assert.Equal("fx", File.ReadAllText(Path.Combine(Carpeta, "FX.exe")))
        Assert.Equal("especial", File.ReadAllText(Path.Combine(Carpeta, "Reportes Especiales", "Especial.rpt")))
    End Sub

    <Fact>
    Public Sub En_modo_supervisor_Subir_pone_el_archivo_en_el_servidor()
        Preparar_Arbol("SUPERVISOR")
        Using Ventana As New Principal
            Ventana.Show()
            GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Ventana.Texto_Licenciado_a, {EventArgs.Empty})
            Assert.Equal(Drawing.Color.Red, Ventana.Texto_Licenciado_a.ForeColor)
            Ventana.B_Analizar.PerformClick()
            Assert.True(Ventana.B_Subir.Enabled)
            Ventana.B_Subir.PerformClick()
            Assert.Equal("Propio.rpt OK", Filas().Last)
        End Using
        Assert.Equal("propio", File.ReadAllText(Servidor("Carpeta_Clientes/SUPERVISOR/Reportes/Propio.rpt")))
    End Sub

    <Fact>
    Public Sub Sin_nada_que_hacer_muestra_que_esta_actualizado()
        Preparar("AL_DIA")
        Using Ventana As New Principal
            Ventana.Show()
            Ventana.B_Analizar.PerformClick()
            Assert.Empty(Filas())
            Assert.True(Ventana.Mensaje.Visible)
            Assert.False(Ventana.B_Bajar.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub Con_un_argumento_analiza_al_abrir()
        Preparar_Arbol("ARGUMENTO", {"/auto"})
        Using Ventana As New Principal
            Ventana.Show()
            Assert.Equal(5, Filas().Count)
            Assert.True(Ventana.B_Bajar.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub Analizar_ofrece_cerrar_FX_y_lo_cierra()
        Dim Carpeta As String = Preparar("CERRAR")
        File.Copy("/bin/sleep", Path.Combine(Carpeta, "FX"), True)
        Dim FX As Process = Process.Start(Path.Combine(Carpeta, "FX"), "60")
        Using Ventana As New Principal
            Ventana.Show()
            Dim Mensajes As List(Of String) = Responder("Yes", AddressOf Ventana.B_Analizar.PerformClick)
            Assert.Equal("Debe Cerrar FX Antes de Continuar", Mensajes.First)
            Assert.True(FX.WaitForExit(5000))
            Assert.True(Ventana.Mensaje.Visible)
        End Using

        File.Copy("/bin/sleep", Path.Combine(Carpeta, "AGROFX"), True)
        Dim AGROFX As Process = Process.Start(Path.Combine(Carpeta, "AGROFX"), "60")
        Dim Cerrados As Boolean
        Assert.Equal({"Debe Cerrar AGROFX Antes de Continuar"}, Responder("Yes", Sub() Cerrados = Funciones.Cerrar_FX()))
        Assert.True(Cerrados)
        Assert.True(AGROFX.WaitForExit(5000))
    End Sub
End Class
