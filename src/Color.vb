''' <summary>
''' Stores one color record in Shared fields; the red, green and blue parts are nullable, so each
''' may hold no value.
''' </summary>
Public Class Color

#Region "Variables"

    Public Shared iColorId As Integer
    Public Shared cDescripcion As String
    Public Shared iRed As Integer?
    Public Shared iGreen As Integer?
    Public Shared iBlue As Integer?
    Public Shared cHtml As String
    Public Shared iEstatusId As Integer
    Public Shared dtAlta As DateTime
    Public Shared iUsuarioId As Integer

#End Region

End Class
