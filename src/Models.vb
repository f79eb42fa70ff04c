Imports System.Data.Entity
Imports System.Data.Entity.Infrastructure

Public Class WebAPIEntities
    Inherits DbContext

    Public Sub New()
        ' The context reads the connection string named WebAPIEntities from configuration.
        MyBase.New("name=WebAPIEntities")
    End Sub

    Protected Overrides Sub OnModelCreating(modelBuilder As System.Data.Entity.DbModelBuilder)
        ' Throwing here stops the model from being built by convention, so the mapping must come
        ' from the configured connection string.
        Throw New UnintentionalCodeFirstException()
    End Sub

    ''' <summary>
    ''' These sets are the only tables ApplWebAPI queries and changes.
    ''' </summary>
    Public Overridable Property KIHON_DATA() As DbSet(Of KIHON_DATA)
    Public Overridable Property MEISAI_DATA() As DbSet(Of MEISAI_DATA)

End Class

Public Class KIHON_DATA
    Public Property KIHON_SEQ As Integer
    Public Property KIHON1 As String
    Public Property KIHON2 As String
    Public Property KIHON3 As String
    Public Property KIHON4 As String

End Class
''' <summary>
''' A detail row is identified by KIHON_SEQ together with MEISAI_SEQ, which is how PutData looks it
''' up.
''' </summary>
Public Class MEISAI_DATA
    Public Property KIHON_SEQ As Integer
    Public Property MEISAI_SEQ As Integer
    Public Property MEISAI1 As String
    Public Property MEISAI2 As String
    Public Property MEISAI3 As String
    Public Property MEISAI4 As String

End Class
