''' <summary>
''' Parent record: nullable key, four text fields, child clsMeisaiData list, status.
''' </summary>
Public Class clsKihonData
    Public KIHON_SEQ As Integer?
    Public KIHON1 As String
    Public KIHON2 As String
    Public KIHON3 As String
    Public KIHON4 As String
    Public MEISAI As List(Of clsMeisaiData)
    Public STATUS As String
End Class
