' Stores one record's values in Shared fields shared by all code.
#Region "Imports"

Imports System.Data.SqlClient

#End Region

Public Class Area

#Region "Variables"

    Public Shared iAreaId As Integer
    ''' <summary>
    ''' Nullable, so the record may have no color id; check HasValue before reading Value.
    ''' </summary>
    Public Shared iColorId As Integer?
    Public Shared cDescripcion As String
    Public Shared iEstatusId As Integer
    Public Shared dtAlta As DateTime
    Public Shared iUsuarioId As Integer

#End Region

End Class
