''' <summary>
''' Child record with nullable KIHON_SEQ and MEISAI_SEQ keys, four text fields, status.
''' </summary>
Public Class clsMeisaiData
    Public KIHON_SEQ As Integer?
    Public MEISAI_SEQ As Integer?
    Public MEISAI1 As String
    Public MEISAI2 As String
    Public MEISAI3 As String
    Public MEISAI4 As String
    Public STATUS As String
End Class
