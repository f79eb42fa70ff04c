''' <summary>
''' Flat row pairing both nullable keys with the four KIHON text fields.
''' </summary>
Public Class clsSearchResult
    Public KIHON_SEQ As Integer?
    Public MEISAI_SEQ As Integer?
    Public KIHON1 As String
    Public KIHON2 As String
    Public KIHON3 As String
    Public KIHON4 As String
End Class
