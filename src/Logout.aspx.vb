''' <summary>
''' Abandons the session, so Session("StaffID") and every other session value are cleared.
''' </summary>
Public Class Logout
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Session.Abandon()
    End Sub
End Class
