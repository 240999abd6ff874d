''' <summary>
''' Test helper, served only in the test site (site.sh test puts it there with CacheProbe.aspx):
''' ?put=1 puts an entry in the site's cache; each call answers "full" or "empty" by whether the
''' entry is there.
''' </summary>
Public Class CacheProbe
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        If Request("put") IsNot Nothing Then Cache("HitCounterTests.Probe") = "1"
        Response.Write(If(Cache("HitCounterTests.Probe") Is Nothing, "empty", "full"))
    End Sub
End Class
