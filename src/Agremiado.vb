' Stores one record's values in Shared fields, so the whole program reads and writes a single
' copy.
#Region "Imports"

Imports System.Data.SqlClient

#End Region

Public Class Agremiado


#Region "Variables"

    Public Shared iAgremiadoId As Integer
    Public Shared cNombre As String
    Public Shared iTipoId As Integer
    Public Shared iEstatusId As Integer
    Public Shared dtAlta As DateTime
    Public Shared iUsuarioId As Integer

#End Region

End Class
