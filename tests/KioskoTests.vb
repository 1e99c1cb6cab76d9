Imports System.IO
Imports Xunit

' Each job of the kiosk, through the program as its own start creates it.
Public Class KioskoTests
    Implements IClassFixture(Of BaseDeDatos)

    ''' <summary>
    ''' A sample stored for neither member, so looking it up finds no one.
    ''' </summary>
    Private Shared ReadOnly Desconocida As Byte() = {9, 9, 9}

    ''' <summary>
    ''' Reads the five card labels in a single Invoke on the form's thread, in this order: name,
    ''' join date, balance, next payment and message.
    ''' </summary>
    Private Shared Function Tarjeta(ByVal k As Kiosko) As String()
        Return k.Ver(Function() {k.Form.lblNombreCliente.Text, k.Form.lblFechaIngreso.Text, k.Form.lblSaldo.Text,
                                 k.Form.lblFechaProxPago.Text, k.Form.lblMensaje.Text})
    End Function

    ' Waits for the message box that the kiosk shows, closes it and returns its text.
    Private Shared Function MensajeMostrado() As String
        Dim caja As Form = Nothing
        ' Any open form other than the kiosk counts as the message box, and the lambda keeps it in
        ' caja. Esperar polls every 50 ms and gives up after 20 seconds.
        Assert.True(Kiosko.Esperar(Function()
                                       caja = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) TypeOf f IsNot frmAccesoGYM)
                                       Return caja IsNot Nothing
                                   End Function))
        ' The text is read by reflection from the box's non-public msgbox_text field. If the box's
        ' type lacks that field, GetField returns Nothing and this line throws.
        Dim texto As String = CStr(caja.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(caja))
        ' The box is closed on its own thread, so the kiosk can take the next sample.
        caja.Invoke(New Action(AddressOf caja.Close))
        Return texto
    End Function

    <Fact>
    Public Sub AlArrancarMuestraLaVentanaYElLectorCaptura()
        Using k As New Kiosko()
            Assert.Equal("CONTROL DE ACCESO GYM", k.Form.Label4.Text)
            Assert.Equal({"--", "--", "--", "--"}, Tarjeta(k).Take(4))
            Assert.Equal(FormBorderStyle.None, k.Form.FormBorderStyle)
            ' The window's region leaves out its top-left corner point.
            Assert.False(k.Ver(Function() k.Form.Region.IsVisible(0, 0)))
            ' The reader deleting this empty sample proves it is capturing from the folder.
            k.Poner(New Byte() {})
        End Using
    End Sub

    <Fact>
    Public Sub UnaHuellaConocidaMuestraLaTarjetaDelMiembro()
        Using k As New Kiosko()
            k.Escanear(BaseDeDatos.HuellaAna)
            ' Ana's movements are 500 and -150, so her balance is 350. Under es-MX that shows as
            ' $350.00, and dates show as dd/MM/yyyy.
            Assert.Equal({"Ana López", "01/03/2024", "$350.00", "01/12/2026", "Pago pendiente"}, Tarjeta(k))
            Assert.Equal(System.Drawing.Color.Red, k.Ver(Function() k.Form.lblSaldo.ForeColor))
            Assert.NotNull(k.Ver(Function() k.Form.PictureFoto.Image))
        End Using
    End Sub

    <Fact>
    Public Sub UnMiembroSinDatosNiDeudaMuestraHoyGuionesYSaldoEnNegro()
        Using k As New Kiosko()
            k.Escanear(BaseDeDatos.HuellaBeto)
            ' Beto has no join date, so today's date is shown. His single movement of -50 gives
            ' -$50.00 in black, and with no next payment or observations the card shows "--" and
            ' "".
            Assert.Equal({"Beto Ruiz", Date.Today.ToString("dd/MM/yyyy"), "-$50.00", "--", ""}, Tarjeta(k))
            Assert.Equal(System.Drawing.Color.Black, k.Ver(Function() k.Form.lblSaldo.ForeColor))
            Assert.Null(k.Ver(Function() k.Form.PictureFoto.Image))
        End Using
    End Sub

    <Fact>
    Public Sub CadaEscaneoReconocidoRegistraUnaVisita()
        Using k As New Kiosko()
            Dim antes As Integer = BaseDeDatos.Visitas()
            k.Escanear(BaseDeDatos.HuellaAna)
            k.Escanear(BaseDeDatos.HuellaBeto)
            ' Each of the two recognized scans adds exactly one row to ClienteAccesoGYM.
            Assert.Equal(antes + 2, BaseDeDatos.Visitas())
        End Using
    End Sub

    <Fact>
    Public Sub UnaHuellaDesconocidaDiceNoExisteYNoRegistraVisita()
        Using k As New Kiosko()
            ' Ana is scanned first, so the card has content for the unknown sample to replace.
            k.Escanear(BaseDeDatos.HuellaAna)
            Dim antes As Integer = BaseDeDatos.Visitas()
            k.Escanear(Desconocida)
            ' An unknown sample blanks the card and shows a zero balance.
            Assert.Equal({"NO EXISTE", "--", "$0.00", "--", ""}, Tarjeta(k))
            Assert.Equal(System.Drawing.Color.Red, k.Ver(Function() k.Form.lblNombreCliente.ForeColor))
            Assert.Equal(System.Drawing.Color.Black, k.Ver(Function() k.Form.lblSaldo.ForeColor))
            Assert.Null(k.Ver(Function() k.Form.PictureFoto.Image))
            Assert.Equal(antes, BaseDeDatos.Visitas())
        End Using
    End Sub

    <Fact>
    Public Sub UnaMuestraPobreDejaLaTarjetaComoEstaba()
        Using k As New Kiosko()
            k.Escanear(BaseDeDatos.HuellaAna)
            Dim antes As Integer = BaseDeDatos.Visitas()
            ' An empty sample leaves Ana's card as it was and records no visit.
            k.Escanear(New Byte() {})
            Assert.Equal("Ana López", Tarjeta(k)(0))
            Assert.Equal(antes, BaseDeDatos.Visitas())
        End Using
    End Sub

    <Fact>
    Public Sub CadaMinutoLaTarjetaVuelveANoExiste()
        Using k As New Kiosko()
            Assert.True(k.Form.Timer1.Enabled)
            Assert.Equal(60000, k.Form.Timer1.Interval)
            k.Escanear(BaseDeDatos.HuellaAna)
            ' The interval is cut on the form's thread, so the minute-long reset happens well
            ' within Esperar's 20 seconds.
            k.Form.Invoke(Sub() k.Form.Timer1.Interval = 100)
            Assert.True(Kiosko.Esperar(Function() Tarjeta(k)(0) = "NO EXISTE"))
        End Using
    End Sub

    <Fact>
    Public Sub CerrarCierraLaVentanaYDetieneElLector()
        Using k As New Kiosko()
            k.Form.Invoke(New Action(AddressOf k.Form.btnCerrar.PerformClick))
            ' Join returning True means the program's entry point has returned.
            Assert.True(k.Programa.Join(10000))
            Assert.True(k.Form.IsDisposed)
            Dim archivo As String = Path.Combine(k.Lector, "despues")
            File.WriteAllBytes(archivo, BaseDeDatos.HuellaAna)
            Threading.Thread.Sleep(500)
            ' The file is still there after 500 ms, so the reader no longer takes samples once the
            ' window closes.
            Assert.True(File.Exists(archivo))
        End Using
    End Sub

    <Fact>
    Public Sub UnErrorDeLaBaseSeMuestraYElProgramaSigue()
        Using k As New Kiosko()
            Dim antes As Integer = BaseDeDatos.Visitas()
            ' Renaming the table makes recording the visit fail, and the error message names the
            ' table.
            BaseDeDatos.Sql("ALTER TABLE ClienteAccesoGYM RENAME TO Cerrada")
            ' Mono's MessageBox, shown from the reader's thread, takes the kiosk's window as its
            ' owner, which Windows does not do.
            Control.CheckForIllegalCrossThreadCalls = False
            Try
                ' Only Poner is used here, so the box is closed before the empty follow-up sample
                ' is placed.
                k.Poner(BaseDeDatos.HuellaAna)
                Assert.Contains("ClienteAccesoGYM", MensajeMostrado())
                k.Escanear(New Byte() {})
                ' The card is still filled from the lookup even though recording the visit failed.
                Assert.Equal("Ana López", Tarjeta(k)(0))
                ' A server that doesn't answer is shown too, once the connection gives up.
                k.Form.StringConection = k.Form.StringConection.Replace("SQLEXPRESS2005", "APAGADO")
                ' With the host name changed, the connection fails once it times out.
                k.Poner(BaseDeDatos.HuellaAna)
                Assert.NotEmpty(MensajeMostrado())
                k.Poner(New Byte() {})
            Finally
                ' Both changes are undone in Finally because the database fixture is shared with
                ' the other tests.
                Control.CheckForIllegalCrossThreadCalls = True
                BaseDeDatos.Sql("ALTER TABLE Cerrada RENAME TO ClienteAccesoGYM")
            End Try
            ' Neither failed scan recorded a visit.
            Assert.Equal(antes, BaseDeDatos.Visitas())
        End Using
    End Sub

End Class
