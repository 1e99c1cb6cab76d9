Imports System.Data.SqlClient
Imports System.IO
Imports System.Threading
Imports eFact_GYM
Imports Xunit
Imports SqlServerStandIn

' The SQL Server stand-in, started once with the program's schema and two members: Ana, with
' everything on her card and a balance due, and Beto, with nothing but his name and a credit.
Public Class BaseDeDatos

    Public Shared ReadOnly HuellaAna As Byte() = {1, 2, 3, 4}
    Public Shared ReadOnly HuellaBeto As Byte() = {5, 6, 7, 8}

    Public Sub New()
        ' The kiosk's own culture, as LANG=es_MX.UTF-8 gives it: balances in pesos.
        Globalization.CultureInfo.DefaultThreadCurrentCulture = New Globalization.CultureInfo("es-MX")
        ' A control touched off the thread that made it then throws, as .NET does under a debugger.
        Control.CheckForIllegalCrossThreadCalls = True
        Dim srv As New Servidor()
        srv.EjecutarScript(File.ReadAllText("gimnasio.sql"))
        srv.Iniciar()
        Dim foto As New MemoryStream()
        Using bmp As New Bitmap(8, 8)
            bmp.Save(foto, Imaging.ImageFormat.Png)
        End Using
        Sql("INSERT INTO Cliente (idCliente, Nombre, FechaAlta, Foto, ObservacionesCliente, FechaProximoPago) VALUES (1, @p0, @p1, @p2, @p3, @p4)",
            "Ana López", New DateTime(2024, 3, 1), foto.ToArray(), "Pago pendiente", New DateTime(2026, 12, 1))
        Sql("INSERT INTO Cliente (idCliente, Nombre) VALUES (2, @p0)", "Beto Ruiz")
        Sql("INSERT INTO ClienteHuellaDigital (idCliente, IndiceDerecho) VALUES (1, @p0), (2, @p1)", HuellaAna, HuellaBeto)
        Sql("INSERT INTO ClienteMovimiento (idCliente, Importe) VALUES (1, @p0), (1, @p1), (2, @p2)", 500, -150, -50)
    End Sub

    Public Shared Function Sql(ByVal texto As String, ByVal ParamArray valores As Object()) As Object
        Using conn As New SqlConnection(eFact_GYM.My.MySettings.Default.eFactRALNEZO_CFDiConnectionString), cmd As New SqlCommand(texto, conn)
            For i As Integer = 0 To valores.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, valores(i))
            Next
            conn.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Public Shared Function Visitas() As Integer
        Return CInt(Sql("SELECT count(*) FROM ClienteAccesoGYM"))
    End Function

End Class

' The program started as its own start does, My.Application creating frmAccesoGYM, on a thread
' of its own, with a reader folder of its own.
Public Class Kiosko
    Implements IDisposable

    Public ReadOnly Lector As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Public ReadOnly Form As frmAccesoGYM
    Public ReadOnly Programa As Thread

    Public Sub New()
        Environment.SetEnvironmentVariable("DPFP_LECTOR", Lector)
        Programa = New Thread(Sub() GetType(frmAccesoGYM).Assembly.EntryPoint.Invoke(Nothing, {New String() {}}))
        Programa.SetApartmentState(ApartmentState.STA)
        Programa.Start()
        Assert.True(Esperar(Function() Directory.Exists(Lector) AndAlso Application.OpenForms.OfType(Of frmAccesoGYM)().Any(Function(f) f.Visible AndAlso Not f.IsDisposed)))
        Form = Application.OpenForms.OfType(Of frmAccesoGYM)().Last(Function(f) Not f.IsDisposed)
    End Sub

    Public Shared Function Esperar(ByVal condicion As Func(Of Boolean)) As Boolean
        Dim limite As DateTime = DateTime.Now.AddSeconds(20)
        While Not condicion()
            If DateTime.Now > limite Then Return False
            Thread.Sleep(50)
        End While
        Return True
    End Function

    Public Function Ver(Of T)(ByVal valor As Func(Of T)) As T
        Return CType(Form.Invoke(valor), T)
    End Function

    ' Puts a finger on the reader. An empty sample then follows, and once the reader has taken
    ' it, the scan before it has run to its end.
    Public Sub Escanear(ByVal muestra As Byte())
        Poner(muestra)
        Poner(New Byte() {})
    End Sub

    Public Sub Poner(ByVal muestra As Byte())
        Dim archivo As String = Path.Combine(Lector, Guid.NewGuid().ToString())
        Dim escrito As String = Path.GetTempFileName()
        File.WriteAllBytes(escrito, muestra)
        File.Move(escrito, archivo)
        Assert.True(Esperar(Function() Not File.Exists(archivo)))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Form.IsDisposed Then Form.Invoke(New Action(AddressOf Form.Close))
        Programa.Join(10000)
    End Sub

End Class
