' Stores one record's values in Shared fields, so all code shares one copy.
#Region "Imports"

Imports System.Data.OleDb

#End Region

Public Class Anexo

#Region "Variables"

    Public Shared iAnexoId As Integer
    Public Shared cDescripcion As String
    Public Shared iEstatusId As Integer
    Public Shared dtAlta As DateTime
    Public Shared iUsuarioId As Integer

#End Region

End Class
