' Stand-in for the DigitalPersona fingerprint reader and its SDK (DPFP), a device that this
' machine lacks: a finger is put on the reader by writing a sample file into the folder named by
' the environment variable DPFP_LECTOR (by default dpfp-lector in the temporary folder). A
' sample's features are its bytes, and a template verifies the features that hold its own bytes.
Imports System.IO
Imports System.Threading

Namespace DPFP

    Public Class Sample
        Friend ReadOnly Bytes As Byte()

        Friend Sub New(ByVal data As Byte())
            Bytes = data
        End Sub
    End Class

    Public Class FeatureSet
        Friend Bytes As Byte() = New Byte() {}
    End Class

    Public Class Template
        Friend Bytes As Byte() = New Byte() {}

        Public Sub DeSerialize(ByVal data As Byte())
            Bytes = CType(data.Clone(), Byte())
        End Sub
    End Class

End Namespace

Namespace DPFP.Capture

    Public Enum CaptureFeedback
        None
        Good
        Poor
    End Enum

    Public Interface EventHandler
        Sub OnComplete(ByVal Capture As Object, ByVal ReaderSerialNumber As String, ByVal Sample As DPFP.Sample)
        Sub OnFingerGone(ByVal Capture As Object, ByVal ReaderSerialNumber As String)
        Sub OnFingerTouch(ByVal Capture As Object, ByVal ReaderSerialNumber As String)
        Sub OnReaderConnect(ByVal Capture As Object, ByVal ReaderSerialNumber As String)
        Sub OnReaderDisconnect(ByVal Capture As Object, ByVal ReaderSerialNumber As String)
        Sub OnSampleQuality(ByVal Capture As Object, ByVal ReaderSerialNumber As String, ByVal CaptureFeedback As CaptureFeedback)
    End Interface

    ' Watches the reader's folder on a worker thread, as a real reader raises its events off the
    ' UI thread; each file is one touch of the finger and is removed once it is read.
    Public Class Capture

        Private Const NumeroSerie As String = "DPFP-LECTOR"
        Private capturando As Boolean

        Public Property EventHandler As EventHandler

        Private Shared ReadOnly Property Carpeta As String
            Get
                Dim dir As String = Environment.GetEnvironmentVariable("DPFP_LECTOR")
                Return If(String.IsNullOrEmpty(dir), Path.Combine(Path.GetTempPath(), "dpfp-lector"), dir)
            End Get
        End Property

        Public Sub StartCapture()
            If capturando Then Return
            capturando = True
            Dim dir As String = Carpeta
            Directory.CreateDirectory(dir)
            Dim hilo As New Thread(Sub() Vigilar(dir))
            hilo.IsBackground = True
            hilo.Start()
        End Sub

        Public Sub StopCapture()
            capturando = False
        End Sub

        Private Sub Vigilar(ByVal dir As String)
            While capturando
                For Each archivo As String In Directory.GetFiles(dir).OrderBy(Function(f) File.GetLastWriteTimeUtc(f)).ThenBy(Function(f) f)
                    If Not capturando Then Exit For
                    Dim datos As Byte()
                    Try
                        datos = File.ReadAllBytes(archivo)
                        File.Delete(archivo)
                    Catch ex As IOException
                        Continue For
                    End Try
                    Dim manejador As EventHandler = EventHandler
                    If manejador Is Nothing Then Continue For
                    manejador.OnFingerTouch(Me, NumeroSerie)
                    manejador.OnComplete(Me, NumeroSerie, New DPFP.Sample(datos))
                    manejador.OnFingerGone(Me, NumeroSerie)
                Next
                Thread.Sleep(100)
            End While
        End Sub

    End Class

    Public Class SampleConversion
        ' Draws the sample's bytes as grey pixels, 64 to a row.
        Public Sub ConvertToPicture(ByVal sample As DPFP.Sample, ByRef bitmap As Bitmap)
            Dim datos As Byte() = If(sample Is Nothing, New Byte() {}, sample.Bytes)
            Dim alto As Integer = Math.Max(1, (datos.Length + 63) \ 64)
            bitmap = New Bitmap(64, alto)
            For i As Integer = 0 To datos.Length - 1
                bitmap.SetPixel(i Mod 64, i \ 64, System.Drawing.Color.FromArgb(datos(i), datos(i), datos(i)))
            Next
        End Sub
    End Class

End Namespace

Namespace DPFP.Processing

    Public Enum DataPurpose
        Verification
    End Enum

    Public Class FeatureExtraction
        ' An empty sample gives no usable features.
        Public Sub CreateFeatureSet(ByVal sample As DPFP.Sample, ByVal purpose As DataPurpose, ByRef feedback As DPFP.Capture.CaptureFeedback, ByRef features As DPFP.FeatureSet)
            If sample Is Nothing OrElse sample.Bytes.Length = 0 Then
                feedback = DPFP.Capture.CaptureFeedback.Poor
                Return
            End If
            If features Is Nothing Then features = New DPFP.FeatureSet()
            features.Bytes = CType(sample.Bytes.Clone(), Byte())
            feedback = DPFP.Capture.CaptureFeedback.Good
        End Sub
    End Class

End Namespace

Namespace DPFP.Verification

    Public Class Verification

        Public Class Result
            Public Property Verified As Boolean
        End Class

        Public Sub Verify(ByVal features As DPFP.FeatureSet, ByVal template As DPFP.Template, ByVal result As Result)
            result.Verified = features.Bytes.Length > 0 AndAlso features.Bytes.SequenceEqual(template.Bytes)
        End Sub

    End Class

End Namespace
