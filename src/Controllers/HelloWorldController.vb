Imports System.Net.Http
Imports System.Web.Http

Namespace Controllers
Public Class HelloWorldController
    Inherits ApiController

    ' GET api/<controller>     
    <HttpGet()> _
    Public Function GetData() As String
        ' Returns a constant string without touching ApplWebAPI or the database.
        Return "HelloWorld"
    End Function
End Class
End Namespace
