Imports PMObjCollDB
Imports System.Xml
Imports PMFRDB
Imports System.Web.UI.WebControls

Partial Public Class LineupList
    Inherits clsBasePage


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim idx As Integer
        Dim HelpURL As String


        ' Every database call on this page needs Site and UserName from session. Without them, the
        ' user goes back to the start page.
        If Me.Session.IsNewSession Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If
        If Len(Me.Session.Item("Site")) <= 0 Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If
        If Len(Me.Session.Item("UserName")) <= 0 Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If
        ' Cleared on every request, so an error shows only on the request that set it.
        lblError.Text = String.Empty
        lblError.Visible = False
        If Not Page.IsPostBack Then
            HelpURL = System.Configuration.ConfigurationManager.AppSettings.Item("HelpURLLineupList")
            If Len(HelpURL) > 0 Then
                ' The setting is inserted into the script as it stands. It must be a valid
                ' JavaScript argument, such as a quoted string.
                btnHelpButton.Attributes.Add("onclick", "return fnHelpSystem(" & HelpURL & ");")
                btnHelpButton.Visible = True
                btnHelpButton.Enabled = True
            Else
                btnHelpButton.Visible = False
                btnHelpButton.Enabled = False
            End If

            ' Cleared on every first load, so the flag holds only while a lineup opened from this
            ' list is in use.
            Session.Remove("FindLineup")
            HEADTITLE.Text = CType(Session.Item("LineupFindCaption"), String)

            'clean up working variables
            If Session.Item("OC_ID") IsNot Nothing Then
                ' OC_ID is set by btnWitness_Click for the witness screen. It is dropped when the
                ' list is shown again.
                Me.Session.Remove("OC_ID")
            End If
            'get Lineups from the database 
            idx = LineupsRetrieve()
            'did we get any Lineups from the database
            If idx = 0 Then
                ' Restore the page and row saved by btnOK_Click or btnWitness_Click, so returning
                ' here lands on the same lineup. The page index must be set before BindXMLData
                ' binds the grid.
                If Me.Session.Item("FL_Page") IsNot Nothing Then
                    datagridLineupList.CurrentPageIndex = CType(Me.Session.Item("FL_Page"), Integer)
                Else
                    datagridLineupList.CurrentPageIndex = 0
                End If
                If Me.Session.Item("FL_Item") IsNot Nothing Then
                    datagridLineupList.SelectedIndex = CType(Me.Session.Item("FL_Item"), Integer)
                Else
                    datagridLineupList.SelectedIndex = 0
                End If
                ' Returns 1 when user rights are missing from session. The grid is then left
                ' unbound.
                idx = DisableButtons()
                If idx = 0 Then
                    BindXMLData()
                    'initialize the variables used for paging
                    'in the template
                    NavInit()
                End If
            End If
        End If
    End Sub
    Private Function DisableButtons() As Integer
        Dim idx As Integer = 1
        Dim UserRights As clsUserRights

        If Me.Session.Item("UserRights") IsNot Nothing Then
            UserRights = CType(Me.Session.Item("UserRights"), clsUserRights)
        Else
            SetErrorMessage("Unable to retrieve user rights.", True)
            Return idx
        End If
        ' The client-side confirm runs only when the user may delete. When it returns false, the
        ' postback is cancelled.
        If UserRights.LineupDelete Then
            btnDelete.Enabled = True
            btnDelete.Attributes.Add("onclick", "return fnConfirmDelete();")
        Else
            btnDelete.Enabled = False
        End If
        ' The witness button is always hidden here, so btnWitness_Click cannot be reached through
        ' it from this page.
        btnWitness.Enabled = False ' set this false so that the button will be disabled for a find
        btnWitness.Visible = False
        idx = 0
        Return idx
    End Function

    Private Function LineupsRetrieve() As Integer
        'purpose:  Get the list of lineups from the database
        'returns: 0 -- Lineups retrieved, -1 user error message, 1 system/programming error
        Dim idx As Integer = 1
        Dim FR As New PMFRDB.clsPMFRDB
        Dim UserSession As clsSession
        Dim Names() As String
        Dim Values() As String
        Dim Sizes() As String
        Dim MaxCount As Long
        Dim XMLString As String
        Dim XMLDoc As XmlDocument


        ' Any runtime error, including a missing "SessionState" item, is rethrown as an Exception
        ' with its number and description instead of showing in lblError.
        On Error GoTo ProcError
        'set database parameters for future reference
        With FR
            .DSN = Me.Session.Item("DSN")
            .DBUserName = Me.Session.Item("DBUserName")
            .DBPassword = Me.Session.Item("DBPassword")
            .Site = Me.Session.Item("Site")
            .UserName = Me.Session.Item("UserName")
        End With

        'Retrieve the list of Lineups
        UserSession = Me.Session.Item("SessionState")
        idx = FR.ObjectCollectionsRetrieve(UserSession.SS_ID, Names, Values, MaxCount)

        If idx <> 0 Then
            'there was a database error
            SetErrorMessage(FR.LastError.ToString, True)
            Return idx
        End If

        'test to see if any Lineups are in the database
        If MaxCount < 1 Then
            SetErrorMessage("No lineups found in this session. Please create a lineup using the ""Create Lineup"" link below a photo.", True)
            Return 1
        End If

        ' On failure, CreateXML returns its error text in XMLString.
        idx = CreateXML(Names, Values, Sizes, XMLDoc, XMLString)
        If idx <> 0 Then
            SetErrorMessage(XMLString, True)
            Return idx
        End If
        ' The list is cached in session so paging and rebinding do not query the database again.
        Me.Session.Add("Lineups", XMLDoc)

        'if we get here everything worked
        Return 0

        Exit Function
