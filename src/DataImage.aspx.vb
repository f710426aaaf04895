Public Class DataImage
  Inherits clsBasePage

  Private m_LastError As String

	Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    On Error GoTo PageError
    Dim lngIndex As Integer
		Dim objDbInfo As clsDBLevel
    Dim sharedScreenHeight, sharedScreenWidth As Integer
    Dim divHeight As Integer
    Dim divWidth As Integer

    ' The session check runs before anything else, so a new or expired session never reaches the
    ' query-string handling or the frame setup.
    If Session("Started") Is Nothing Then
      'redirect to Logon if new session (session variable is missing)
      Response.Redirect("FacialRecognition.aspx", True)
      Exit Sub
    End If

    lblError.Text = ""
    lblError.Visible = False
    If Not Page.IsPostBack Then
      Dim strReturnPage As String
      Dim lngSearchID As String
      Dim lngUbound As Integer
			Dim D_ID As String

      Logo.Src = Session("Logo")
      ' With CloseDisable set to "ON" the Close button is disabled, and it stays so across
      ' postbacks through view state.
      If Session("CloseDisable") = "ON" Then
        btnClose.Enabled = False
      End If

      txtReturnPage.Value = Request.QueryString("ReturnPage")

      D_ID = Request.QueryString("R_ID")

			' Both query values are required; without either one, the page goes back to
			' Session.aspx instead of building frames with empty IDs.
			If (Len(D_ID) > 0) Then
			Else
				Response.Redirect("Session.aspx", True)
				Exit Sub
			End If

			strReturnPage = Request.QueryString("D_ID")
			If (Len(strReturnPage) > 0) Then
			Else
				Response.Redirect("Session.aspx", True)
				Exit Sub
			End If

      ' These values are used when the screen size was never stored in the session.
      If Session("ScreenHeight") IsNot Nothing Then
        sharedScreenHeight = CLng(Session("ScreenHeight"))
      Else
        sharedScreenHeight = 768
      End If
      If Session("ScreenWidth") IsNot Nothing Then
        sharedScreenWidth = CLng(Session("ScreenWidth"))
      Else
        sharedScreenWidth = 1024
      End If

      tdData.ColSpan = 2
      tdImage.ColSpan = 2
      tdData.Width = "50%"
      tdImage.Width = "50%"
      tdImage.Visible = True
      tdData.Align = "Left"

      ' Sizes the data frame. Example: 1024 wide gives 542.72, rounded to 543; that is over 400,
      ' so the fixed 440 x 640 is used. 1280 x 1024 gives 589 x 1004. At 800 wide or less, neither
      ' branch runs, so the width stays at 53% (800 gives 424) and the height keeps its earlier
      ' value.
      divWidth = sharedScreenWidth * 0.53
      If divWidth > 400 And sharedScreenWidth > 800 Then
         divWidth = 440
         divHeight = 640
      End If
      If sharedScreenWidth > 1100 Then
         divWidth = sharedScreenWidth * 0.46
         If sharedScreenHeight < 580 Then
            divHeight = 568
         Else
            divHeight = sharedScreenHeight * 0.98
         End If
      End If
      data1.Attributes("Width") = divWidth
      data1.Attributes("Height") = divHeight

      ' data1 has already taken its values, so the variables are reused for the image frame. The
      ' fixed size here is larger (460 x 660), while the wide-screen height is smaller (96%, at
      ' least 557).
      divWidth = sharedScreenWidth * 0.53
      If divWidth > 400 And sharedScreenWidth > 800 Then
         divWidth = 460
         divHeight = 660
      End If
      If sharedScreenWidth > 1100 Then
         divWidth = sharedScreenWidth * 0.46
         If sharedScreenHeight < 580 Then
            divHeight = 557
         Else
            divHeight = sharedScreenHeight * 0.96
         End If
      End If
      image1.Attributes("Width") = divWidth
      image1.Attributes("Height") = divHeight

      ' Starts a new one-level chain in the session, keyed by D_ID. DataRelational's Close steps
      ' back through this chain and returns here when only this level remains.
      objDbInfo = New clsDBLevel
      objDbInfo.D_ID = strReturnPage
      objDbInfo.Parent_D_ID = ""
      objDbInfo.Top_D_ID = strReturnPage
      objDbInfo.Top_R_ID = D_ID
      objDbInfo.Parent_R_ID = ""
      objDbInfo.R_ID = D_ID
			Dim colDBDisplayList As Collection
			colDBDisplayList = New Collection
			colDBDisplayList.Add(objDbInfo, objDbInfo.D_ID)
			Session("DB_Display_Level") = colDBDisplayList

			' Every value in the frame URLs is URL-encoded, so IDs or session values with reserved
			' characters cannot break the query string.
			image1.Attributes.Add("src", "ImageDisplayFrame.aspx?D_ID=" & Server.UrlEncode(strReturnPage) & "&R_ID=" & Server.UrlEncode(D_ID) & "&DSN=" & Server.UrlEncode(Session("DSN")) & "&UserName=" & Server.UrlEncode(Session("UserName")) & "&Site=" & Server.UrlEncode(Session("Site")))
      data1.Attributes.Add("src", "DataDisplayFrame.aspx?D_ID=" & Server.UrlEncode(strReturnPage) & "&R_ID=" & Server.UrlEncode(D_ID) & "&DSN=" & Server.UrlEncode(Session("DSN")) & "&UserName=" & Server.UrlEncode(Session("UserName")) & "&Site=" & Server.UrlEncode(Session("Site")) & "&ScreenType=UniversalDisplay")
		End If
    Exit Sub

