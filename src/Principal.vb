Imports System.Web.Services
Imports System.Net

''' <summary>
''' Form that keeps a local installation in step with an update server: it compares the subfolders
''' of _dir with server listings by name and Archivo hash, downloads new or changed files, uploads
''' extra local client reports, and runs downloaded SQL scripts against the database. Every step
''' appends rows to the shared Listado table shown in Grid1, and the later buttons act only on rows
''' whose Accion they recognise ("Descargar", "Actualizar", "Subir", "Ejecutar"). The usual order is
''' Analizar (Actualizar), then Bajar, then Ejecutar_SQL or Subir. Scripts still waiting in
''' Script_SQL take priority: while any are present, analysis lists only them and contacts no
''' server. _Supervisor decides whether uploads can be started.
''' </summary>
Public Class Principal
    Private Sub Principal_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Stops the framework from sending an "Expect: 100-continue" header and waiting for the
        ' server's interim reply before request bodies; this covers the web service calls and
        ' uploads below.
        System.Net.ServicePointManager.Expect100Continue = False
        ' Connection settings and the tables (including Listado) must exist before any query or
        ' grid binding, so these two calls come first; everything after depends on Str_Conexion
        ' being non-empty.
        Call Leer_conexiones()
        Call Crea_Tablas()
        If Str_Conexion.Length > 0 Then
            Dim _Dr As DataRow
            Dim _Dt, _Dt_Script, _Dt_Version As DataTable
            Dim _Dr_script, _Dr_version As DataRow
            ' Licence fields come from the first configuration row, with NULLs turned into empty
            ' strings so the label assignments never receive DBNull.
            _Dt = Trae_Sql("SELECT TOP 1 isnull(Licenciado_a,'') as Licenciado_a,isnull(Numero_Licencia,'') as Numero_Licencia,isnull(Clave_Seguridad,'') as Clave_Seguridad FROM dbo.INT_Configuracion")
            If _Dt.Rows.Count > 0 Then
                For Each _Dr In _Dt.Rows
                    Texto_Licenciado_a.Text = _Dr("Licenciado_a")
                    Texto_Numero_Licencia.Text = _Dr("Numero_Licencia")
                    Texto_Version.Text = _Dr("Clave_Seguridad")
                Next
            End If

            ' A version row from UTI_Verifica_Version overwrites the Clave_Seguridad text set
            ' above. Actualizar later reuses this label's text, upper-cased, as a server folder
            ' name.
            _Dt_Version = Trae_Sql("UTI_Verifica_Version")
            If _Dt_Version.Rows.Count > 0 Then
                For Each _Dr_version In _Dt_Version.Rows
                    Texto_Version.Text = "Version_" + _Dr_version("Version")
                Next
            End If

            ' Scripts left over from an earlier download are offered for execution at once, and
            ' analysis is disabled until they have been run.
            _Dt_Script = Informacion_Directorio_Local("Script_SQL")
            If _Dt_Script.Rows.Count > 0 Then
                B_Ejecutar_SQL.Enabled = True
                B_Analizar.Enabled = False
                For Each _Dr_script In _Dt_Script.Rows
                    Call Actualizar_Listado(_Dr_script("nombre"), "R", "", "", _Dr_script("Peso"), _Dr_script("fecha_modificacion"), "Ejecutar")
                Next
            End If

            Grid1.DataSource = Listado
            Call CreaFormato()
            Me.Refresh()
            Me.Show()

            ' Any command-line argument, whatever its value, starts the analysis automatically
            ' once the form is shown.
            Dim _Args As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Application.CommandLineArgs
            If IsNothing(_Args) = False Then
                If _Args.Count > 0 Then
                    Call B_Analizar_Click(Nothing, Nothing)
                End If
            End If

        End If

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Builds a table describing every file directly inside _dir + _Directorio, creating the folder
    ''' first so an empty table is returned rather than an exception. Its column names match the
    ''' server listing so rows from both sides can be compared field by field.
    ''' </summary>
    Private Function Informacion_Directorio_Local(ByVal _Directorio As String) As DataTable
        Dim _row As DataRow
        If My.Computer.FileSystem.DirectoryExists(_dir + _Directorio) = False Then
            Call My.Computer.FileSystem.CreateDirectory(_dir + _Directorio)
        End If
        Dim _Tabla As New DataTable("Datos")
        _Tabla.Columns.Add("nombre", System.Type.GetType("System.String"))
        _Tabla.Columns.Add("fecha_modificacion", System.Type.GetType("System.String"))
        _Tabla.Columns.Add("tipo", System.Type.GetType("System.String"))
        _Tabla.Columns.Add("peso", System.Type.GetType("System.String"))
        _Tabla.Columns.Add("hash", System.Type.GetType("System.String"))
        Dim _obtainDir As New System.IO.DirectoryInfo(_dir + _Directorio)
        Dim _obtain As System.IO.FileInfo() = _obtainDir.GetFiles()
        For Each archivito As System.IO.FileInfo In _obtain
            Dim _Archivo As New Archivo(archivito.FullName)
            _row = _Tabla.NewRow()
            _row("nombre") = archivito.Name
            _row("fecha_modificacion") = archivito.LastWriteTime
            _row("tipo") = archivito.Extension
            ' Size is stored in whole kilobytes using Math.Round's default round-half-to-even:
            ' 1536 bytes gives 1.5, which becomes "2", and 2560 bytes gives 2.5, which also
            ' becomes "2".
            _row("peso") = Math.Round(archivito.Length / 1024).ToString
            ' The hash from Archivo is what Procesar_Carpetas and Sincronisa_Directorios_Locales
            ' compare to decide whether a file changed.
            _row("hash") = _Archivo.p_Hash
            _Tabla.Rows.Add(_row)
        Next
        Return _Tabla
    End Function

    ''' <summary>
    ''' Asks the web service's Archivos method for the file listing of a server folder and loads its
    ''' XML into a table whose columns mirror Informacion_Directorio_Local.
    ''' </summary>
    Public Function Informacion_Directorio_Servidor(ByVal _Directorio As String) As DataTable


        Dim _Service As New cl.cyraria.www.Service
        Dim _Dataset As New DataSet
        Dim _Dt As New DataTable("archivo")

        _Dt.Columns.Add("nombre", System.Type.GetType("System.String"))
        _Dt.Columns.Add("fecha_modificacion", System.Type.GetType("System.String"))
        _Dt.Columns.Add("tipo", System.Type.GetType("System.String"))
        _Dt.Columns.Add("peso", System.Type.GetType("System.String"))
        _Dt.Columns.Add("hash", System.Type.GetType("System.String"))

        ' With attribute mapping, each file is expected as one XML element whose nombre,
        ' fecha_modificacion, tipo, peso and hash values are attributes.
        _Dt.Columns("nombre").ColumnMapping = MappingType.Attribute
        _Dt.Columns("fecha_modificacion").ColumnMapping = MappingType.Attribute
        _Dt.Columns("tipo").ColumnMapping = MappingType.Attribute
        _Dt.Columns("peso").ColumnMapping = MappingType.Attribute
        _Dt.Columns("hash").ColumnMapping = MappingType.Attribute

        _Dataset.Tables.Add(_Dt)
        For Each _Dt In _Dataset.Tables
            _Dt.BeginLoadData()
        Next

        ' The service returns an XML node; its OuterXml is read back through a StringReader so the
        ' DataSet can parse it against the columns defined above.
        Dim lista As String = _Service.Archivos(_Directorio).OuterXml
        Dim _SR As New System.IO.StringReader(lista)
        _Dataset.ReadXml(_SR, XmlReadMode.Auto)
        For Each _Dt In _Dataset.Tables
            _Dt.EndLoadData()
        Next

        ' Both loops reuse _Dt as their iteration variable, so the table returned is the last
        ' table in the DataSet after ReadXml.
        Return _Dt

    End Function


    ''' <summary>
    ''' Appends one row to the shared Listado table. Origen is "R" for server-side entries and "L"
    ''' for local files awaiting upload, and Accion is the state the button handlers later match on.
    ''' </summary>
    Public Sub Actualizar_Listado(ByVal _Nombre As String, _
                                  ByVal _Origen As String, _
                                  ByVal _UbicacionL As String, _
                                  ByVal _UbicacionR As String, _
                                  ByVal _Tamano As Integer, _
                                  ByVal _fecha As String, _
                                  ByVal _Accion As String)

        Dim _Dr As DataRow
        _Dr = Listado.NewRow()
        _Dr("Nombre") = _Nombre
        _Dr("Origen") = _Origen
        _Dr("UbicacionR") = _UbicacionR
        _Dr("UbicacionL") = _UbicacionL
        _Dr("Tamano") = _Tamano
        _Dr("Fecha") = _fecha
        _Dr("Accion") = _Accion
        Listado.Rows.Add(_Dr)
    End Sub

    Private Sub B_Analizar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B_Analizar.Click
        Dim Result As Boolean

2:      Result = Cerrar_FX()
        If Result = False Then
            GoTo 2
        End If
        Call Actualizar()
    End Sub

    ''' <summary>
    ''' Rebuilds Listado and sets the buttons. If Script_SQL is not empty, only those scripts are
    ''' listed. Otherwise server folders are compared in a fixed order, and the method returns early
    ''' when new scripts are found, so scripts are downloaded and run before any other file is
    ''' considered.
    ''' </summary>
    Private Sub Actualizar()
        If Str_Conexion.Length = 0 Then
            Exit Sub
        End If

        Texto_Barra.Text = "Analizando Directorios Locales"
        Texto_Barra.Refresh()
        Barra.Style = ProgressBarStyle.Marquee
        Barra.Refresh()
        Mensaje.Visible = False
        Mensaje.Refresh()

        Dim _Dt_local_sql As DataTable
        Dim _Dr As DataRow

        If My.Computer.FileSystem.DirectoryExists(_dir + "Script_SQL") = False Then
            Call My.Computer.FileSystem.CreateDirectory(_dir + "Script_SQL")
        End If

        'Vaciamos el Listado
        Listado.Clear()
        ' Listado is emptied here so rows from an earlier run are not mixed into the new result.
        Grid1.Refresh()

        _Dt_local_sql = Informacion_Directorio_Local("Script_SQL")
        If _Dt_local_sql.Rows.Count > 0 Then
            B_Ejecutar_SQL.Enabled = True
            For Each _Dr In _Dt_local_sql.Rows
                Call Actualizar_Listado(_Dr("nombre"), "R", "", "", _Dr("Peso"), _Dr("fecha_modificacion"), "Ejecutar")
            Next
        Else
            B_Bajar.Enabled = False
            B_Ejecutar_SQL.Enabled = False
            B_Subir.Enabled = False


            Texto_Barra.Text = "Estableciendo Conexion Con Servidor de Actualizaciones ..."
            Texto_Barra.Refresh()
            If My.Computer.FileSystem.DirectoryExists(_dir + "Reportes") = False Then
                Call My.Computer.FileSystem.CreateDirectory(_dir + "Reportes")
            End If
            If My.Computer.FileSystem.DirectoryExists(_dir + "Reportes Especiales") = False Then
                Call My.Computer.FileSystem.CreateDirectory(_dir + "Reportes Especiales")
            End If
            If My.Computer.FileSystem.DirectoryExists(_dir + "Main") = False Then
                Call My.Computer.FileSystem.CreateDirectory(_dir + "Main")
            End If

            ' The list is empty again at this point, because Script_SQL had no files and the
            ' server comparisons start from nothing.
            Listado.Clear()
            Dim _cont_descarga As Integer = 0

            ' Client scripts are checked first. Whatever else the server holds is not looked at
            ' while scripts are pending.
            _cont_descarga += Procesar_Carpetas("Script_SQL\", "\Carpeta_Clientes\" + BaseDatos + "\Script_SQL\")

            Barra.Style = ProgressBarStyle.Blocks

            ' Returning here leaves B_Bajar enabled for the scripts alone; the other folders are
            ' analysed after they have been downloaded, executed and deleted.
            If _cont_descarga > 0 Then
                B_Bajar.Text = "Descargar    " + _cont_descarga.ToString + " Archivos"
                B_Bajar.Enabled = True
                Exit Sub
            End If

            B_Ejecutar_SQL.Enabled = False

            B_Bajar.Text = "Descargar Archivos"

            Texto_Barra.Text = "Analizando Reportes"
            Texto_Barra.Refresh()
            _cont_descarga += Procesar_Carpetas("Reportes\", "\ReportesSTD\")

            Texto_Barra.Text = "Analizando Librerias"
            Texto_Barra.Refresh()
            ' An empty local folder means library files are compared against the root of _dir
            ' itself.
            _cont_descarga += Procesar_Carpetas("", "\Librerias\")

            Texto_Barra.Text = "Analizando Aplicacion Principal"
            Texto_Barra.Refresh()
            ' The main application folder on the server is named by the version label, for example
            ' "Version_3" becomes "\VERSION_3\".
            Dim Carpeta As String = Texto_Version.Text.ToUpper.Trim
            _cont_descarga += Procesar_Carpetas("", "\" + Carpeta + "\")

            _cont_descarga += Procesar_Carpetas("Reportes Especiales\", "\Carpeta_Clientes\" + BaseDatos + "\Reportes\")
            _cont_descarga += Procesar_Carpetas("", "\Carpeta_Clientes\" + BaseDatos + "\Main\")
            Texto_Barra.Text = ""
            Barra.Value = 0

            Dim _cont_subidas As Integer = 0

            ' Only client-specific special reports are ever offered for upload.
            _cont_subidas += Analizar_Subidas("Reportes Especiales\", "\Carpeta_Clientes\" + BaseDatos + "\Reportes\")

            If _cont_descarga > 0 Then
                B_Bajar.Text = "Descargar    " + _cont_descarga.ToString + " Archivos"
                B_Bajar.Enabled = True
            Else
                B_Bajar.Text = "Descargar Archivos"
                B_Bajar.Enabled = False
            End If
            If _Supervisor Then
                If _cont_subidas > 0 Then
                    B_Subir.Text = "Subir al Servidor    " + _cont_subidas.ToString + " Archivos"
                    B_Subir.Enabled = True
                Else
                    B_Subir.Text = "Subir al Servidor"
                    B_Subir.Enabled = False
                End If
            Else
                ' Non-supervisors still see how many files could be uploaded, but the button stays
                ' disabled; double-clicking the licence label toggles _Supervisor.
                B_Subir.Text = "Subir al Servidor    " + _cont_subidas.ToString + " Archivos"
                B_Subir.Enabled = False
            End If

            Texto_Barra.Text = ""
            Barra.Value = 0
            If _cont_subidas + _cont_descarga = 0 Then
                ' The message appears only when nothing needs downloading or uploading.
                Mensaje.Visible = True
            Else
                Mensaje.Visible = False
            End If

        End If
    End Sub

    ''' <summary>
    ''' Compares one server folder with its local counterpart: files missing locally become
    ''' "Descargar", and files whose hash differs become "Actualizar". Returns how many rows were
    ''' added.
    ''' </summary>
    Private Function Procesar_Carpetas(ByVal _DirectorioL As String, _
                                       ByVal _DirectorioR As String) As Integer
        Dim _Dt_updt_http As DataTable
        Dim _Dr As DataRow
        Dim _Archivo As Archivo
        Dim Cantidad, _Cont As String
        _Dt_updt_http = Informacion_Directorio_Servidor(_DirectorioR)

        Dim _cont_descarga As Integer = 0
        Cantidad = _Dt_updt_http.Rows.Count
        _Cont = 1
        For Each _Dr In _Dt_updt_http.Rows
            ' Thumbs.db entries and names that fail Es_Nombre_Archivo are skipped, so a
            ' server-supplied name can never point outside _dir + _DirectorioL.
            If _Dr("Nombre").ToString.ToUpper <> "THUMBS.DB" AndAlso Es_Nombre_Archivo(_Dr("Nombre").ToString) Then
                Texto_Barra.Text = "Procesando ==>  " + _DirectorioR + _Dr("nombre")
                Texto_Barra.Refresh()
                ' Progress is a percentage of all listed rows: with 4 rows the first accepted file
                ' shows 25 and the fourth 100. Skipped rows do not advance _Cont, so the bar may
                ' stop short of 100.
                Barra.Value = (_Cont / Cantidad * 100)
                _Cont += 1

                If My.Computer.FileSystem.FileExists(_dir + _DirectorioL + _Dr("Nombre")) Then
                    _Archivo = New Archivo(_dir + _DirectorioL + _Dr("Nombre"))
                    If _Archivo.p_Hash <> _Dr("Hash") Then
                        'Actualizamos Listado
                        Call Actualizar_Listado(_Dr("nombre"), "R", _DirectorioL, _DirectorioR, _Dr("Peso"), _Dr("fecha_modificacion"), "Actualizar")
                        _cont_descarga += 1
                    End If
                Else
                    Call Actualizar_Listado(_Dr("nombre"), "R", _DirectorioL, _DirectorioR, _Dr("Peso"), _Dr("fecha_modificacion"), "Descargar")
                    _cont_descarga += 1
                End If
            End If
        Next
        Texto_Barra.Text = ""
        Barra.Value = 0
        Return _cont_descarga
    End Function

    ''' <summary>
    ''' Accepts only a plain file name with no directory part. For example "sub\a.txt" fails the
    ''' invalid-character test, and ".." passes the first two tests but is rejected by the last
    ''' line.
    ''' </summary>
    Private Function Es_Nombre_Archivo(ByVal _Nombre As String) As Boolean
        If String.IsNullOrEmpty(_Nombre) Then Return False
        If _Nombre.IndexOfAny(System.IO.Path.GetInvalidFileNameChars()) >= 0 Then Return False
        If _Nombre <> System.IO.Path.GetFileName(_Nombre) Then Return False
        Return _Nombre <> "." AndAlso _Nombre <> ".."
    End Function

    ''' <summary>
    ''' Lists local files that the server folder lacks as "Subir". Matching is by name only, so a
    ''' changed local file that exists on the server under the same name is not offered.
    ''' </summary>
    Private Function Analizar_Subidas(ByVal _DirectorioL As String, _
                                      ByVal _DirectorioR As String) As Integer
        Dim _Dt_L As DataTable
        Dim _Dt_R As DataTable
        Dim _Dr_l As DataRow
        Dim _Dr_r As DataRow
        Dim Cantidad, _Cont As String
        Dim Flag As Boolean

        ' Informacion_Directorio_Local creates the local folder if it is missing, so a fresh
        ' install simply yields no uploads.
        _Dt_L = Informacion_Directorio_Local(_DirectorioL)
        _Dt_R = Informacion_Directorio_Servidor(_DirectorioR)

        Flag = False
        Dim _Cont_subidas As Integer = 0
        Cantidad = _Dt_L.Rows.Count
        _Cont = 1
        For Each _Dr_l In _Dt_L.Rows
            Texto_Barra.Text = "Analizando ==>  " + _DirectorioR + _Dr_l("nombre")
            Texto_Barra.Refresh()
            Barra.Value = (_Cont / Cantidad * 100)
            _Cont += 1
            Flag = False
            For Each _Dr_r In _Dt_R.Rows
                If _Dr_r("nombre") = _Dr_l("Nombre") Then
                    Flag = True
                    Exit For
                End If
            Next
            If Flag = False Then
                Call Actualizar_Listado(_Dr_l("nombre"), "L", _DirectorioL, _DirectorioR, _Dr_l("Peso"), _Dr_l("fecha_modificacion"), "Subir")
                _Cont_subidas += 1
            End If
        Next
        Texto_Barra.Text = ""
        Barra.Value = 0
        Return _Cont_subidas
    End Function

    ''' <summary>
    ''' Backslashes from the folder arguments become forward slashes on both paths before the file
    ''' is sent to the server URL.
    ''' </summary>
    Private Sub Subir_Archivo(ByVal _Archivo As String, ByVal _DirectorioL As String, ByVal _DirectorioR As String)

        Dim _DirNetwork As String = "http://updates.example/FxUpdate/"

        Dim Ubicacion_Http As String = (_DirNetwork + _DirectorioR + _Archivo).Replace("\", "/")
        Dim Ubicacion_Pc As String = (_dir + _DirectorioL + _Archivo).Replace("\", "/")

        My.Computer.Network.UploadFile(Ubicacion_Pc, New Uri(Ubicacion_Http))
    End Sub

    ''' <summary>
    ''' Returns False instead of throwing on any failure, so B_Bajar_Click can mark that row "Error"
    ''' and go on with the rest.
    ''' </summary>
    Private Function Bajar_Archivo(ByVal _Archivo As String, ByVal _DirectorioL As String, ByVal _DirectorioR As String) As Boolean

        Dim _Ok_Result As Boolean = True
        Dim _Uri As System.Uri

        Dim _DirNetwork As String = "http://updates.example/FxUpdate/"

        Dim Ubicacion_Http As String = _DirNetwork + _DirectorioR + _Archivo
        Dim Ubicacion_Pc As String = _dir + _DirectorioL + _Archivo

        Ubicacion_Http = Ubicacion_Http.Replace("\", "/")
        Ubicacion_Pc = Ubicacion_Pc.Replace("\", "/")

        Try
            ' File.Delete does nothing when the file does not exist, so new files and updates go
            ' through the same path.
            System.IO.File.Delete(Ubicacion_Pc)
            _Uri = New Uri(Ubicacion_Http)
            My.Computer.Network.DownloadFile(_Uri, Ubicacion_Pc)
        Catch _Bajar As WebException
            _Ok_Result = False
        Catch ex As Exception
            _Ok_Result = False
        End Try
        Return _Ok_Result
    End Function

    Private Sub Eliminar_Archivo_Servidor(ByVal _Archivo As String, ByVal _DirectorioR As String)

        Dim _DirNetwork As String = "http://updates.example/FxUpdate/"

        ' Issues an HTTP DELETE on the server copy; GetResponse throws a WebException if the
        ' server answers with an error status.
        Dim _Request As WebRequest = WebRequest.Create((_DirNetwork + _DirectorioR + _Archivo).Replace("\", "/"))
        _Request.Method = "DELETE"
        _Request.GetResponse().Close()
    End Sub

    ''' <summary>
    ''' Downloads every "Descargar" and "Actualizar" row and records the outcome in Accion.
    ''' Downloaded scripts are deleted from the server and switched to "Ejecutar" so B_Ejecutar_SQL
    ''' will run them.
    ''' </summary>
    Private Sub B_Bajar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B_Bajar.Click
        Dim _Dr As DataRow
        Dim _Resultado As Boolean
        Dim _Flag_Scripts As Boolean
        Dim Cantidad, Actual As Integer

        Try
            ' Locally cached parameters are removed before downloading; any error, such as the
            ' folder not existing, is ignored.
            My.Computer.FileSystem.DeleteDirectory(_dir + "\ParametrosLocales", FileIO.DeleteDirectoryOption.DeleteAllContents)
        Catch ex As Exception

        End Try

        _Resultado = True
        _Flag_Scripts = False

        Cantidad = Listado.Rows.Count
        Actual = 0

        For Each _Dr In Listado.Rows

            Actual = Actual + 1
            Texto_Barra.Text = "Descargando ==>  " + _Dr("UbicacionL") + _Dr("nombre")
            Texto_Barra.Refresh()
            Barra.Value = (Actual / Cantidad * 100)

            If _Dr("Accion") = "Descargar" Or _Dr("Accion") = "Actualizar" Then
                If _Dr("Accion") = "Actualizar" Then
                    ' Files marked for update are deleted permanently before the new copy is
                    ' fetched.
                    Call My.Computer.FileSystem.DeleteFile(_dir + _Dr("UbicacionL") + _Dr("Nombre"), FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
                End If

                If Bajar_Archivo(_Dr("Nombre"), _Dr("UbicacionL"), _Dr("UbicacionR")) = True Then
                    If _Dr("UbicacionL") = "Script_SQL\" Then
                        _Dr("Accion") = "Ejecutar"
                        _Flag_Scripts = True
                        ' Removing the script from the server stops later analyses from offering
                        ' it again once it has been executed.
                        Call Eliminar_Archivo_Servidor(_Dr("Nombre"), _Dr("UbicacionR"))
                    Else
                        _Dr("Accion") = " Ok  "
                    End If
                Else
                    _Dr("Accion") = "Error"
                End If
            End If
        Next

        B_Bajar.Enabled = False

        If _Flag_Scripts Then
            B_Ejecutar_SQL.Enabled = True
        Else
            B_Ejecutar_SQL.Enabled = False
        End If


        Texto_Barra.Text = ""
        Barra.Value = 0

    End Sub

    ''' <summary>
    ''' Uploads every row marked "Subir" and marks it "OK". An upload error is not caught here, so
    ''' it ends the loop with the remaining rows untouched.
    ''' </summary>
    Private Sub B_Subir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B_Subir.Click
        Dim Cantidad, Actual As Integer
        Dim _Dr As DataRow
        Cantidad = Listado.Rows.Count
        Actual = 0

        For Each _Dr In Listado.Rows
            Actual = Actual + 1
            Texto_Barra.Text = "Subiendo ==>  " + _Dr("UbicacionL") + _Dr("nombre")
            Texto_Barra.Refresh()
            Barra.Value = (Actual / Cantidad * 100)
            If _Dr("Accion") = "Subir" Then
                Subir_Archivo(_Dr("Nombre"), _Dr("UbicacionL"), _Dr("UbicacionR"))
                _Dr("Accion") = "OK"
            End If
        Next
        Barra.Value = 0
        B_Subir.Enabled = False
    End Sub

    Private Sub B_Salir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B_Salir.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs each "Ejecutar" script in Listado order and then moves the file to the recycle bin.
    ''' Deleting it clears Script_SQL, which lets the next Actualizar move on to the server
    ''' comparisons.
    ''' </summary>
    Private Sub B_Ejecutar_SQL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B_Ejecutar_SQL.Click
        Dim _Dr As DataRow
        Dim script As String
        For Each _Dr In Listado.Rows
            If _Dr("Accion") = "Ejecutar" Then
                script = My.Computer.FileSystem.ReadAllText(_dir + "Script_SQL\" + _Dr("nombre"))
                Call Ejecuta_Sql(script)
                My.Computer.FileSystem.DeleteFile(_dir + "Script_SQL\" + _Dr("nombre"), Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin)
                _Dr("Accion") = "OK"
            End If

        Next
        B_Ejecutar_SQL.Enabled = False
        B_Analizar.Enabled = True

    End Sub

    ''' <summary>
    ''' Columns exist only after Grid1 is bound to Listado, so this must run after DataSource is
    ''' set.
    ''' </summary>
    Private Sub CreaFormato()
        Grid1.Columns("Origen").Visible = False
        Grid1.Columns("UbicacionL").Visible = False
        Grid1.Columns("Fecha").Visible = False
        Grid1.Columns("UbicacionR").Width = 90
        Grid1.Columns("Nombre").Width = 280
        Grid1.Columns("Tamano").Width = 80
        Grid1.Columns("Accion").Width = 90
    End Sub

    ''' <summary>
    ''' For each origin file that also exists in the destination with a different hash, replaces the
    ''' destination copy. Files found only in the origin are not copied.
    ''' </summary>
    Private Sub Sincronisa_Directorios_Locales(ByVal _Origen As String, ByVal _Destino As String)
        Dim _Dr_O, _Dr_D As DataRow
        Dim _Dt_origen, _Dt_Destino As DataTable
        Dim cantidad_registros, cont_registros As Integer

        _Dt_origen = Informacion_Directorio_Local(_Origen)
        _Dt_Destino = Informacion_Directorio_Local(_Destino)
        cantidad_registros = _Dt_origen.Rows.Count
        cont_registros = 1

        For Each _Dr_O In _Dt_origen.Rows

            Texto_Barra.Text = "Sincronizando ==>  " + _Origen + " ==> " + _Destino + " : " + _Dr_O("nombre")
            Barra.Value = (cont_registros / cantidad_registros) * 100
            Me.Refresh()
            For Each _Dr_D In _Dt_Destino.Rows
                If _Dr_O("Nombre") = _Dr_D("Nombre") Then
                    If _Dr_O("hash") <> _Dr_D("Hash") Then
                        ' The old copy is deleted first because CopyFile without an overwrite flag
                        ' fails when the target exists.
                        My.Computer.FileSystem.DeleteFile(_dir + _Destino + "\" + _Dr_O("Nombre"), FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
                        My.Computer.FileSystem.CopyFile(_dir + _Origen + "\" + _Dr_O("Nombre"), _dir + _Destino + "\" + _Dr_O("Nombre"))
                        Exit For

                    End If
                    Exit For
                End If
            Next

        Next
    End Sub

    ''' <summary>
    ''' Toggles supervisor mode, shown by red text. Actualizar reads _Supervisor to decide whether
    ''' the upload button can be enabled.
    ''' </summary>
    Private Sub Texto_Licenciado_a_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Texto_Licenciado_a.DoubleClick
        _Supervisor = Not _Supervisor
        If _Supervisor Then
            Texto_Licenciado_a.ForeColor = Color.Red
        Else
            Texto_Licenciado_a.ForeColor = Color.DarkGreen
        End If
    End Sub


    Private Sub Mensaje_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Mensaje.Click

    End Sub

    Private Sub Grid1_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid1.CellContentClick

    End Sub

    Private Sub Texto_Version_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Texto_Version.Click

    End Sub
End Class
