''' <summary>
''' Stores one record's values in Shared fields, one copy for all code.
''' </summary>
Public Class Tipo

#Region "Variables"

    Public Shared iTipoId As Integer
    Public Shared cDescripcion As String
    Public Shared iEstatusId As Integer
    Public Shared dtAlta As DateTime
    Public Shared iUsuarioId As Integer

#End Region

End Class
