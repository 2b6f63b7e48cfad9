' Stand-in for the larger back office's sign-in, which is not part of this project: it checks no
' password, stores the staff ID typed in as Session("StaffID") and goes on to the promotion page
' with the query string it was opened with (e.g. ?PriceGroupID=1).
Public Class SignInStandIn
    Inherits System.Web.UI.Page
    Protected WithEvents StaffID As TextBox
    Protected WithEvents SignIn As Button

    Protected Sub SignIn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SignIn.Click
        Session.Item("StaffID") = CInt(StaffID.Text)
        Response.Redirect("../src/ApplyPromoToShop.aspx" & Request.Url.Query)
    End Sub
End Class
