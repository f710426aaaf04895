Partial Public Class DataDisplayFrame
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Display runs only on the first request, so postbacks from the Relational and Address
    ''' handlers do not reload the control from the query string.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not Page.IsPostBack Then
            Call Display()
        End If
    End Sub

    Private Sub Display()
        ' Every property is filled from the query string before the control's Display is called,
        ' and a key missing from the URL gives Nothing.
        With Me.ctlDataDisplay
            .D_ID = Request.QueryString("D_ID")
            .R_ID = Request.QueryString("R_ID")
            .DSN = Request.QueryString("DSN")
            .UserName = Request.QueryString("UserName")
            .PMSite = Request.QueryString("Site")
            .ScreenType = Request.QueryString("ScreenType")
        End With

        Me.ctlDataDisplay.Display()
    End Sub

    Public Sub Relational_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim myPos As Long
        Dim myDB_ID As String = ""
        Dim myR_ID As String = ""
        Dim myDetailText As String = Me.txttempRelational.Value

        ' The hidden field is split at its first semicolon; for example, "12;345" gives myDB_ID
        ' "12" and myR_ID "345".
        myPos = myDetailText.IndexOf(";")

        If myPos > -1 Then
            myDB_ID = myDetailText.Substring(0, CInt(myPos))
            myR_ID = myDetailText.Substring(CInt(myPos + 1))
        End If

        ' Text with no semicolon, or with either part empty, leaves the handler without changing
        ' anything.
        If myDB_ID = "" Or myR_ID = "" Then Exit Sub

        If Not Session("DB_Display_Level") Is Nothing Then
            Dim myCollection As Collection = CType(Session("DB_Display_Level"), Collection)
            ' The last item in the 1-based session Collection is the current level, and the new
            ' level takes its parent and top IDs from it.
            Dim myDBLevel As clsDBLevel = CType(myCollection.Item(myCollection.Count), clsDBLevel)
            Dim myclsDBLevel As New clsDBLevel

            myclsDBLevel.D_ID = myDB_ID
            myclsDBLevel.Parent_D_ID = myDBLevel.D_ID
            myclsDBLevel.Top_D_ID = myDBLevel.Top_D_ID
            myclsDBLevel.R_ID = ""
            myclsDBLevel.Parent_R_ID = myDBLevel.R_ID
            myclsDBLevel.Top_R_ID = myDBLevel.Top_R_ID

            ' Levels are keyed by D_ID, so removing and re-adding a repeated ID moves it to the
            ' end, where Count finds it as the current level.
            If myCollection.Contains(myDB_ID) Then myCollection.Remove(myDB_ID)
            myCollection.Add(myclsDBLevel, myDB_ID, Nothing, Nothing)

            Response.Redirect("DataRelationalList.aspx", True)
        End If

    End Sub

    Public Sub Address_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Session("DB_Display_Level") Is Nothing Then Exit Sub
        If Len(Me.txttempAddressProc.Value) <= 0 Then Exit Sub

        Dim myCollection As Collection = CType(Session("DB_Display_Level"), Collection)

        Dim myDBLevel As clsDBLevel = CType(myCollection.Item(myCollection.Count), clsDBLevel)
        Dim [myClass] As New PMAddressDB.clsPMAddressDB
        With [myClass]
            .DSN = CStr(Me.Session("DSN"))
            .DBUserName = CStr(Me.Session("DBUserName"))
            .DBPassword = CStr(Session("DBPassword"))
        End With

        Dim vServiceKeys() As String
        Dim vDataValues() As String
        Dim nCount As Integer
        Dim myRet As Integer
        myRet = [myClass].Retrieve(Me.txttempAddressProc.Value, myDBLevel.R_ID, vServiceKeys, vDataValues, nCount)

        'just take the first one
        If myRet <> 0 Then Exit Sub
        ' When nothing is found, the user goes back to DataImage with the top-level IDs, and
        ' passing True ends the response.
        If nCount <= 0 Then Response.Redirect("DataImage.aspx?R_ID=" & Server.UrlEncode(myDBLevel.Top_R_ID) & "&D_ID=" & Server.UrlEncode(myDBLevel.Top_D_ID), True)
        Dim myIndex As Integer
        myIndex = FindIndex(vServiceKeys, "Address")       'WARNING HARDCODED
        ' The result is used as a 1-based position, with zero or less meaning not found; for
        ' example, 3 reads vDataValues(2).
        If myIndex <= 0 Then Exit Sub
        Session("Address") = vDataValues(myIndex - 1)

        Response.Redirect("MapForm.aspx?ReturnPage=DataImage" & "&R_ID=" & Server.UrlEncode(myDBLevel.Top_R_ID) & "&D_ID=" & Server.UrlEncode(myDBLevel.Top_D_ID), True)

    End Sub

End Class
