Imports System.Data.Entity

Public Class ApplWebAPI
    Public Function GetData(ByVal id As Integer) As clsKihonData
        Using db As New WebAPIEntities
            ' FirstOrDefault yields Nothing when no header has this KIHON_SEQ, so an unknown id
            ' becomes a 404 before any detail query runs.
            Dim kihon1 As KIHON_DATA = db.KIHON_DATA.Where(Function(k) k.KIHON_SEQ = id).FirstOrDefault
            If kihon1 Is Nothing Then Throw New HttpResponseException(Net.HttpStatusCode.NotFound)
            ' The query is deferred and only hits the database when the loop below enumerates it.
            ' That is why the loop must stay inside the Using block while the context is still
            ' open.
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

            ' Details come out sorted by MEISAI_SEQ. A header with no details returns an empty
            ' MEISAI list rather than Nothing.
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
    Public Function GetSearchResult(ByVal id As Integer?, ByVal kihon1 As String, ByVal kihon2 As String, ByVal kihon3 As String, ByVal kihon4 As String) As List(Of clsSearchResult)
        Using db As New WebAPIEntities
            Dim kihon As IQueryable(Of KIHON_DATA) = db.KIHON_DATA
            ' Each supplied criterion narrows the query with an AND. A null or empty string skips
            ' its filter, so calling with every argument empty returns all headers.
            If id.HasValue Then kihon = kihon.Where(Function(k) k.KIHON_SEQ = id.Value)
            ' Contains is translated by Entity Framework into a substring match in SQL. For
            ' example, kihon1 = "ab" keeps only headers whose KIHON1 includes "ab".
            If Not String.IsNullOrEmpty(kihon1) Then kihon = kihon.Where(Function(k) k.KIHON1.Contains(kihon1))
            If Not String.IsNullOrEmpty(kihon2) Then kihon = kihon.Where(Function(k) k.KIHON2.Contains(kihon2))
            If Not String.IsNullOrEmpty(kihon3) Then kihon = kihon.Where(Function(k) k.KIHON3.Contains(kihon3))
            If Not String.IsNullOrEmpty(kihon4) Then kihon = kihon.Where(Function(k) k.KIHON4.Contains(kihon4))

            '明細のない基本も1行になる。
            Dim rows = From k In kihon
                       Group Join m In db.MEISAI_DATA On k.KIHON_SEQ Equals m.KIHON_SEQ Into meisai = Group
                       From m In meisai.DefaultIfEmpty
                       Order By k.KIHON_SEQ, m.MEISAI_SEQ
                       Select k, MEISAI_SEQ = CType(m.MEISAI_SEQ, Integer?)

            ' Each element of rows is one header paired with one detail, so a header with three
            ' details yields three results carrying the same KIHON fields. MEISAI_SEQ is cast to
            ' Integer? so the outer-join row for a header without details can carry Nothing.
            Dim rtnData As New List(Of clsSearchResult)
            For Each r In rows
                Dim clsS As New clsSearchResult
                With clsS
                    .KIHON_SEQ = r.k.KIHON_SEQ
                    .MEISAI_SEQ = r.MEISAI_SEQ
                    .KIHON1 = r.k.KIHON1
                    .KIHON2 = r.k.KIHON2
                    .KIHON3 = r.k.KIHON3
                    .KIHON4 = r.k.KIHON4
                End With
                rtnData.Add(clsS)
            Next
            Return rtnData
        End Using
    End Function
    Public Sub PostData(ByVal cls As clsKihonData)
        ' Both SaveChanges calls run inside one TransactionScope. If anything throws before
        ' Complete, the header insert is rolled back together with the details.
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
                ' The header is saved first on its own. Its KIHON_SEQ is read afterwards, which is
                ' when Entity Framework fills in a store-generated key for the new row.
                db.SaveChanges()

                Dim id As Integer = kihon1.KIHON_SEQ
                ' A null MEISAI list is treated as empty, so the header is still inserted alone.
                For Each m As clsMeisaiData In If(cls.MEISAI, New List(Of clsMeisaiData))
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
            ' Complete is reached only when both saves succeeded. Disposing the scope without it
            ' undoes the work.
            tran.Complete()
        End Using
    End Sub
    Public Sub PutData(ByVal cls As clsKihonData)
        Using tran As New Transactions.TransactionScope
            Using db As New WebAPIEntities
                'HEADER
                Dim kihon1 As KIHON_DATA = db.KIHON_DATA.Where(Function(k) k.KIHON_SEQ = cls.KIHON_SEQ).FirstOrDefault
                If kihon1 Is Nothing Then Throw New HttpResponseException(Net.HttpStatusCode.NotFound)
                kihon1.KIHON1 = cls.KIHON1
                kihon1.KIHON2 = cls.KIHON2
                kihon1.KIHON3 = cls.KIHON3
                kihon1.KIHON4 = cls.KIHON4

                '明細。
                For Each m As clsMeisaiData In If(cls.MEISAI, New List(Of clsMeisaiData))
                    Dim meisai1 As MEISAI_DATA
                    ' STATUS chooses the action per detail: "ADD" inserts, "MOD" updates, and any
                    ' other value, including Nothing, deletes.
                    If m.STATUS = "ADD" Then
                        meisai1 = New MEISAI_DATA

                        ' New details are attached to the header loaded above, not to the
                        ' KIHON_SEQ sent in the detail itself.
                        meisai1.KIHON_SEQ = kihon1.KIHON_SEQ
                        meisai1.MEISAI1 = m.MEISAI1
                        meisai1.MEISAI2 = m.MEISAI2
                        meisai1.MEISAI3 = m.MEISAI3
                        meisai1.MEISAI4 = m.MEISAI4

                        db.MEISAI_DATA.Add(meisai1)
                    ElseIf m.STATUS = "MOD" Then
                        ' An existing detail is located by the KIHON_SEQ and MEISAI_SEQ pair sent
                        ' by the caller. If it is missing, the 404 is thrown before SaveChanges,
                        ' so no part of the request is written.
                        meisai1 = db.MEISAI_DATA.Where(Function(m1) m1.KIHON_SEQ = m.KIHON_SEQ AndAlso m1.MEISAI_SEQ = m.MEISAI_SEQ).FirstOrDefault
                        If meisai1 Is Nothing Then Throw New HttpResponseException(Net.HttpStatusCode.NotFound)

                        meisai1.MEISAI1 = m.MEISAI1
                        meisai1.MEISAI2 = m.MEISAI2
                        meisai1.MEISAI3 = m.MEISAI3
                        meisai1.MEISAI4 = m.MEISAI4
                    Else
                        meisai1 = db.MEISAI_DATA.Where(Function(m1) m1.KIHON_SEQ = m.KIHON_SEQ AndAlso m1.MEISAI_SEQ = m.MEISAI_SEQ).FirstOrDefault
                        If meisai1 Is Nothing Then Throw New HttpResponseException(Net.HttpStatusCode.NotFound)
                        db.MEISAI_DATA.Remove(meisai1)
                    End If
                Next
                ' One save applies the header update and every detail insert, update and delete
                ' together within the transaction.
                db.SaveChanges()
            End Using
            tran.Complete()
        End Using
    End Sub
    Public Sub DeleteData(ByVal id As Integer)
        Using tran As New Transactions.TransactionScope
            Using db As New WebAPIEntities
                Dim kihon1 As KIHON_DATA = db.KIHON_DATA.Where(Function(k) k.KIHON_SEQ = id).FirstOrDefault
                If kihon1 Is Nothing Then Throw New HttpResponseException(Net.HttpStatusCode.NotFound)
                ' Remove only marks the header for deletion. The DELETE statements for it and its
                ' details are issued together at the SaveChanges below.
                db.KIHON_DATA.Remove(kihon1)

                Dim meisai As IOrderedQueryable(Of MEISAI_DATA) = db.MEISAI_DATA.Where(Function(m) m.KIHON_SEQ = id).OrderBy(Function(m) m.MEISAI_SEQ)
                ' Every detail with this KIHON_SEQ is marked for removal, so nothing under the
                ' deleted header remains after the save.
                For Each m As MEISAI_DATA In meisai
                    db.MEISAI_DATA.Remove(m)
                Next
                db.SaveChanges()
            End Using
            tran.Complete()
        End Using
    End Sub
End Class
