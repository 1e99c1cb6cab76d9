#Region "Imports"

Imports DPFP
Imports DPFP.Capture
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports Telerik.WinControls.UI

#End Region

Public Class frmAccesoGYM
    Inherits ShapedForm
    Implements DPFP.Capture.EventHandler

#Region "Miembros"

    ''' <summary>
    ''' Guards against a double insert. When MostrarMensaje runs off the UI thread, it queries, then
    ''' re-invokes itself on the UI thread and queries again. This flag is set on the first pass and
    ''' cleared only on the UI pass, so each recognised finger records one visit.
    ''' </summary>
    Private ya As Integer = 0
    Public StringConection As String = My.Settings.eFactRALNEZO_CFDiConnectionString

    Private captura As DPFP.Capture.Capture
    Private plantilla As DPFP.Template
    Private verificador As DPFP.Verification.Verification

    Private idClienteAccesa As Integer = 0

#End Region

#Region "Metodos"

    Public Sub New()

        Me.Shape = New Telerik.WinControls.RoundRectShape(12)
        Me.BorderColor = System.Drawing.Color.Gray
        Me.BorderWidth = 0

        InitializeComponent()
    End Sub

    Private Delegate Sub _delegadoCambiaCursor(ByVal vcursor As System.Windows.Forms.Cursor)
    ''' <summary>
    ''' Signatures match MostrarMensaje, CambiaCursor and ponerImagen so each method can marshal
    ''' itself onto the UI thread through Me.Invoke.
    ''' </summary>
    Private Delegate Sub _delegadoMuestraMensaje(ByVal idCli As Integer)
    Private Delegate Sub _delegadoPonerImagen(ByVal bmp As Object)

    Private Sub MostrarMensaje(ByVal idCli As Integer)

        Dim nombre As String = ""
        Dim observaciones As String = ""
        Dim fechaAlta As String = ""
        Dim saldo As String = ""
        Dim foto As Image = Nothing
        Dim proximoPago As String = ""
        Dim colorNombre As System.Drawing.Color
        Dim colorSaldo As System.Drawing.Color

        ' An id of 0 means either no enrolled fingerprint matched or the one-minute timer reset.
        ' In both cases the display shows "NO EXISTE" and no visit is recorded.
        If idCli <> 0 Then

            colorNombre = System.Drawing.Color.Black
            colorSaldo = System.Drawing.Color.Black

            Using conn As SqlConnection = New SqlConnection(StringConection)
                Try
                    Using cmdCliente As SqlCommand = New SqlCommand
                        With cmdCliente
                            .CommandType = CommandType.Text
                            ' A missing photo comes back as the single byte 0x01. Image.FromStream
                            ' then throws, and the catch below leaves foto as Nothing, so the
                            ' picture box ends up empty.
                            .CommandText = "select Nombre,  isNull(FechaAlta, getdate()) as fechaAlta, isnull(Foto,(0x01)) as Foto, dbo.fnSaldoCliente(idCliente) as Saldo, isnull(ObservacionesCliente,'') as Observaciones, FechaProximoPago From Cliente where idcliente=@idCliente"
                            .Parameters.AddWithValue("@idCliente", idCli)
                            .Connection = conn
                            .Connection.Open()

                            Using dtrCliente As SqlDataReader = .ExecuteReader()
                                ' Read is called once, so only the first row is used. HasRows then
                                ' decides whether the fields are filled; if no row exists, the
                                ' labels get empty strings.
                                dtrCliente.Read()

                                If dtrCliente.HasRows Then
                                    nombre = dtrCliente("Nombre")
                                    observaciones = dtrCliente("Observaciones")
                                    fechaAlta = Format(dtrCliente("fechaAlta"), "dd/MM/yyyy")
                                    saldo = Format(dtrCliente("Saldo"), "c")

                                    ' Only a strictly positive balance turns red. Zero and
                                    ' negative balances stay black.
                                    If CDbl(saldo) > 0 Then
                                        colorSaldo = System.Drawing.Color.Red
                                    End If

                                    If Not IsDBNull(dtrCliente("FechaProximoPago")) Then
                                        proximoPago = Format(dtrCliente("FechaProximoPago"), "dd/MM/yyyy")
                                    Else
                                        proximoPago = "--"
                                    End If

                                    Dim array() As Byte = dtrCliente("Foto")

                                    Try
                                        Dim ms As New MemoryStream(array)
                                        foto = Image.FromStream(ms)
                                    Catch ex As Exception
                                        foto = Nothing
                                    End Try

                                End If
                                ' The reader must be closed before ExecuteNonQuery below reuses
                                ' the same open connection.
                                dtrCliente.Close()
                            End Using

                            'registrar acceso
                            If ya = 0 Then
                                ya = 1
                                .CommandText = "INSERT INTO dbo.ClienteAccesoGYM " & _
                                    "(idCliente) " & _
                                    "VALUES (@idCliente)"
                                .ExecuteNonQuery()
                            End If

                        End With
                    End Using

                Catch exsql As Exception
                    MessageBox.Show(exsql.Message)
                Finally
                    If conn.State = ConnectionState.Open Then conn.Close()
                End Try
            End Using
        Else
            ' The not-found case also resets the balance colour, so a red amount from the previous
            ' member does not carry over.
            colorNombre = System.Drawing.Color.Red
            colorSaldo = System.Drawing.Color.Black
            nombre = "NO EXISTE"
            observaciones = ""
            foto = Nothing
            fechaAlta = "--"
            proximoPago = "--"
            saldo = "$0.00"
        End If


        ' Everything above has already run on the calling thread and touched no control. The
        ' invoked call repeats the query, but with ya now 1 it skips the insert; this pass's photo
        ' is not shown, so it is released.
        If lblNombreCliente.InvokeRequired Then
            Dim x As New _delegadoMuestraMensaje(AddressOf MostrarMensaje)
            Me.Invoke(x, New Object() {idCli})
            If Not foto Is Nothing Then foto.Dispose()
        Else
            lblNombreCliente.ForeColor = colorNombre
            lblSaldo.ForeColor = colorSaldo
            lblNombreCliente.Text = nombre
            lblMensaje.Text = observaciones
            lblFechaIngreso.Text = fechaAlta
            lblFechaProxPago.Text = proximoPago
            lblSaldo.Text = saldo
            Dim fotoAnterior As Image = PictureFoto.Image
            PictureFoto.Image = foto
            If Not fotoAnterior Is Nothing Then fotoAnterior.Dispose()
            ' Clearing the flag here, on the UI pass only, re-arms the insert for the next
            ' fingerprint.
            ya = 0
        End If

    End Sub

    Private Sub CambiaCursor(ByVal vcursor As System.Windows.Forms.Cursor)
        ' The form itself decides marshalling: imagenHuella is hidden, so it may have no handle
        ' of its own to tell the UI thread by.
        If Me.InvokeRequired Then
            Dim x As New _delegadoCambiaCursor(AddressOf CambiaCursor)
            Me.Invoke(x, New Object() {vcursor})
        Else
            Me.Cursor = vcursor
        End If
    End Sub

    '   Funcionalidad   : Este metodo se ejecuta cuando el dedo se remueve del 
    '                     lector.
    '   Parametros      : Capture - Componente de captura
    '                     ReaderSerialNumber - Numero de serie del lector
    Public Sub OnFingerGone(ByVal Capture As Object, ByVal ReaderSerialNumber As String) Implements DPFP.Capture.EventHandler.OnFingerGone
    End Sub

    '   Funcionalidad   : Este metodo se ejecuta cuando el dedo toca el lector.
    '   Parametros      : Capture - Componente de captura
    '                     ReaderSerialNumber - Numero de serie del lector
    Public Sub OnFingerTouch(ByVal Capture As Object, ByVal ReaderSerialNumber As String) Implements DPFP.Capture.EventHandler.OnFingerTouch
    End Sub

    ' Funcionalidad   : Este metodo se ejecuta cuando el lector se conecta al
    '                   computador.
    '   Parametros      : Capture - Componente de captura
    '                     ReaderSerialNumber - Numero de serie del lector
    Public Sub OnReaderConnect(ByVal Capture As Object, ByVal ReaderSerialNumber As String) Implements DPFP.Capture.EventHandler.OnReaderConnect
    End Sub

    ' Funcionalidad   : Este metodo se ejecuta cuando el lector se desconecta
    '                   del computador.
    '   Parametros      : Capture - Componente de captura
    '                     ReaderSerialNumber - Numero de serie del lector
    Public Sub OnReaderDisconnect(ByVal Capture As Object, ByVal ReaderSerialNumber As String) Implements DPFP.Capture.EventHandler.OnReaderDisconnect
    End Sub

    ' Funcionalidad   : Este metodo se ejecuta cuando la calidad de la muestra
    '                   capturada es verificada.
    '   Parametros      : Capture - Componente de captura
    '                     ReaderSerialNumber - Numero de serie del lector
    '                     CaptureFeedback - Calidad de la muestra
    Public Sub OnSampleQuality(ByVal Capture As Object, ByVal ReaderSerialNumber As String, ByVal CaptureFeedback As DPFP.Capture.CaptureFeedback) Implements DPFP.Capture.EventHandler.OnSampleQuality
    End Sub

    ' Funcionalidad   : Este metodo se usa para inicializar el componente de 
    '                   captura y todos los miembros del formulario.
    Protected Overridable Sub init()
        Try
            captura = New DPFP.Capture.Capture()
            verificador = New DPFP.Verification.Verification()
            plantilla = New DPFP.Template()

            If Not captura Is Nothing Then
                ' Routes the reader's events to the Implements methods of this form.
                captura.EventHandler = Me
            Else
                MessageBox.Show("No se pudo instanciar la captura")
            End If
        Catch ex As Exception
            MessageBox.Show("No se pudo inicializar la captura")

        End Try
    End Sub

    ' Funcionalidad   : Este metodo se utiliza para iniciar el proceso de captura
    Protected Sub IniciarCaptura()
        Try

            If Not captura Is Nothing Then
                captura.StartCapture()
            End If

        Catch ex As Exception
            MessageBox.Show("No se pudo iniciar la captura")
        End Try
    End Sub

    ' Funcionalidad   : Este metodo se utiliza para detener el proceso de captura
    Protected Sub PararCaptura()
        Try

            If Not captura Is Nothing Then
                captura.StopCapture()
            End If

        Catch ex As Exception
            MessageBox.Show("No se pudo parar la captura")
        End Try
    End Sub

    ''' <summary>
    ''' imagenHuella is created with Visible = False, so this image is stored but not shown.
    ''' </summary>
    Private Sub ponerImagen(ByVal bmp As Object)
        If Me.InvokeRequired Then
            Dim x As New _delegadoPonerImagen(AddressOf ponerImagen)
            Me.Invoke(x, New Object() {bmp})
        Else
            Dim anterior As Image = imagenHuella.Image
            imagenHuella.Image = bmp
            If Not anterior Is Nothing Then anterior.Dispose()
        End If
    End Sub

    ' Funcionalidad   : Este metodo se ejecuta cuando se genera la muestra.
    '   Parametros      : Capture - Componente de captura
    '                     ReaderSerialNumber - Numero de serie del lector
    '                     Sample - Muestra capturada
    Public Sub OnComplete(ByVal Capture As Object, ByVal ReaderSerialNumber As String, ByVal Sample As DPFP.Sample) Implements DPFP.Capture.EventHandler.OnComplete

        CambiaCursor(Cursors.WaitCursor)
        ' Reset first so a scan that matches no template reports "not found" rather than the
        ' previous member.
        idClienteAccesa = 0

        ponerImagen(ConvertirSampleaMapaBits(Sample))

        Dim features As DPFP.FeatureSet = extraerCaracteristicas(Sample, DPFP.Processing.DataPurpose.Verification)

        ' A sample whose quality is not Good yields Nothing. The display is then left unchanged
        ' and no query runs.
        If Not features Is Nothing Then

            Dim resultado As New DPFP.Verification.Verification.Result

            Using conn As SqlConnection = New SqlConnection(StringConection)

                Try
                    Using cmdHuella As SqlCommand = New SqlCommand
                        With cmdHuella
                            .CommandType = CommandType.Text
                            ' Every enrolled template is loaded and compared in turn. The first
                            ' verified match wins, so the scan time grows with the number of rows.
                            .CommandText = "Select idCliente,IndiceDerecho from ClienteHuellaDigital"
                            .Connection = conn
                            .Connection.Open()

                            Using dtrHuella As SqlDataReader = .ExecuteReader()
                                While dtrHuella.Read()

                                    'Revisamos si coincide con la guardada
                                    ' One Template object is reused; each row's bytes overwrite
                                    ' the previous ones before Verify.
                                    plantilla.DeSerialize(CType(dtrHuella("IndiceDerecho"), Byte()))

                                    verificador.Verify(features, plantilla, resultado)

                                    If (resultado.Verified) Then

                                        idClienteAccesa = dtrHuella("idCliente")

                                        Exit While
                                    End If
                                End While
                                dtrHuella.Close()
                                ' Runs while this connection is still open; MostrarMensaje opens a
                                ' second connection of its own.
                                MostrarMensaje(idClienteAccesa)

                            End Using

                        End With
                    End Using
                Catch exsql As Exception
                    MessageBox.Show(exsql.Message)
                Finally
                    If conn.State = ConnectionState.Open Then conn.Close()
                End Try
            End Using

        End If

        CambiaCursor(Cursors.Default)

    End Sub

    Protected Function ConvertirSampleaMapaBits(ByVal sample As DPFP.Sample) As Bitmap
        Dim convertidor As New DPFP.Capture.SampleConversion()
        Dim bm As Bitmap = Nothing
        ' The converter fills bm through its by-reference argument.
        convertidor.ConvertToPicture(sample, bm)
        Return bm
    End Function

    Private Sub frmAccesoGYM_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' init must run first; if it fails to create the capture object, IniciarCaptura does
        ' nothing.
        init()
        IniciarCaptura()
    End Sub

    Private Sub frmAccesoGYM_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Stops the reader so it raises no further events into a closing form.
        PararCaptura()
    End Sub

    ' Funcionalidad   : Este metodo se usa para extraer las caracteristicas de 
    '                   la muestra capturada.
    '   Parametros      : Sample - Muestra tomada
    '                     Purpose - indica el proposito de la extraccion de 
    '                               caracteristicas
    '   Return Value    : FeatureSet si se pudo extraer las caracteristicas
    '                     Nothing en caso de error
    Protected Function extraerCaracteristicas(ByVal sample As DPFP.Sample, ByVal Purpose As DPFP.Processing.DataPurpose) As DPFP.FeatureSet
        Dim extractor As New DPFP.Processing.FeatureExtraction
        ' Starts at None; only the extractor reporting Good lets the feature set through.
        Dim feedback As DPFP.Capture.CaptureFeedback = DPFP.Capture.CaptureFeedback.None
        Dim features As New DPFP.FeatureSet

        extractor.CreateFeatureSet(sample, Purpose, feedback, features)

        If feedback = DPFP.Capture.CaptureFeedback.Good Then
            Return features
        Else
            Return Nothing
        End If

    End Function

    'cierra la ventana
    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.Close()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Timer1 is enabled at design time with 60000 ms, so once a minute the screen returns to
        ' the not-found state.
        MostrarMensaje(0)
    End Sub

#End Region

End Class