ProcError:
        Throw New Exception("Error retrieving Lineup List: " & Err.Number & " " & Err.Description)
    End Function
    Private Sub BindXMLData()
        Dim DS As DataSet
        Dim xmlRead As XmlNodeReader
        DS = New DataSet
        'convert the XMLDocument to a XMLDataSource
        xmlRead = New XmlNodeReader(CType(Session.Item("Lineups"), XmlNode))
        'this reads the XML document into the DataSet
        DS.ReadXml(xmlRead)
        'bind the results to the datagrid
        datagridLineupList.DataSource = DS
        datagridLineupList.DataBind()
        ' 20 pixels per row on the current page; for example, 10 rows give a height of 200 pixels.
        datagridLineupList.Height = New Web.UI.WebControls.Unit(datagridLineupList.Items.Count * 20)

    End Sub
    Private Sub NavInit()
        'purpose:  based on the the number of search, initialize buttons, page no and number of pages
        'parameters:  none
        'returns: nothing
        Dim idx As Integer
        Dim NumPages As String
        Dim ErrorMsg As String

        'initialize the buttons...
        'if there is only one page of Lineups, disable the buttons
        If datagridLineupList.PageCount <= 1 Then
            btnNext.Enabled = False
            btnPrev.Enabled = False
        Else
            'if we are on the first page, then disable the 'Prev' button
            If datagridLineupList.PageCount > 1 And datagridLineupList.CurrentPageIndex = 0 Then
                btnNext.Enabled = True
                btnPrev.Enabled = False
            Else
                'we are not on the first page but are we on the last page
                If datagridLineupList.PageCount > 1 And datagridLineupList.CurrentPageIndex = datagridLineupList.PageCount - 1 Then
                    btnNext.Enabled = False
                    btnPrev.Enabled = True
                Else
                    'we are not first or last so enable both buttons
                    btnNext.Enabled = True
                    btnPrev.Enabled = True
                End If
            End If
        End If

        idx = TranslateString(Me.Session.Item("DSN"), Me.Session.Item("DBUserName"), Me.Session.Item("DBPassword"), Me.Session.Item("Site"), Me.Session.Item("UserName"), Me.Session.Item("Language"), "of", NumPages, ErrorMsg)
        ' If translation fails, the page label keeps its old text.
        If idx <> 0 Then
            SetErrorMessage(ErrorMsg, True)
            Exit Sub
        End If

        ' CurrentPageIndex is zero-based, so index 1 of 3 pages shows "2 of 3" with the translated
        ' word.
        lblPageCount.Text = CType(datagridLineupList.CurrentPageIndex + 1, String) & " " & NumPages & " " & datagridLineupList.PageCount
    End Sub


    Private Sub datagridLineupList_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles datagridLineupList.ItemDataBound
        'purpose:  event fired for each row of the grid
        'parameters:  sender:  event sender
        '             e:  event arguments, see link below for properites
        'http://msdn.microsoft.com/library/default.asp?url=/library/en-us/cpref/html/frlrfsystemwebuiwebcontrolseventargsclasstopic.asp
        'returns: nothing
        Dim iCol, iCell As Integer
        Dim MyButton As LinkButton

        'is this row an item
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem Then
            'we need to add the clientside effects
            'need to add mouse over effect
            e.Item.Attributes.Add("onmouseover", "this.style.cursor='hand'")
            'need to add mouse click effect
            iCol = 0
            iCell = 0
            'get the hyperlink buttons from the grid
            MyButton = CType(e.Item.Cells(iCol).Controls(iCell), LinkButton)
            ' The whole row posts back as if its first-cell LinkButton were clicked. The first
            ' control of column 0 must therefore be a LinkButton or the cast fails for every row.
            e.Item.Attributes.Add("onclick", Page.ClientScript.GetPostBackClientHyperlink(MyButton, ""))
        End If
    End Sub
    Sub Arrow_Up(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'purpose:  called when the user clicks on the up arrow button
        'parameters: standard 
        'returns: nothing, calls nothing
        If datagridLineupList.SelectedIndex = 0 Then
            Exit Sub
        End If

        'This line will change which row is selected in the datagrid.
        datagridLineupList.SelectedIndex = datagridLineupList.SelectedIndex - 1
    End Sub
    Sub Arrow_Down(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'purpose:  called when the user clicks on the down arrow button
        'parameters: standard 
        'returns: nothing, calls nothing
        'This line will change which row is selected in the datagrid.
        If datagridLineupList.SelectedIndex = datagridLineupList.Items.Count - 1 Then
            Exit Sub
        End If
        datagridLineupList.SelectedIndex = datagridLineupList.SelectedIndex + 1
    End Sub
    Private Sub datagridLineupList_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles datagridLineupList.PageIndexChanged
        'purpose:  called when user switches the datagrid page through normal grid click interface
        'parameters:  standard
        'returns: nothing   
        datagridLineupList.CurrentPageIndex = e.NewPageIndex
        datagridLineupList.SelectedIndex = 0
        BindXMLData()
        NavInit()
    End Sub

    Sub PagerButtonClick(ByVal sender As Object, ByVal e As EventArgs)
        'purpose:  called when user switches the datagrid page through the pager buttons
        'parameters: standard
        'returns: nothing
        Dim arg As String 'identifies which button was pressed

        arg = sender.CommandArgument

        ' CommandArgument is "next", "prev", "last" or a zero-based page number as text. Any other
        ' text makes Convert.ToInt32 throw.
        Select Case arg
            'next'
            Case "next"
                If datagridLineupList.CurrentPageIndex < (datagridLineupList.PageCount - 1) Then
                    datagridLineupList.CurrentPageIndex += 1
                    ' A page change always selects the first row of the new page.
                    datagridLineupList.SelectedIndex = 0
                End If
            Case "prev"
                'prev'
                If datagridLineupList.CurrentPageIndex > 0 Then
                    datagridLineupList.CurrentPageIndex -= 1
                    datagridLineupList.SelectedIndex = 0
                End If
            Case "last"
                'last'
                datagridLineupList.CurrentPageIndex = datagridLineupList.PageCount - 1
                datagridLineupList.SelectedIndex = 0
            Case Else
                ' go to selected page
                datagridLineupList.CurrentPageIndex = System.Convert.ToInt32(arg)
                datagridLineupList.SelectedIndex = 0
        End Select
        BindXMLData()
        NavInit()
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        'purpose:  set up and then navigate to the lineup screen
        'parameters: standard
        'returns: nothing, calls the lineup screen
        Dim ErrorMsg As String
        Dim idx As Integer
        Dim ReviewPanelInfo As clsLineupPanelInfo
        Dim LineupPanelInfo As clsLineupPanelInfo
        Dim Rows As String
        Dim Cols As String
        Dim SearchID As Integer

        LineupPanelInfo = New clsLineupPanelInfo
        LineupPanelInfo.CurrentPage = 1
        LineupPanelInfo.SearchType = "Find Lineup"
        LineupPanelInfo.TableDef = New clsImageTableDef
        LineupPanelInfo.ImageCollection = New Collection
        LineupPanelInfo.SaveNeeded = False

        'get the Database Descriptor ID
        If (datagridLineupList.SelectedItem.Cells(13).Text.ToString <> String.Empty) And (datagridLineupList.SelectedItem.Cells(13).Text.ToString <> "&nbsp;") Then
            Me.Session.Add("D_ID", datagridLineupList.SelectedItem.Cells(13).Text.ToString)
        End If

        'Was there a probe used?
        If (datagridLineupList.SelectedItem.Cells(15).Text.ToString <> String.Empty) And (datagridLineupList.SelectedItem.Cells(15).Text.ToString <> "&nbsp;") Then
            idx = DisplayProbe(datagridLineupList.SelectedItem.Cells(15).Text.ToString, ErrorMsg)
            If idx <> 0 Then
                'Our procedure will handle the error
                SetErrorMessage(ErrorMsg, True)
                Exit Sub
            End If
        End If
        'is this a review result
        If datagridLineupList.SelectedItem.Cells(14).Text.ToString = "1" Then
            ReviewPanelInfo = New clsLineupPanelInfo
            ReviewPanelInfo.CurrentPage = 1
            ReviewPanelInfo.TableDef = New clsImageTableDef
            ReviewPanelInfo.TableDef.Panel = "Review"
            ReviewPanelInfo.OC_ID = datagridLineupList.SelectedItem.Cells(1).Text.ToString
            ReviewPanelInfo.Identifier = datagridLineupList.SelectedItem.Cells(2).Text.ToString
            ReviewPanelInfo.Description = datagridLineupList.SelectedItem.Cells(3).Text.ToString
            idx = Retrieve_Review_Images(Me.Session.Item("DSN"), Me.Session.Item("DBUserName"), Me.Session.Item("DBPassword"), Me.Session.Item("Site"), Me.Session.Item("UserName"), 0, ReviewPanelInfo, ErrorMsg)
            If idx <> 0 Then
                'our called procedures handle any errors
                SetErrorMessage(ErrorMsg, True)
                Exit Sub
            End If
            Me.Session.Add("ReviewPanelInfo", ReviewPanelInfo)
        Else

            'Is this a lineup below saved search?
            If datagridLineupList.SelectedItem.Cells(9).Text.ToString = "0" Then
                'no, this is a new lineup
                'fill out the panel record
                LineupPanelInfo.OC_ID = datagridLineupList.SelectedItem.Cells(1).Text.ToString
                LineupPanelInfo.Identifier = Server.HtmlDecode(datagridLineupList.SelectedItem.Cells(2).Text).Trim()
                LineupPanelInfo.Description = Server.HtmlDecode(datagridLineupList.SelectedItem.Cells(3).Text).Trim()
                LineupPanelInfo.Narrative = Server.HtmlDecode(datagridLineupList.SelectedItem.Cells(4).Text).Trim()
                LineupPanelInfo.TableDef.Panel = "Lineup"
                Rows = datagridLineupList.SelectedItem.Cells(5).Text.ToString
                Cols = datagridLineupList.SelectedItem.Cells(6).Text.ToString
                ' A non-numeric size falls back to a 2 by 3 grid.
                If IsNumeric(Rows) Then
                    LineupPanelInfo.TableDef.Rows = CInt(Rows)
                Else
                    LineupPanelInfo.TableDef.Rows = 2
                End If
                If IsNumeric(Cols) Then
                    LineupPanelInfo.TableDef.Cols = CInt(Cols)
                Else
                    LineupPanelInfo.TableDef.Cols = 3
                End If

                'get all the images
                idx = Retrieve_Lineup_Images(Me.Session.Item("DSN"), Me.Session.Item("DBUserName"), Me.Session.Item("DBPassword"), Me.Session.Item("Site"), Me.Session.Item("UserName"), LineupPanelInfo, ErrorMsg)
                If idx <> 0 Then
                    'our called procedures handle any errors
                    SetErrorMessage(ErrorMsg, True)
                    Exit Sub
                End If
            Else
                'this is a lineup below a search result
                ReviewPanelInfo = New clsLineupPanelInfo
                ReviewPanelInfo.CurrentPage = 1
                ReviewPanelInfo.TableDef = New clsImageTableDef
                ReviewPanelInfo.TableDef.Panel = "Review"
                ReviewPanelInfo.OC_ID = datagridLineupList.SelectedItem.Cells(1).Text.ToString
                ReviewPanelInfo.Identifier = datagridLineupList.SelectedItem.Cells(2).Text.ToString
                ReviewPanelInfo.Description = datagridLineupList.SelectedItem.Cells(3).Text.ToString
                ' Retrieve_Search_Images reads Session "D_ID", so the D_ID from cell 13 must be
                ' stored before this call.
                idx = Retrieve_Search_Images(Me.Session.Item("DSN"), Me.Session.Item("DBUserName"), Me.Session.Item("DBPassword"), Me.Session.Item("Site"), Me.Session.Item("UserName"), Me.Session.Item("SI_ID"), ReviewPanelInfo.OC_ID, Me.Session.Item("D_ID"), datagridLineupList.SelectedItem.Cells(10).Text.ToString, datagridLineupList.SelectedItem.Cells(11).Text.ToString, datagridLineupList.SelectedItem.Cells(12).Text.ToString, ReviewPanelInfo, SearchID, ErrorMsg)
                If idx <> 0 Then
                    'our called procedures handle any errors
                    SetErrorMessage(ErrorMsg, True)
                    Exit Sub
                End If
                Me.Session.Add("SearchID", SearchID)
                Me.Session.Add("ReviewPanelInfo", ReviewPanelInfo)
            End If
        End If
        ' Stored on every path, including the review and search branches where it only holds
        ' defaults.
        Me.Session.Add("LineupPanelInfo", LineupPanelInfo)

        'save parameters needed to return to list screen
        Me.Session.Add("FL_Page", datagridLineupList.CurrentPageIndex)
        Me.Session.Add("FL_Item", datagridLineupList.SelectedIndex)
        Me.Session.Add("FindLineup", True) ' flag so I don't redirect to the search screen
        ' Cell 7 gives the Mode. Without it, Mode 0 opens with the caption from NewLineupCaption,
        ' unless that caption is empty or "New Lineup".
        If (datagridLineupList.SelectedItem.Cells(7).Text.ToString <> String.Empty) And (datagridLineupList.SelectedItem.Cells(7).Text.ToString <> "&nbsp;") Then
            Response.Redirect("Lineup.aspx?Mode=" & datagridLineupList.SelectedItem.Cells(7).Text.ToString, True)
        Else
            If CBool(Me.Session.Item("NewLineupCaption") <> "New Lineup" And Len(Me.Session.Item("NewLineupCaption")) > 0) Then
                Me.Session.Item("DefaultCaption") = Me.Session.Item("NewLineupCaption")
            Else
                Me.Session.Item("DefaultCaption") = ""
            End If
            Response.Redirect("Lineup.aspx?Mode=0", True)
        End If
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        'purpose:  called when the user clicks the close button
        'parameters: standard
        'returns: nothing, calls the session screen

        Session.Remove("OC_ID")
        Session.Remove("FL_Page")
        Session.Remove("FL_Item")
        Session.Remove("FindLineup")
        Response.Redirect("Session.aspx", True)
    End Sub

    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        'purpose:  called when the user clicks the delete button
        'parameters: standard
        'returns: nothing   
        Dim idx As Integer
        Dim LN As PMObjCollDB.clsPMObjCollDB
        Dim OC_ID As String

        LN = New PMObjCollDB.clsPMObjCollDB
        LN.DSN = Me.Session.Item("DSN")
        LN.DBUserName = Me.Session.Item("DBUserName")
        LN.DBPassword = Me.Session.Item("DBPassword")
        LN.Site = Me.Session.Item("Site")
        LN.UserName = Me.Session.Item("UserName")
        LN.Password = Me.Session.Item("Password")
        OC_ID = datagridLineupList.SelectedItem.Cells(1).Text
        ' Without an OC_ID there is nothing to delete.
        If OC_ID = String.Empty Then
            SetErrorMessage("Unable to delete lineup.  No OC_ID found.", False)
            Exit Sub
        End If
        idx = LN.DeleteCollEX(OC_ID)
        If idx <> 0 Then
            SetErrorMessage("Unable to delete lineup:  " & StripODBCPrefix(LN.LastError.ToString), False)
        Else
            ' The list is reloaded from the database and replaces the cached "Lineups" document.
            ' When no lineup remains, this returns 1, shows its own message and the grid is not
            ' rebound.
            idx = LineupsRetrieve()
            If idx <> 0 Then
                Exit Sub
            Else
                ' If the deleted row was the only one on a page after the first, step back one
                ' page. For example, with 10 rows per page and 11 lineups, deleting the 11th
                ' leaves page index 1 empty and past PageCount.
                If datagridLineupList.Items.Count <= 1 And datagridLineupList.CurrentPageIndex > 0 Then
                    datagridLineupList.CurrentPageIndex -= 1
                End If
                BindXMLData()
                If datagridLineupList.SelectedIndex >= datagridLineupList.Items.Count Then
                    datagridLineupList.SelectedIndex = datagridLineupList.Items.Count - 1
                End If
                NavInit()
            End If
        End If
    End Sub

    Private Sub btnWitness_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnWitness.Click
        'purpose:  called when the user clicks the validate witness list button
        'parameters: standard
        'returns: nothing   
        If (Me.Session.Item("WitnessSavedSearchOnly") = "true") AndAlso (datagridLineupList.SelectedItem.Cells(9).Text.ToString <> "1") Then
            SetErrorMessage("Only saved searches may be used.", False)
        Else
            'save the results row, page and scroll index
            Me.Session.Add("OC_ID", datagridLineupList.SelectedItem.Cells(1).Text.ToString)
            Me.Session.Add("FL_Page", datagridLineupList.CurrentPageIndex)
            Me.Session.Add("FL_Item", datagridLineupList.SelectedIndex)
            ' False sends the witness screen back to this list when it is done.
            Me.Session.Add("ReturntoLineup", False) 'flag to return to find lineup once the witness processing is done
            Response.Redirect("UniversalWitnessList.aspx", True)
        End If
    End Sub
    Private Function DisplayProbe(ByRef O_ID As String, ByRef ErrorMsg As String) As Integer
        'purpose:  loads the probe image into the image area of the search screen
        'parameters: 
        ' O_ID:  one of the Object IDs of the probe
        ' ErrorMsg:  any error messages to be  displayed by the calling procedures
        'returns: 0 -- probe displayed, -1 user error message, 1 system/programming error   
        Dim idx As Integer = 1
        Dim FilePath As String
        Dim guid As System.Guid

        ' A new GUID name per call keeps probe files from different requests from overwriting each
        ' other.
        guid = System.Guid.NewGuid
        FilePath = Server.MapPath("images/" & guid.ToString & ".jpg")
        idx = SaveProbe(Me.Session.Item("DSN"), Me.Session.Item("DBUserName"), Me.Session.Item("DBPassword"), Me.Session.Item("Site"), Me.Session.Item("UserName"), FilePath, O_ID, ErrorMsg)
        If idx = 0 Then
            Me.Session.Item("FaceLoaded") = True
            Me.Session.Item("ShowFace") = True
            Me.Session.Item("ShowProbe") = True
            ' The file is saved under its physical path, but the session keeps the relative path
            ' for the browser.
            Me.Session.Item("FacePath") = "images/" & guid.ToString & ".jpg"
            Return 0
        End If
        ' Only 0 or 1 is returned. ErrorMsg is filled in by SaveProbe.
        Return 1
    End Function

End Class
