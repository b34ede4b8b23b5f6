Imports System.Data.SqlClient
Imports System.IO
Module Funciones


    ''' <summary>
    ''' Shared by the whole program. It has no columns until Crea_Tablas runs. BaseDatos and
    ''' Str_Conexion stay empty until Leer_conexiones finds a default connection.
    ''' </summary>
    Public Listado As New DataTable("Listado")
    Public BaseDatos As String = ""
    Public Str_Conexion As String = ""

    ''' <summary>
    ''' Taken from the current directory when the module is first used, and it already ends in a
    ''' backslash.
    ''' </summary>
    Public _dir As String = CurDir() & "\"
    Public _Supervisor As Boolean = False
    ''' <summary>
    ''' Columns are added in the order Nombre, Origen, Tamano, Fecha, UbicacionR, Accion,
    ''' UbicacionL, not in the order the variables are numbered, so code that reads by index finds
    ''' UbicacionR at 4. A second call throws, because DataTable rejects duplicate column names.
    ''' </summary>
    Public Sub Crea_Tablas()
        Dim Columna1 As New DataColumn("Nombre", Type.GetType("System.String"))
        Dim Columna2 As New DataColumn("Origen", Type.GetType("System.String"))
        Dim Columna3 As New DataColumn("Tamano", Type.GetType("System.Int32"))
        Dim Columna4 As New DataColumn("Fecha", Type.GetType("System.String"))
        Dim Columna5 As New DataColumn("Accion", Type.GetType("System.String"))
        Dim Columna6 As New DataColumn("UbicacionL", Type.GetType("System.String"))
        Dim Columna7 As New DataColumn("UbicacionR", Type.GetType("System.String"))
        Listado.Columns.Add(Columna1)
        Listado.Columns.Add(Columna2)
        Listado.Columns.Add(Columna3)
        Listado.Columns.Add(Columna4)
        Listado.Columns.Add(Columna7)
        Listado.Columns.Add(Columna5)
        Listado.Columns.Add(Columna6)

    End Sub

    ''' <summary>
    ''' Searches the whole C:\ drive and returns the first matching path, or "" when nothing
    ''' matches. When several files match, the others are ignored, and which one comes first depends
    ''' on the directory walk.
    ''' </summary>
    Public Function BuscarArchivo(ByVal _Archivo As String)
        Dim _buscado = ""
        Dim files As System.Collections.ObjectModel.ReadOnlyCollection(Of String)

        files = Buscar_En_Carpeta("C:\", _Archivo)

        Select Case files.Count
            Case 0
                _buscado = ""
            Case 1
                _buscado = files(0)
            Case Is > 1
                _buscado = files(0)
        End Select

        Return _buscado

    End Function

    'Como GetFiles con SearchAllSubDirectories, pero salta las carpetas que el usuario no puede leer
    Private Function Buscar_En_Carpeta(ByVal _Carpeta As String, ByVal _Archivo As String) As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
        Dim _Encontrados As New List(Of String)
        Try
            ' This folder's files are added before its subfolders are searched, so the results are
            ' depth-first. If listing the subfolders fails, the files already added from this
            ' folder are still returned.
            _Encontrados.AddRange(My.Computer.FileSystem.GetFiles(_Carpeta, FileIO.SearchOption.SearchTopLevelOnly, _Archivo))
            For Each _Subcarpeta As String In My.Computer.FileSystem.GetDirectories(_Carpeta)
                _Encontrados.AddRange(Buscar_En_Carpeta(_Subcarpeta, _Archivo))
            Next
        Catch ex As UnauthorizedAccessException
        End Try
        Return _Encontrados.AsReadOnly
    End Function

    Public Sub Leer_conexiones()
        Dim Archivo_ini As IniFile

        ' Str_Conexion is rebuilt only when the ini file exists; otherwise it keeps its previous
        ' value.
        If File.Exists(_dir & "\conexiones.ini") Then
            Archivo_ini = New IniFile(_dir & "\conexiones.ini")


            Dim Principales As ArrayList = traerNombresConexion(_dir)
            For i = 0 To Principales.Count - 1 Step 1

                ' Each section with Predeterminada=1 overwrites the connection string, so when
                ' several are marked, the last one in the file wins. Keys missing from a section
                ' come through as "(none)".
                If Archivo_ini.GetString(Principales(i), "Predeterminada", "(none)") = "1" Then
                    Str_Conexion = ("server=" & Archivo_ini.GetString(Principales(i), "IPservidor", "(none)") & "; initial catalog=" & Archivo_ini.GetString(Principales(i), "BdD", "(none)") & ";user id=" & Archivo_ini.GetString(Principales(i), "User", "(none)") & ";password=" & Encriptar_Decriptar(Archivo_ini.GetString(Principales(i), "Password", "(none)")) & " ;connect timeout = 5")
                    BaseDatos = Archivo_ini.GetString(Principales(i), "BdD", "(none)")
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Moves each character across the 128 boundary: codes below 128 get 128 added and codes above
    ''' 128 lose 128, so 65 becomes 193, and a second pass turns it back into 65. A blank or
    ''' whitespace-only input returns a single space.
    ''' </summary>
    Private Function Encriptar_Decriptar(ByVal Text As String) As String
        Dim l As Integer
        Dim temp As String = ""


        If Text.Trim = "" Then
            Text = " "
        Else

            For l = 1 To Len(Text)
                If Asc(Mid$(Text, l, 1)) < 128 Then
                    temp = Asc(Mid$(Text, l, 1)) + 128
                ElseIf Asc(Mid$(Text, l, 1)) > 128 Then
                    temp = Asc(Mid$(Text, l, 1)) - 128
                End If

                Mid$(Text, l, 1) = Chr(CInt(temp))
            Next

        End If

        Return Text
    End Function

    Public Function traerNombresConexion(ByVal directorio_de_trabajo As String) As ArrayList
        Dim miLector As StreamReader
        Dim Linea As String
        Dim nombres_conexiones As New ArrayList

        If Not File.Exists(directorio_de_trabajo & "\conexiones.ini") Then Return nombres_conexiones

        miLector = New StreamReader(directorio_de_trabajo & "\conexiones.ini")
        While (miLector.Peek) <> -1
            Linea = miLector.ReadLine
            ' Only lines that start with "[" count as section names. The first and last characters
            ' are dropped, so "[Base1]" gives "Base1"; this relies on the line ending in "]".
            If Mid(Linea, 1, 1) = "[" Then
                nombres_conexiones.Add(Mid(Linea, 2, Linea.Length - 2))

            End If
        End While
        miLector.Close()
        Return nombres_conexiones

    End Function


    ''' <summary>
    ''' On any failure the error is shown in a message box and an empty DataTable is returned, so
    ''' callers cannot tell a failed query from one that returned no rows.
    ''' </summary>
    Public Function Trae_Sql(ByVal _String As String) As DataTable
        Dim dt As New DataTable
        Try

            Dim cm As SqlCommand
            Using Conexion As New SqlConnection(Str_Conexion)

                cm = New SqlCommand(_String, Conexion)
                Dim oAdapter As New SqlDataAdapter(cm)

                Conexion.Open()
                oAdapter.Fill(dt)
                Conexion.Close()
            End Using

        Catch ex As Exception
            MsgBox("Trae SQL : " & ex.Message)

        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Errors appear only in a message box and are not returned or rethrown, so the caller carries
    ''' on as if the statement had run.
    ''' </summary>
    Public Sub Ejecuta_Sql(ByVal _String As String)

        Try
            Using Conexion As New SqlConnection(Str_Conexion)
                Dim command As New SqlClient.SqlCommand
                command.Connection = Conexion
                command.CommandText = _String

                Conexion.Open()
                command.ExecuteNonQuery()
                Conexion.Close()
            End Using


        Catch ex As Exception
            MsgBox("Ejecuta SQL : " & ex.Message)

        End Try
    End Sub
    ''' <summary>
    ''' Asks the user about each running process with either of the two names: Yes kills it and No
    ''' makes the result False. Returns True when none were running or all were killed.
    ''' </summary>
    Public Function Cerrar_FX() As Boolean
        Dim _Return = True

        Dim procFX() As Process = Process.GetProcessesByName("FX")
        Dim procAGRO() As Process
        Dim proc As Process

        For Each proc In procFX

            If MsgBox("Debe Cerrar " + proc.ProcessName + " Antes de Continuar", MsgBoxStyle.YesNo, "Cerrar?") = MsgBoxResult.Yes Then
                proc.Kill()
            Else
                _Return = False
            End If
        Next proc

        procAGRO = Process.GetProcessesByName("AGROFX")
        For Each proc In procAGRO
            If MsgBox("Debe Cerrar " + proc.ProcessName + " Antes de Continuar", MsgBoxStyle.YesNo, "Cerrar?") = MsgBoxResult.Yes Then
                proc.Kill()
            Else
                _Return = False
            End If
        Next proc

        Return _Return
    End Function

End Module
