' Lets staff choose which shops a promotion price group applies to, using two list boxes: ColList
' holds shops not chosen and SelColList holds shops chosen. Page_Load fills both lists once, from
' ClsPromotion.PromoShopLink, for the PriceGroupID in the query string. MoveRight and MoveLeft
' rebuild both lists from their current items and selection without reading the database.
' ApplyToShop_Click passes both lists to ClsPromotion.ApplyPromoToShop. Page_Load opens a
' connection on every request, and Page_Unload closes it.
Imports POSMySQL.POSControl
Imports ClsPromotions
Imports MySql.Data.MySqlClient
Imports System.Data
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI

Partial Class Promotions_ApplyPromoToShop
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Page_Load replaces this on every request with the connection from EstablishConnection.
    ''' </summary>
    Private objCnn As New MySql.Data.MySqlClient.MySqlConnection
    Private objDB As New CDBUtil

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim dtCol As DataTable
        Dim dtSelCol As DataTable

        ' The redirect happens only when the user is not authenticated and the session StaffID is
        ' not positive.
        If Not User.Identity.IsAuthenticated Then
            If Session.Item("StaffID") <= 0 Then
                Response.Redirect("Logout.aspx")
            End If
        End If

        objCnn = objDB.EstablishConnection
        ' The lists are filled only on the first request and only when PriceGroupID is numeric.
        If IsNumeric(Request.QueryString.Item("PriceGroupID")) Then
            If Not Page.IsPostBack Then
                dtCol = New DataTable
                dtSelCol = New DataTable

                ' Fills the two tables passed in, which must expose the ShopName and
                ' ProductlevelID columns bound below.
                Call ClsPromotion.PromoShopLink(objCnn, objDB, dtCol, dtSelCol, Request.QueryString.Item("PriceGroupID"))

                Me.ColList.DataTextField = "ShopName"
                Me.ColList.DataValueField = "ProductlevelID"
                Me.ColList.DataSource = dtCol
                Me.ColList.DataBind()

                Me.SelColList.DataTextField = "ShopName"
                Me.SelColList.DataValueField = "ProductlevelID"
                Me.SelColList.DataSource = dtSelCol
                Me.SelColList.DataBind()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Copies every current right item into TargetColumns, then walks the left list. A selected
    ''' item is appended to the right unless its ID is already there, and an unselected item goes to
    ''' SourceColumns. For example, if the right holds 3 and the left holds 5 (selected) and 7, the
    ''' right ends with 3 and 5 and the left with 7.
    ''' </summary>
    Protected Sub MoveRight_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MoveRight.Click

        Dim dtLeftItem As DataRow
        Dim dtRightItem As DataRow
        Dim SourceColumns As DataTable
        Dim TargetColumns As DataTable
        Dim strExp As String
        Dim rowFound As Boolean
        Dim dtResult() As DataRow
        Dim i As Integer
        Dim j As Integer

        SourceColumns = New DataTable
        ' "ProductLevelID" below still finds these columns, because DataTable column lookup
        ' ignores case when no names clash.
        SourceColumns.Columns.Add("ProductlevelID")
        SourceColumns.Columns.Add("ProductlevelName")

        ' Create the Target columns
        TargetColumns = New DataTable
        TargetColumns.Columns.Add("ProductlevelID")
        TargetColumns.Columns.Add("ProductlevelName")

        'keep the existing item
        For i = 0 To (Me.SelColList.Items.Count - 1)
            dtRightItem = TargetColumns.NewRow
            dtRightItem.Item("ProductLevelID") = Me.SelColList.Items(i).Value
            dtRightItem.Item("ProductLevelName") = Me.SelColList.Items(i).Text
            TargetColumns.Rows.Add(dtRightItem)
        Next

        'add only the selected items by the users
        For j = 0 To (Me.ColList.Items.Count - 1)
            If Me.ColList.Items(j).Selected Then
                strExp = "ProductLevelID = " & Me.ColList.Items(j).Value
                ' No rows have been accepted, so every row is in the Added state and the filter
                ' searches the whole table. A selected ID that is already on the right is neither
                ' added again nor kept on the left.
                dtResult = TargetColumns.Select(strExp, "", DataViewRowState.Added)
                rowFound = dtResult.Length > 0
                If Not rowFound Then
                    dtRightItem = TargetColumns.NewRow
                    dtRightItem.Item("ProductLevelID") = Me.ColList.Items(j).Value
                    dtRightItem.Item("ProductLevelName") = Me.ColList.Items(j).Text
                    TargetColumns.Rows.Add(dtRightItem)
                End If

            Else
                'Reverse the Unselected
                dtLeftItem = SourceColumns.NewRow
                dtLeftItem.Item("ProductLevelID") = Me.ColList.Items(j).Value
                dtLeftItem.Item("ProductLevelName") = Me.ColList.Items(j).Text
                SourceColumns.Rows.Add(dtLeftItem)
            End If

        Next


        ' Set the data sources and bind
        Me.SelColList.DataSource = TargetColumns
        ' These rebuilt tables take their text from ProductLevelName, while Page_Load binds
        ' ShopName.
        Me.SelColList.DataValueField = "ProductLevelID"
        Me.SelColList.DataTextField = "ProductLevelName"
        Me.SelColList.DataBind()

        Me.ColList.DataSource = SourceColumns
        Me.ColList.DataValueField = "ProductLevelID"
        Me.ColList.DataTextField = "ProductLevelName"
        Me.ColList.DataBind()
    End Sub

    ''' <summary>
    ''' Keeps every left item and appends the selected right items after them. Unselected right
    ''' items stay in SelColList, and no duplicate check is made. For example, if the left holds 7
    ''' and the right holds 3 (selected) and 5, the left ends with 7 and 3 and the right with 5.
    ''' </summary>
    Protected Sub MoveLeft_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MoveLeft.Click
        Dim dtLeftItem As DataRow
        Dim dtRightItem As DataRow

        Dim SourceColumns As DataTable
        Dim TargetColumns As DataTable

        Dim i As Integer
        Dim j As Integer

        ' Create the first table and add the columns to it
        SourceColumns = New DataTable
        SourceColumns.Columns.Add("ProductlevelID")
        SourceColumns.Columns.Add("ProductlevelName")

        ' Create the Target columns
        TargetColumns = New DataTable
        TargetColumns.Columns.Add("ProductlevelID")
        TargetColumns.Columns.Add("ProductlevelName")

        'keep the existing item
        For i = 0 To (Me.ColList.Items.Count - 1)
            dtLeftItem = SourceColumns.NewRow
            dtLeftItem.Item("ProductLevelID") = Me.ColList.Items(i).Value
            dtLeftItem.Item("ProductLevelName") = Me.ColList.Items(i).Text
            SourceColumns.Rows.Add(dtLeftItem)
        Next

        'add only the selected items by the users
        For j = 0 To (Me.SelColList.Items.Count - 1)
            If Not Me.SelColList.Items(j).Selected Then
                dtRightItem = TargetColumns.NewRow
                dtRightItem.Item("ProductLevelID") = Me.SelColList.Items(j).Value
                dtRightItem.Item("ProductLevelName") = Me.SelColList.Items(j).Text
                TargetColumns.Rows.Add(dtRightItem)
            Else
                dtLeftItem = SourceColumns.NewRow
                dtLeftItem.Item("ProductLevelID") = Me.SelColList.Items(j).Value
                dtLeftItem.Item("ProductLevelName") = Me.SelColList.Items(j).Text
                SourceColumns.Rows.Add(dtLeftItem)
            End If
        Next

        ' Set the data sources and bind
        Me.SelColList.DataSource = TargetColumns
        Me.SelColList.DataValueField = "ProductLevelID"
        Me.SelColList.DataTextField = "ProductLevelName"
        Me.SelColList.DataBind()

        Me.ColList.DataSource = SourceColumns
        Me.ColList.DataValueField = "ProductLevelID"
        Me.ColList.DataTextField = "ProductLevelName"
        Me.ColList.DataBind()
    End Sub

    Protected Sub ApplyToShop_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ApplyToShop.Click
        ' Other requests that call Application.Lock wait until UnLock, so these saves run one at a
        ' time.
        Application.Lock()
        Call ClsPromotion.ApplyPromoToShop(objCnn, objDB, Me.ColList, Me.SelColList, CInt(Request.QueryString.Item("PriceGroupID")), CInt(Session.Item("StaffID")))
        Application.UnLock()
        mgsResult.InnerHtml = "Save successfully."
    End Sub

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        ' Runs at the end of every request, postbacks included.
        objCnn.Close()
    End Sub

End Class
