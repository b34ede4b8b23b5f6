Imports System.Collections.ObjectModel
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports Microsoft.VisualBasic.ApplicationServices

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

'Los servidores de prueba de stubs/ en un proceso para toda la corrida; http_proxy lleva al programa hasta ellos
Public Class Servidores
    Implements IDisposable
    Public Shared Raiz As String = Path.Combine(Path.GetTempPath(), "fxagro-" & Guid.NewGuid.ToString("N"))
    Public Shared PuertoSql As Integer = PuertoLibre()
    Private ReadOnly miProceso As Process

    Public Sub New()
        Dim PuertoHttp As Integer = PuertoLibre()
        Dim Programa As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/Servidores/bin/Debug/net10.0/Servidores.dll"))
        miProceso = Process.Start(New ProcessStartInfo("dotnet", String.Format("""{0}"" sql {1} ""{2}/bases"" sa demo http {3} ""{2}/servidor""", Programa, PuertoSql, Raiz, PuertoHttp)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Assert.Equal("listo", miProceso.StandardOutput.ReadLine())
        Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:" & PuertoHttp)
    End Sub

    Private Shared Function PuertoLibre() As Integer
        Dim Escucha As New TcpListener(IPAddress.Loopback, 0)
        Escucha.Start()
        PuertoLibre = CType(Escucha.LocalEndpoint, IPEndPoint).Port
        Escucha.Stop()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        miProceso.Kill()
        Directory.Delete(Raiz, True)
    End Sub
End Class

<CollectionDefinition("Servidores")>
Public Class ColeccionServidores
    Implements ICollectionFixture(Of Servidores)
End Class

Public Module Ayuda
    'Una carpeta de trabajo nueva con un conexiones.ini para la base indicada, el arbol del servidor vacio
    'y el programa como recien iniciado con esos argumentos de linea de comandos
    Public Function Preparar(ByVal Base As String, Optional ByVal Clave As String = "demo", Optional ByVal Argumentos As String() = Nothing) As String
        Dim Carpeta As String = Path.Combine(Servidores.Raiz, "trabajo", Base)
        Directory.CreateDirectory(Carpeta)
        If Directory.Exists(Path.Combine(Servidores.Raiz, "servidor")) Then Directory.Delete(Path.Combine(Servidores.Raiz, "servidor"), True)
        Dim Cifrada As New String(Clave.Select(Function(c) ChrW(AscW(c) + 128)).ToArray)
        File.WriteAllText(Path.Combine(Carpeta, "conexiones.ini"), String.Format("[Otra]{0}IPservidor=127.0.0.2{0}BdD=OTRA{0}Predeterminada=0{0}[Principal]{0}IPservidor=127.0.0.1,{1}{0}BdD={2}{0}User=sa{0}Password={3}{0}Predeterminada=1{0}", vbCrLf, Servidores.PuertoSql, Base, Cifrada), Text.Encoding.GetEncoding(28591))
        FxAgro.Funciones._dir = Carpeta & "\"
        FxAgro.Funciones.Str_Conexion = ""
        FxAgro.Funciones.BaseDatos = ""
        FxAgro.Funciones._Supervisor = False
        FxAgro.Funciones.Listado = New DataTable("Listado")
        GetType(ConsoleApplicationBase).GetProperty("InternalCommandLine", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(FxAgro.My.MyProject.Application, New ReadOnlyCollection(Of String)(If(Argumentos, {})))
        Return Carpeta
    End Function

    'Escribe un archivo creando sus carpetas; Ruta relativa a la carpeta dada
    Public Sub Escribir(ByVal Carpeta As String, ByVal Ruta As String, ByVal Texto As String)
        Dim Completa As String = Path.Combine(Carpeta, Ruta)
        Directory.CreateDirectory(Path.GetDirectoryName(Completa))
        File.WriteAllText(Completa, Texto)
    End Sub

    Public Function Servidor(ByVal Ruta As String) As String
        Return Path.Combine(Servidores.Raiz, "servidor", Ruta)
    End Function

    'Corre la accion respondiendo con el boton dado cada cuadro de mensaje que abra; devuelve sus textos
    Public Function Responder(ByVal Boton As String, ByVal Accion As Action) As List(Of String)
        Dim Textos As New List(Of String)
        Dim Reloj As New Timer With {.Interval = 100}
        AddHandler Reloj.Tick, Sub()
                                   For Each Cuadro In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType.Name = "MessageBoxForm").ToList
                                       Textos.Add(Cuadro.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Cuadro))
                                       Cuadro.Controls.OfType(Of Button).First(Function(b) b.Text = Boton).PerformClick()
                                   Next
                               End Sub
        Reloj.Start()
        Try
            Accion()
        Finally
            Reloj.Dispose()
        End Try
        Return Textos
    End Function

    Public Function Filas() As List(Of String)
        Return FxAgro.Funciones.Listado.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Nombre") & " " & r("Accion"))).ToList
    End Function
End Module
