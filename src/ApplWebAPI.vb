Imports System.Data.Entity

Public Class ApplWebAPI
    Public Function GetData(ByVal id As Integer) As clsKihonData
        Using db As New WebAPIEntities
            Dim kihon1 As KIHON_DATA = db.KIHON_DATA.Where(Function(k) k.KIHON_SEQ = id).FirstOrDefault
            Dim meisai As IOrderedQueryable(Of MEISAI_DATA) = db.MEISAI_DATA.Where(Function(m) m.KIHON_SEQ = id).OrderBy(Function(m) m.MEISAI_SEQ)

            Dim rtnData As New clsKihonData
            With rtnData
                .KIHON_SEQ = kihon1.KIHON_SEQ
                .KIHON1 = kihon1.KIHON1
                .KIHON2 = kihon1.KIHON2
                .KIHON3 = kihon1.KIHON3
                .KIHON4 = kihon1.KIHON4
                .MEISAI = New List(Of clsMeisaiData)
            End With

            For Each m As MEISAI_DATA In meisai
                Dim clsD As New clsMeisaiData
                With clsD
                    .KIHON_SEQ = m.KIHON_SEQ
                    .MEISAI_SEQ = m.MEISAI_SEQ
                    .MEISAI1 = m.MEISAI1
                    .MEISAI2 = m.MEISAI2
                    .MEISAI3 = m.MEISAI3
                    .MEISAI4 = m.MEISAI4

                    rtnData.MEISAI.Add(clsD)
                End With
            Next
            Return rtnData
        End Using
    End Function
    Public Sub PostData(ByVal cls As clsKihonData)
        Using tran As New Transactions.TransactionScope
            Using db As New WebAPIEntities
                Dim kihon1 As New KIHON_DATA
                With kihon1
                    .KIHON1 = cls.KIHON1
                    .KIHON2 = cls.KIHON2
                    .KIHON3 = cls.KIHON3
                    .KIHON4 = cls.KIHON4
                End With
                db.KIHON_DATA.Add(kihon1)
                db.SaveChanges()

                Dim id As Integer = kihon1.KIHON_SEQ
                For Each m As clsMeisaiData In cls.MEISAI
                    Dim meisai1 As New MEISAI_DATA
                    With meisai1
                        .KIHON_SEQ = id
                        'ここにはINSERTだけが流れる。
                        .MEISAI1 = m.MEISAI1
                        .MEISAI2 = m.MEISAI2
                        .MEISAI3 = m.MEISAI3
                        .MEISAI4 = m.MEISAI4
                    End With
                    db.MEISAI_DATA.Add(meisai1)
                Next
                db.SaveChanges()
            End Using
            tran.Complete()
        End Using
    End Sub
    Public Sub PutData(ByVal cls As clsKihonData)
        Using tran As New Transactions.TransactionScope
            Using db As New WebAPIEntities
                'HEADER
                Dim kihon1 As New KIHON_DATA
                kihon1 = db.KIHON_DATA.Where(Function(k) k.KIHON_SEQ = cls.KIHON_SEQ).FirstOrDefault
                kihon1.KIHON1 = cls.KIHON1
                kihon1.KIHON2 = cls.KIHON2
                kihon1.KIHON3 = cls.KIHON3
                kihon1.KIHON4 = cls.KIHON4

                '明細。
                For Each m As clsMeisaiData In cls.MEISAI
                    Dim meisai1 As New MEISAI_DATA
                    If m.STATUS = "ADD" Then
                        meisai1 = New MEISAI_DATA

                        meisai1.KIHON_SEQ = kihon1.KIHON_SEQ
                        meisai1.MEISAI1 = m.MEISAI1
                        meisai1.MEISAI2 = m.MEISAI2
                        meisai1.MEISAI3 = m.MEISAI3
                        meisai1.MEISAI4 = m.MEISAI4

                        db.MEISAI_DATA.Add(meisai1)
                    ElseIf m.STATUS = "MOD" Then
                        meisai1 = db.MEISAI_DATA.Where(Function(m1) m1.KIHON_SEQ = m.KIHON_SEQ AndAlso m1.MEISAI_SEQ = m.MEISAI_SEQ).FirstOrDefault

                        meisai1.MEISAI1 = m.MEISAI1
                        meisai1.MEISAI2 = m.MEISAI2
                        meisai1.MEISAI3 = m.MEISAI3
                        meisai1.MEISAI4 = m.MEISAI4
                    Else
                        meisai1 = db.MEISAI_DATA.Where(Function(m1) m1.KIHON_SEQ = m.KIHON_SEQ AndAlso m1.MEISAI_SEQ = m.MEISAI_SEQ).FirstOrDefault
                        db.MEISAI_DATA.Remove(meisai1)
                    End If
                Next
                db.SaveChanges()
            End Using
            tran.Complete()
        End Using
    End Sub
    Public Sub DeleteData(ByVal id As Integer)
        Using tran As New Transactions.TransactionScope
            Using db As New WebAPIEntities
                Dim kihon1 As KIHON_DATA = db.KIHON_DATA.Where(Function(k) k.KIHON_SEQ = id).FirstOrDefault
                db.KIHON_DATA.Remove(kihon1)

                Dim meisai As IOrderedQueryable(Of MEISAI_DATA) = db.MEISAI_DATA.Where(Function(m) m.KIHON_SEQ = id).OrderBy(Function(m) m.MEISAI_SEQ)
                For Each m As MEISAI_DATA In meisai
                    db.MEISAI_DATA.Remove(m)
                Next
                db.SaveChanges()
            End Using
            tran.Complete()
        End Using
    End Sub
End Class
