Imports System.Net.Http
Imports System.Web.Http
Imports System.Web.Http.Cors


Namespace Controllers
''' <summary>
''' The three wildcards allow any origin, header and method for every action in this controller.
''' </summary>
<EnableCors("*", "*", "*")>
Public Class RestServiceController
    Inherits ApiController

    ' GET api/<controller>     
    <HttpGet()> _
    Public Function [Get](ByVal id As Integer?, ByVal kihon1 As String, ByVal kihon2 As String, ByVal kihon3 As String, ByVal kihon4 As String) As List(Of clsSearchResult)
        ' Each action builds a new ApplWebAPI, which opens its own context per call, so requests
        ' share no state.
        Dim appl As New ApplWebAPI
        Return appl.GetSearchResult(id, kihon1, kihon2, kihon3, kihon4)
    End Function

    ' GET api/<controller>     
    <HttpGet()> _
    Public Function [Get](ByVal id As Integer) As clsKihonData
        Dim appl As New ApplWebAPI
        ' A NotFound HttpResponseException thrown inside ApplWebAPI reaches the client as a 404
        ' response.
        Return appl.GetData(id)
    End Function

    ' POST api/<controller>
    <HttpPost()> _
    Public Sub Post(cls As clsKihonData)
        Dim appl As New ApplWebAPI
        ' Nothing is returned, so the caller does not receive the KIHON_SEQ assigned to the new
        ' header.
        appl.PostData(cls)

    End Sub

    <HttpPut()> _
    Public Sub Put(cls As clsKihonData)
        Dim appl As New ApplWebAPI
        appl.PutData(cls)
    End Sub

    ' DELETE api/<controller>/5
    <HttpDelete()> _
    Public Sub Delete(id As Integer)
        Dim appl As New ApplWebAPI
        appl.DeleteData(id)
    End Sub

End Class
End Namespace
