' Drives the page served by start.sh over HTTP as a browser does, on shops and price groups each test adds itself.
Public Class PageTests
    ''' <summary>
    ''' PosDb opens the database directly, so tests can add rows and check what the page stored.
    ''' </summary>
    Private Const Site As String = "http://127.0.0.1:8080/"
    Private Const PosDb As String = "Server=127.0.0.1;Port=3307;Database=pos;Uid=pos;Pwd=pos;SslMode=None"
    ''' <summary>
    ''' HttpClient's default handler follows redirects and keeps cookies, so the session cookie set
    ''' at sign-in travels with every later request from this instance.
    ''' </summary>
    Private ReadOnly Browser As New HttpClient()
    ''' <summary>
    ''' URL of the last response after any redirects; Post resolves the form's action against it.
    ''' </summary>
    Private Where As Uri

    <Fact>
    Public Sub NotSignedIn_RedirectsToLogout()
        Send(Browser.GetAsync(Site & "src/ApplyPromoToShop.aspx?PriceGroupID=1"))
        Assert.Equal("/src/Logout.aspx", Where.AbsolutePath)
    End Sub

    <Fact>
    Public Sub Open_ListsShopsOutsideLeftAndInsideRight()
        ' Contains is used instead of equality because the left list also holds shops that other
        ' tests added.
        Dim pg = NewGroup(), s = AddShops(2)
        Link(pg, s(1))
        Dim page = Open(pg)
        Assert.Contains(s(0), List(page, "ColList"))
        Assert.DoesNotContain(s(1), List(page, "ColList"))
        Assert.Equal({s(1)}, List(page, "SelColList"))
    End Sub

    <Fact>
    Public Sub MoveRight_MovesSelectedShopsOnly()
        Dim pg = NewGroup(), s = AddShops(3)
        ' Two ColList pairs post a multi-selection of s(0) and s(2).
        Dim page = Post(Open(pg), "ColList=" & s(0), "ColList=" & s(2), "MoveRight=>>")
        Assert.Equal({s(0), s(2)}, List(page, "SelColList"))
        ' Checks that s(1) appears exactly once, not that the list holds only s(1).
        Assert.Single(List(page, "ColList"), s(1))
        Assert.DoesNotContain(s(0), List(page, "ColList"))
    End Sub

    <Fact>
    Public Sub MoveLeft_PutsSelectedShopsAtTheEndOfTheLeftList()
        Dim pg = NewGroup(), s = AddShops(3)
        For Each shop In s : Link(pg, shop) : Next
        Dim page = Post(Open(pg), "SelColList=" & s(1), "MoveLeft=<<")
        Assert.Equal({s(0), s(2)}, List(page, "SelColList"))
        ' The moved shop is appended after the shops already on the left and is not re-sorted by
        ' ID.
        Assert.Equal(s(1), List(page, "ColList").Last())
    End Sub

    <Fact>
    Public Sub Save_StoresTheSplitWithTheStaffID()
        Dim pg = NewGroup(), s = AddShops(2)
        Link(pg, s(0))
        ' Moving s(1) only changes the posted-back page state; nothing reaches the table until the
        ' Save post.
        Dim page = Post(Post(Open(pg, 42), "ColList=" & s(1), "MoveRight=>>"), "ApplyToShop=Save")
        Assert.Contains("Save successfully.", page)
        ' A fresh instance has its own HttpClient and session, so it reads the stored split from
        ' the database rather than the state of this page.
        Assert.Equal({s(0), s(1)}, List(New PageTests().Open(pg), "SelColList"))
        ' A count of 2 shows that s(0), linked earlier with staff 1, was rewritten with staff 42.
        Assert.Equal(2L, Db("SELECT COUNT(*) FROM PromotionShopLink WHERE PriceGroupID = @p0 AND UpdateStaffID = 42", pg))
    End Sub

    <Fact>
    Public Sub NonNumericPriceGroup_LeavesBothListsEmpty()
        AddShops(1)
        ' A non-numeric price group yields two empty lists even though a shop exists.
        Dim page = Open("x")
        Assert.Empty(List(page, "ColList"))
        Assert.Empty(List(page, "SelColList"))
    End Sub

    <Fact>
    Public Sub SaveAfterMovingBack_RemovesTheShopFromThisPriceGroupOnly()
        Dim pg = NewGroup(), other = NewGroup(), s = AddShops(1)
        Link(pg, s(0)) : Link(other, s(0))
        Post(Post(Open(pg), "SelColList=" & s(0), "MoveLeft=<<"), "ApplyToShop=Save")
        Assert.Equal(0L, Db("SELECT COUNT(*) FROM PromotionShopLink WHERE PriceGroupID = @p0", pg))
        Assert.Equal(1L, Db("SELECT COUNT(*) FROM PromotionShopLink WHERE PriceGroupID = @p0", other))
    End Sub

    ' Signs in through the sign-in stand-in, which goes on to the page for this price group.
    Private Function Open(pg As Object, Optional staffID As Integer = 9) As String
        ' Sends the price group in the query string; signing in then redirects on to the promotion
        ' page, which receives that query string too.
        Return Post(Send(Browser.GetAsync(Site & "stubs/SignIn.aspx?PriceGroupID=" & pg)), "StaffID=" & staffID, "SignIn=Sign in")
    End Function

    ' Posts the page's form back with its hidden fields and the given name=value pairs.
    Private Function Post(page As String, ParamArray fields() As String) As String
        ' Hidden fields such as view state come first, followed by the given pairs; a repeated
        ' name posts several values.
        Dim form = Regex.Matches(page, "type=""hidden"" name=""(\w+)"" id=""\w+"" value=""([^""]*)""").
            Select(Function(m) KeyValuePair.Create(m.Groups(1).Value, m.Groups(2).Value)).
            Concat(fields.Select(Function(f) KeyValuePair.Create(f.Split("="c)(0), f.Split("="c)(1))))
        ' The action is HTML-encoded in the page, so for example &amp; must become & before it is
        ' used as a URI.
        Dim action = WebUtility.HtmlDecode(Regex.Match(page, "action=""([^""]*)""").Groups(1).Value)
        Return Send(Browser.PostAsync(New Uri(Where, action), New FormUrlEncodedContent(form)))
    End Function

    Private Function Send(request As Task(Of HttpResponseMessage)) As String
        Dim response = request.Result
        ' After redirects, RequestMessage holds the final request, so Where is the page that was
        ' actually returned.
        Where = response.RequestMessage.RequestUri
        Return response.Content.ReadAsStringAsync().Result
    End Function

    ' The option values of the list box, in order.
    Private Shared Function List(page As String, name As String) As String()
        ' Singleline lets .*? span line breaks, and being lazy it stops at the first </select>.
        Dim box = Regex.Match(page, "<select name=""" & name & """.*?</select>", RegexOptions.Singleline)
        Assert.True(box.Success, page)
        ' Only numeric option values are taken, in page order.
        Return Regex.Matches(box.Value, "value=""(\d+)""").Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    Private Shared Function Db(sql As String, ParamArray values() As Object) As Object
        Using cnn As New MySqlConnection(PosDb)
            cnn.Open()
            Dim cmd As New MySqlCommand(sql, cnn)
            ' The i-th value binds to @p{i}, e.g. @p0 and @p1 for Link.
            For i = 0 To values.Length - 1 : cmd.Parameters.AddWithValue("@p" & i, values(i)) : Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Private Shared Function AddShops(n As Integer) As String()
        ' LAST_INSERT_ID on the same connection returns each new shop's ID, kept as a string to
        ' match option values.
        Return Enumerable.Range(1, n).Select(Function(i) Db("INSERT INTO ProductLevel (ProductLevelName) VALUES (@p0); SELECT LAST_INSERT_ID()", "Test shop " & i).ToString()).ToArray()
    End Function

    Private Shared Sub Link(pg As Integer, shop As String)
        Db("INSERT INTO PromotionShopLink (PriceGroupID, ProductLevelID, UpdateStaffID) VALUES (@p0, @p1, 1)", pg, shop)
    End Sub

    Private Shared Function NewGroup() As Integer
        ' Returns a random ID from 1000 up to Integer.MaxValue - 1; no row is inserted, because a
        ' price group here exists only through its link rows.
        Return Random.Shared.Next(1000, Integer.MaxValue)
    End Function
End Class