PageError:
    Throw New Exception("DataImage.aspx Page_Load error:  " & Err.Number & " : " & Err.Description)

	End Sub

	Protected Sub btnReturn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReturn.Click
    ReturnToCaller()
  End Sub
  ''' <summary>
  ''' The search is cleared first, because the window is then closed by client script and no later
  ''' request comes from this page.
  ''' </summary>
  Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
    Dim strScript As String

    ClearSearch()
    strScript = "<script>window.top.close();</script>"
    Response.Write(strScript)
  End Sub

  ''' <summary>
  ''' With a logoff URL, the whole session is abandoned. Without one, only the search state is
  ''' removed and the session is kept.
  ''' </summary>
  Private Sub btnLogon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogon.Click
    Dim strLogoffURL As String

    ClearSearch()
    strLogoffURL = Session("LogoffURL")
    If (Len(strLogoffURL) > 0) Then
      Session.Remove("SessionsSearchData")
      Session.Remove("SessionState")
      Session.Abandon()
      Response.Redirect(strLogoffURL, True)
    Else
      Session.Remove("SessionsSearchData")
      Session.Remove("SessionState")
      Response.Redirect("Logon.aspx")
    End If
  End Sub

  Private Sub btnSessions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSessions.Click
    ClearSearch()
    Response.Redirect("Sessions.aspx", True)
  End Sub
	''' <summary>
	''' The IDs are read again from the query string, which postback keeps. If either is missing,
	''' the user is sent back instead of to Print.aspx.
	''' </summary>
	Protected Sub btnPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrint.Click
		Dim D_ID, R_ID As String

		R_ID = Request.QueryString("R_ID")
		If (Len(R_ID) > 0) Then
		Else
			ReturnToCaller()
			Exit Sub
		End If

		D_ID = Request.QueryString("D_ID")
		If (Len(D_ID) > 0) Then
		Else
			ReturnToCaller()
			Exit Sub
		End If

		Response.Redirect("Print.aspx?PrintReturnPage=DataImage&PrintType=WebRecordPrint&D_ID=" & Server.UrlEncode(D_ID) & "&R_ID=" & Server.UrlEncode(R_ID) & "&ReturnPageReturn=" & Server.UrlEncode(txtReturnPage.Value), True)
	End Sub

  ''' <summary>
  ''' txtReturnPage is posted back by the client, so it is used only when it passes IsLocalPage.
  ''' </summary>
  Private Sub ReturnToCaller()
    If (Len(txtReturnPage.Value) > 0) AndAlso IsLocalPage(txtReturnPage.Value) Then
      Response.Redirect(txtReturnPage.Value)
    Else
      Response.Redirect("Session.aspx", True)
    End If
  End Sub

  ''' <summary>
  ''' Accepts only relative URLs. Control characters and leading "//", "/\" or "\" are refused,
  ''' because a browser can read these as a link to another host.
  ''' </summary>
  Private Function IsLocalPage(ByVal strUrl As String) As Boolean
    Dim uriTarget As Uri = Nothing
    Dim strCheck As String

    If String.IsNullOrEmpty(strUrl) Then Return False
    For Each ch As Char In strUrl
      If Char.IsControl(ch) Then Return False
    Next
    strCheck = strUrl.Trim()
    If strCheck.StartsWith("//") OrElse strCheck.StartsWith("/\") OrElse strCheck.StartsWith("\") Then Return False
    Return Uri.TryCreate(strCheck, UriKind.Relative, uriTarget)
  End Function

  Private Sub ClearSearch()
    Dim objSearchSession As clsSearchSession
    Dim lngSearchID As Integer

    If Me.Session("SearchSessionState") IsNot Nothing Then
      '*** Get the search session object
      objSearchSession = CType(Me.Session("SearchSessionState"), clsSearchSession)

      ' SearchId is set to 0 after the delete, so a second call does not delete the same search
      ' again.
      If (objSearchSession.SearchId > 0) Then
        Dim objSearch As New PMSearchDB.clsPMSearchDB
        With objSearch
          .DSN = Me.Session("DSN")
          .DBUserName = Me.Session("DBUserName")
          .DBPassword = Me.Session("DBPassword")
          .Site = Me.Session("Site")
          .UserName = Me.Session("UserName")
        End With

        lngSearchID = objSearch.Delete(objSearchSession.SearchId)
        objSearchSession.SearchId = 0
        Me.Session.Remove("SearchID")
      End If
    End If
  End Sub
End Class
