' Lets a signed-in user view and change the display and search preferences for the review and
' lineup image panels, then returns to Lineup.aspx. On first load, Page_Load fills the action,
' category and language lists from database helper classes and then selects the entries that match
' the User_Preferences object in session, so the lists must be filled before Set_User_Preferences
' runs. Session also carries the connection settings, the user's rights, the search mode and the
' two panel-info objects that the page reads and updates. Clicking OK runs Update_UserPreferences,
' which validates the grid sizes, writes the choices into the session objects, optionally persists
' them through Save_User_Preferences, and redirects with the search mode ID. Helper functions
' return 0 on success and 1 after reporting an error, and unexpected runtime errors are rethrown
' as exceptions.
Imports System.Web.UI

Public Class Options
    Inherits clsBasePage

    ''' <summary>
    ''' The radio button lists below are read and set by item position, so the order of their items
    ''' in the markup carries meaning here.
    ''' </summary>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents StyleSheet As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents frmOptions As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents lblOptionsHeader As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lstOptionCategories As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents lblReviewLeftClick As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lstReviewLeftClick As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblReviewRight As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lstReviewRightClick As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblReviewRows As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtReviewRows As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblReviewCols As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtReviewCols As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblLineupLeftClick As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lstLineupLeftClick As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblLineupRightClick As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lstLineupRightClick As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblLineupRows As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtLineupRows As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblLineupCols As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtLineupCols As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblPreventDuplicates As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Item 0 means CheckLink 1 and item 1 means CheckLink 0; item 1 is removed on load when the
    ''' search mode has LineupAllowDups 0.
    ''' </summary>
    Protected WithEvents rdoPreventDups As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents lblIndexServer As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Item 0 maps to SearchType 0 and item 1 to SearchType 1000; item 1 is removed on load when
    ''' the user's rights disallow the choice.
    ''' </summary>
    Protected WithEvents rdoIndexServer As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents lblCategory As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lstCategories As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblView As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Item 0 maps to ImageType 1 and item 1 to ImageType 0, the reverse of the index order.
    ''' </summary>
    Protected WithEvents rdoImageView As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents lblLanguage As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lstLanguage As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblError As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' When checked, OK also persists the preferences to the database; otherwise they are only
    ''' written into the session objects.
    ''' </summary>
    Protected WithEvents chkSave As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents btnOk As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnClose As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnHelpButton As Global.System.Web.UI.WebControls.ImageButton

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A new session cannot hold the site, user and connection values the rest of the page
        ' reads, so the user is sent back to the start page.
        If Me.Session.IsNewSession = True Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If

        ' Len of a missing session value is 0, so this catches both absent and empty entries; Site
        ' and UserName must both be set.
        If Len(Me.Session("Site")) <= 0 Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If
        If Len(Me.Session("UserName")) <= 0 Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If

        ' Lists and selections are built only on the first request; on postback the controls keep
        ' their state, so btnOk_Click reads the user's edits rather than freshly loaded values.
        If Not Me.Page.IsPostBack Then
            Dim lRetCode As Integer

            Dim sHelpURL As String = System.Configuration.ConfigurationManager.AppSettings("HelpURLOptions")
            ' The setting's text is placed verbatim inside the fnHelpSystem call, so it must
            ' already be a valid script argument, such as a quoted string; with no setting the
            ' button is hidden and disabled.
            If Len(sHelpURL) > 0 Then
                btnHelpButton.Attributes.Add("onclick", "return fnHelpSystem(" & sHelpURL & ");")
                btnHelpButton.Visible = True
                btnHelpButton.Enabled = True
            Else
                btnHelpButton.Visible = False
                btnHelpButton.Enabled = False
            End If

            ' Each step below stops the load on a nonzero result, leaving later lists unfilled;
            ' the error has already been reported through SetErrorMessage.
            lRetCode = Retrieve_Actions("ReviewWindow", lstReviewLeftClick, lstReviewRightClick)
            If lRetCode <> 0 Then Exit Sub

            lRetCode = Retrieve_Actions("LineupWindow", lstLineupLeftClick, lstLineupRightClick)
            If lRetCode <> 0 Then Exit Sub

            lRetCode = Retrieve_ImageCategories()
            If lRetCode <> 0 Then Exit Sub

            ' Must run after the action and category lists are filled, because it selects saved
            ' values by searching those lists' items.
            lRetCode = Set_User_Preferences()
            If lRetCode <> 0 Then Exit Sub

            ' The language list comes last and takes its selection from Session("Language") rather
            ' than from User_Preferences.
            lRetCode = FillLanguageCodes()
            If lRetCode <> 0 Then Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Fills a left-click and a right-click drop-down for the named window. The helper returns
    ''' column names in sCode and every row's values flattened into sDescript; this function finds
    ''' each column's position by name, then walks the rows at a fixed stride. Returns 0 on success
    ''' or ERROR_RET after a reported database error.
    ''' </summary>
    Private Function Retrieve_Actions(ByVal sWindow As String, ByRef oListLeft As WebControls.DropDownList, ByRef oListRight As WebControls.DropDownList) As Integer

        Dim lRetCode As Integer
        Dim sCode() As String
        Dim sDescript() As String
        Dim l_code_index, l_desc_index, l_left_index, l_right_index, l_menu_index As Integer
        ' An action is offered in a list when its Left or Right value equals this constant; the
        ' string value is converted for the comparison.
        Const SECURITY_MENU = 1
        Dim lNumRows, lRowIndex As Long
        Dim sIndex As Integer
        Const ERROR_RET As Integer = 1

        ' Runtime errors jump to ErrorHandler, which rethrows them with Err's number and
        ' description, so such failures surface as exceptions rather than a return code.
        On Error GoTo ErrorHandler

        'Get the rights
        Dim oPMSelectActDB As New PMSelectActDB.clsPMSelectActDB
        oPMSelectActDB.DSN = Session("DSN")
        oPMSelectActDB.DBUserName = Session("DBUserName")
        oPMSelectActDB.DBPassword = Session("DBPassword")
        oPMSelectActDB.Site = Session("Site")

        lRetCode = oPMSelectActDB.RetrieveByWindow(sWindow, sCode, sDescript, lNumRows)


        If lRetCode <> 0 Then
            Call SetErrorMessage(oPMSelectActDB.LastError.ToString, True)
            oPMSelectActDB = Nothing
            Return ERROR_RET
        End If

        'Set the array indexes
        For lRowIndex = 0 To UBound(sCode)
            Select Case sCode(lRowIndex)
                Case "Code"
                    l_code_index = lRowIndex
                Case "Description"
                    l_desc_index = lRowIndex
                Case "Left"
                    l_left_index = lRowIndex
                Case "Right"
                    l_right_index = lRowIndex
                Case "Menu"
                    l_menu_index = lRowIndex
            End Select
        Next lRowIndex

        'Clear the drop downs
        oListLeft.Items.Clear()
        oListRight.Items.Clear()


        'Set the drop lists
        sIndex = 0
        For lRowIndex = 0 To lNumRows - 1
            If sDescript(sIndex + l_left_index) = SECURITY_MENU Then _
                oListLeft.Items.Add(New WebControls.ListItem(sDescript(sIndex + l_desc_index), sDescript(sIndex + l_code_index)))

            If sDescript(sIndex + l_right_index) = SECURITY_MENU Then _
                oListRight.Items.Add(New WebControls.ListItem(sDescript(sIndex + l_desc_index), sDescript(sIndex + l_code_index)))
            sIndex = sIndex + UBound(sCode)
        Next lRowIndex

        oPMSelectActDB = Nothing
        Return (0)
ErrorHandler:
        Throw New Exception("Error retrieving actions:  " & Err.Number & " " & Err.Description)
    End Function
    ''' <summary>
    ''' Fills lstCategories with the site's enabled image categories, showing each description and
    ''' keeping the code as the item value. Uses the same flattened name and value arrays as
    ''' Retrieve_Actions, but first checks that at least one row came back and that each required
    ''' column exists, reporting and returning ERROR_RET otherwise.
    ''' </summary>
    Private Function Retrieve_ImageCategories() As Integer

        Dim lRetCode As Integer
        Dim sCode() As String
        Dim sDescript() As String
        Dim l_cid_index, l_descript_index, l_code_index, l_disabled_index As Integer
        Dim lItemIndex, lNumRows, lRowIndex As Long
        Dim sCatDescription As String
        Const ERROR_RET As Integer = 1

        On Error GoTo ErrorHandler

        Dim oPMObjectCtgyDB As New PMObjectCtgyDB.clsPMObjectCtgyDB

        ' Initialize the ObjectCtgyDB class
        oPMObjectCtgyDB.DSN = Session("DSN")
        oPMObjectCtgyDB.DBUserName = Session("DBUserName")
        oPMObjectCtgyDB.DBPassword = Session("DBPassword")

        ' Site is passed as an argument here instead of being set on the helper object.
        lRetCode = oPMObjectCtgyDB.RetrieveAll(Session("Site"), sCode, sDescript, lNumRows)
        If lRetCode <> 0 Then
            Call SetErrorMessage(oPMObjectCtgyDB.LastError.ToString, True)
            Return ERROR_RET
        End If

        If lNumRows <= 0 Then
            Call SetErrorMessage("Not able to find object category code.", False)
            Return ERROR_RET
        End If

        'Set the array indexes
        l_cid_index = -1
        l_descript_index = -1
        l_code_index = -1
        l_disabled_index = -1

        For lRowIndex = 0 To UBound(sCode)
            Select Case sCode(lRowIndex)
                Case "C_ID"
                    l_cid_index = lRowIndex
                Case "Description"
                    l_descript_index = lRowIndex
                Case "Code"
                    l_code_index = lRowIndex
                Case "Disabled"
                    l_disabled_index = lRowIndex
            End Select
        Next lRowIndex

        If l_cid_index = -1 Then
            Call SetErrorMessage("Column not found in result set", True, "C_ID")
            Return ERROR_RET
        End If
        If l_descript_index = -1 Then
            Call SetErrorMessage("Column not found in result set", True, "Code Description")
            Return ERROR_RET
        End If
        If l_code_index = -1 Then
            Call SetErrorMessage("Column not found in result set", True, "Code")
            Return ERROR_RET
        End If
        If l_disabled_index = -1 Then
            Call SetErrorMessage("Column not found in result set", True, "Code Disabled")
            Return ERROR_RET
        End If

        'Clear the drop downs
        lstCategories.Items.Clear()


        'Set the drop list
        lItemIndex = 0
        For lRowIndex = 0 To lNumRows - 1

            'print the columns that are not disabled
            If sDescript(lItemIndex + l_disabled_index) <> 1 Then
                sCatDescription = sDescript(lItemIndex + l_descript_index)
                ' A blank or whitespace-only description falls back to the code, so no item shows
                ' empty text.
                If Len(Trim(sCatDescription)) <= 0 Then
                    sCatDescription = sDescript(lItemIndex + l_code_index)
                End If
                lstCategories.Items.Add(New WebControls.ListItem(sCatDescription, sDescript(lItemIndex + l_code_index)))
            End If

            lItemIndex += UBound(sCode)
        Next lRowIndex

        ' Selects the first category as the default; Set_User_Preferences may replace it with the
        ' saved category.
        lstCategories.SelectedIndex = 0
        Return (0)
ErrorHandler:
        Throw New Exception("Error retrieving image category list:  " & Err.Number & " " & Err.Description)
    End Function
    ''' <summary>
    ''' Sets the controls from the session's User_Preferences object, then narrows or overrides them
    ''' by the user's rights, the search mode and the lineup panel info. With no preferences object
    ''' in session the controls keep their defaults. lRetCode is never assigned, so a completed run
    ''' returns 0.
    ''' </summary>
    Private Function Set_User_Preferences() As Integer
        Dim lRetCode As Integer
        Dim lRowIndex As Long
        Dim lpi As clsLineupPanelInfo
        Dim oUserPref As clsUserPref
        Dim oUserRights As clsUserRights
        Dim litem As WebControls.ListItem
        Dim oSearchMode As clsSearchMode
        Dim litem2 As WebControls.ListItem

        On Error GoTo ErrorHandler

        ' The lineup panel info matters only when its OC_ID is nonblank, at the end of this
        ' function.
        If Me.Session("LineupPanelInfo") IsNot Nothing Then
            lpi = CType(Me.Session("LineupPanelInfo"), clsLineupPanelInfo)
        Else
            lpi = Nothing
        End If

        'set the User Preferences label
        If Len(Me.Session("DefaultCaption")) > 0 And Me.Session("Language") = "English" Then

            For lRowIndex = 0 To lstOptionCategories.Items.Count - 1
                If lstOptionCategories.Items(lRowIndex).Value = "Lineup" Then _
                    lstOptionCategories.Items(lRowIndex).Text = Me.Session("DefaultCaption") & " " & "Settings"

            Next lRowIndex
        End If
        If Me.Session("User_Preferences") IsNot Nothing Then
            oUserPref = Me.Session("User_Preferences")

            ' Each saved action is matched by item value; if no item matches, the list keeps its
            ' current selection.
            For lRowIndex = 0 To lstReviewLeftClick.Items.Count - 1
                If lstReviewLeftClick.Items(lRowIndex).Value = oUserPref.Review_Left_Click Then
                    lstReviewLeftClick.SelectedIndex = lRowIndex
                    Exit For
                End If
            Next lRowIndex

            For lRowIndex = 0 To lstReviewRightClick.Items.Count - 1
                If lstReviewRightClick.Items(lRowIndex).Value = oUserPref.Review_Right_Click Then
                    lstReviewRightClick.SelectedIndex = lRowIndex
                    Exit For
                End If
            Next lRowIndex

            For lRowIndex = 0 To lstLineupLeftClick.Items.Count - 1
                If lstLineupLeftClick.Items(lRowIndex).Value = oUserPref.Lineup_Left_Click Then
                    lstLineupLeftClick.SelectedIndex = lRowIndex
                    Exit For
                End If
            Next lRowIndex

            For lRowIndex = 0 To lstLineupRightClick.Items.Count - 1
                If lstLineupRightClick.Items(lRowIndex).Value = oUserPref.Lineup_Right_Click Then
                    lstLineupRightClick.SelectedIndex = lRowIndex
                    Exit For
                End If
            Next lRowIndex

            ' Sizes are shown as text; Update_UserPreferences validates them when OK is clicked.
            txtReviewRows.Text = oUserPref.Review_Rows
            txtReviewCols.Text = oUserPref.Review_Cols

            txtLineupRows.Text = oUserPref.Lineup_Rows
            txtLineupCols.Text = oUserPref.Lineup_Cols

            'Index Server or Custom Search
            If oUserPref.SearchType = 0 Then
                rdoIndexServer.Items(0).Selected = True
            Else
                rdoIndexServer.Items(1).Selected = True
            End If

            For lRowIndex = 0 To lstCategories.Items.Count - 1
                If lstCategories.Items(lRowIndex).Value = oUserPref.ImgCategory Then
                    lstCategories.SelectedIndex = lRowIndex
                    Exit For
                End If
            Next lRowIndex

            ' CheckLink 0 selects item 1; any other value selects item 0.
            If oUserPref.CheckLink = 0 Then
                rdoPreventDups.Items(1).Selected = True
            Else
                rdoPreventDups.Items(0).Selected = True
            End If

            If oUserPref.ImageType = 0 Then
                rdoImageView.Items(1).Selected = True
            Else
                rdoImageView.Items(0).Selected = True
            End If

            ' Options are removed after the selections above, so if the removed item 1 was
            ' selected the list is left with nothing selected; Update_UserPreferences then skips
            ' writing that setting under the same condition.
            If Me.Session("UserRights") IsNot Nothing Then
                oUserRights = CType(Me.Session("UserRights"), clsUserRights)
                If oUserRights.IndexServerChoice = False Then
                    litem = rdoIndexServer.Items(1)
                    rdoIndexServer.Items.Remove(litem)
                End If
            End If

            If Me.Session("SearchMode") IsNot Nothing Then
                oSearchMode = CType(Me.Session("SearchMode"), clsSearchMode)
                If oSearchMode.LineupAllowDups = 0 Then
                    litem2 = rdoPreventDups.Items(1)
                    rdoPreventDups.Items.Remove(litem2)
                End If
                ' A search mode with LineupSize 1 fixes the lineup grid to the mode's rows and
                ' columns and locks the text boxes so they cannot be edited.
                If oSearchMode.LineupSize = 1 Then
                    txtLineupRows.Text = oSearchMode.LineupRows
                    txtLineupCols.Text = oSearchMode.LineupCols
                    txtLineupRows.Enabled = False
                    txtLineupCols.Enabled = False
                End If
            End If

            'The lineup form passes in a lineup id when it was launched from a CDB level
            'lineup room. The settings should remain enabled. 
            If Not lpi Is Nothing AndAlso lpi.OC_ID <> "" Then
                txtLineupRows.Text = lpi.TableDef.Rows
                txtLineupCols.Text = lpi.TableDef.Cols
            End If
        End If
        Return lRetCode
ErrorHandler:
        Throw New Exception("Error retrieving user preferences:  " & Err.Number & " " & Err.Description)
    End Function

    ''' <summary>
    ''' Validates the inputs and copies them into the User_Preferences, review panel and lineup
    ''' panel objects in session, returning 1 after reporting the first problem and 0 on success.
    ''' Both panel-info objects must already be in session. All checks run before any assignment, so
    ''' a rejected submission changes nothing.
    ''' </summary>
    Private Function Update_UserPreferences() As Integer

        Dim iRowBefore, iColBefore, iIndexBefore, iReturn As Integer
        Dim oLineupPanelInfo, oReviewPanelInfo As clsLineupPanelInfo
        Dim oUserPref As clsUserPref
        Const ERROR_MSG = "The total number of images needs to be less than 100."

        On Error GoTo ErrorHandler

        'Get the search results
        If Me.Session("ReviewPanelInfo") IsNot Nothing Then
            oReviewPanelInfo = CType(Me.Session("ReviewPanelInfo"), clsLineupPanelInfo)
        Else
            Call SetErrorMessage("Unable to retrieve review panel information.", True)
            Return (1)
        End If

        If Me.Session("LineupPanelInfo") IsNot Nothing Then
            oLineupPanelInfo = CType(Me.Session("LineupPanelInfo"), clsLineupPanelInfo)
        Else
            Call SetErrorMessage("Unable to retrieve lineup panel information.", True)
            Return (1)
        End If

        ' Each size must be numeric, at least 1, and give a rows-times-columns product of at most
        ' 100: 10 by 10 passes, 10 by 11 is rejected. Fractional values pass IsNumeric and are
        ' rounded by CInt below.
        If Not IsNumeric(txtReviewRows.Text) Then
            Call SetErrorMessage("Review rows must be numeric.", False)
            Return (1)
        ElseIf Not IsNumeric(txtReviewCols.Text) Then
            Call SetErrorMessage("Review columns must be numeric.", False)
            Return (1)
        ElseIf Not IsNumeric(txtLineupRows.Text) Then
            Call SetErrorMessage("Lineup rows must be numeric.", False)
            Return (1)
        ElseIf Not IsNumeric(txtLineupCols.Text) Then
            Call SetErrorMessage("Lineup columns must be numeric.", False)
            Return (1)
        ElseIf CDbl(txtReviewCols.Text) < 1 Or CDbl(txtReviewRows.Text) < 1 Or CDbl(txtReviewCols.Text) * CDbl(txtReviewRows.Text) > 100 Then
            Call SetErrorMessage(ERROR_MSG, False, "Review Panel")
            Return (1)
        ElseIf CDbl(txtLineupCols.Text) < 1 Or CDbl(txtLineupRows.Text) < 1 Or CDbl(txtLineupCols.Text) * CDbl(txtLineupRows.Text) > 100 Then
            Call SetErrorMessage(ERROR_MSG, False, "Lineup Panel")
            Return (1)
        End If

        'Get the current information
        oUserPref = CType(Me.Session("User_Preferences"), clsUserPref)

        oUserPref.Review_Left_Click = lstReviewLeftClick.SelectedValue
        oUserPref.Review_Right_Click = lstReviewRightClick.SelectedValue
        ' The old sizes are kept so the review panel's current page can be recomputed below.
        iRowBefore = oUserPref.Review_Rows
        oUserPref.Review_Rows = CInt(Me.txtReviewRows.Text)
        iColBefore = oUserPref.Review_Cols
        oUserPref.Review_Cols = CInt(Me.txtReviewCols.Text)

        oReviewPanelInfo.TableDef.Rows = oUserPref.Review_Rows
        oReviewPanelInfo.TableDef.Cols = oUserPref.Review_Cols


        ' Only search-driven review panels are paged, so only their page is moved to keep the same
        ' first image in view.
        If oReviewPanelInfo.SearchType = "CustomSearch" Or oReviewPanelInfo.SearchType = "IndexServer" Then
            Dim iMaxImagesBefore As Integer
            Dim iNewPage As Long
            Dim iPageOfFirstImage As Long
            Dim iMaxImagesAfter As Integer

            iMaxImagesBefore = iRowBefore * iColBefore


            ' The checks above keep the row and column counts at 1 or more, so the division below
            ' has a nonzero divisor.
            iMaxImagesAfter = oUserPref.Review_Rows * oUserPref.Review_Cols

            ' Worked example: on page 3 of a 4 by 5 grid (20 per page) the first visible image is
            ' 3*20-20+1 = 41; with a new 5 by 5 grid, 41/25 truncates to 1 and 41 mod 25 = 16, so
            ' the page becomes 2, which holds images 26 to 50.
            If oReviewPanelInfo.CurrentPage > 1 Then
                iPageOfFirstImage = oReviewPanelInfo.CurrentPage * iMaxImagesBefore - iMaxImagesBefore + 1
                iNewPage = Fix(iPageOfFirstImage / iMaxImagesAfter)
                ' An exact multiple stays on the truncated quotient, so image 6 with 3 per page
                ' lands on page 2; the zero check keeps the page at least 1.
                If iPageOfFirstImage Mod iMaxImagesAfter > 0 Then
                    iNewPage = iNewPage + 1
                ElseIf iNewPage = 0 Then
                    iNewPage = 1
                End If
                oReviewPanelInfo.CurrentPage = iNewPage
            End If


        End If

        oUserPref.Lineup_Left_Click = lstLineupLeftClick.SelectedValue
        oUserPref.Lineup_Right_Click = lstLineupRightClick.SelectedValue
        oUserPref.Lineup_Rows = CInt(Me.txtLineupRows.Text)
        oUserPref.Lineup_Cols = CInt(Me.txtLineupCols.Text)

        oLineupPanelInfo.TableDef.Rows = oUserPref.Lineup_Rows
        oLineupPanelInfo.TableDef.Cols = oUserPref.Lineup_Cols

        ' SearchType is written only when the user may choose it or no rights object is in
        ' session; otherwise the saved value is kept.
        If Me.Session("UserRights") IsNot Nothing Then
            Dim oUserRights As clsUserRights
            oUserRights = CType(Me.Session("UserRights"), clsUserRights)
            If oUserRights.IndexServerChoice = True Then
                If rdoIndexServer.Items(0).Selected = True Then
                    oUserPref.SearchType = 0
                Else
                    oUserPref.SearchType = 1000
                End If
            End If
        Else
            If rdoIndexServer.Items(0).Selected = True Then
                oUserPref.SearchType = 0
            Else
                oUserPref.SearchType = 1000
            End If
        End If

        oUserPref.ImgCategory = lstCategories.SelectedValue

        ' CheckLink likewise follows the radio list only when the search mode allows duplicates or
        ' no mode is in session.
        If Me.Session("SearchMode") IsNot Nothing Then
            Dim oPMSearchMode As clsSearchMode
            oPMSearchMode = CType(Me.Session("SearchMode"), clsSearchMode)
            If oPMSearchMode.LineupAllowDups = 1 Then
                If rdoPreventDups.Items(0).Selected = True Then
                    oUserPref.CheckLink = 1
                Else
                    oUserPref.CheckLink = 0
                End If
            End If
        Else
            If rdoPreventDups.Items(0).Selected = True Then
                oUserPref.CheckLink = 1
            Else
                oUserPref.CheckLink = 0
            End If
        End If

        If rdoImageView.Items(0).Selected = True Then
            oUserPref.ImageType = 1
        Else
            oUserPref.ImageType = 0
        End If

        ' The selected item's value becomes the stored language and Session("Language"), which
        ' FillLanguageCodes compares on a later load to pick the selection.
        oUserPref.Language = lstLanguage.SelectedItem.Value.ToString
        Me.Session.Add("Language", oUserPref.Language)

        'Save the user preferences
        If chkSave.Checked = True Then

            iReturn = Save_User_Preferences(oUserPref)
            If iReturn <> 0 Then Return (1)

        End If

        Return (0)
ErrorHandler:
        Throw New Exception("Error updating user preferences:  " & Err.Number & " " & Err.Description)
    End Function

    ''' <summary>
    ''' Persists the given preferences for the session's user with two helper calls, returning 1
    ''' after reporting the helper's LastError and 0 on success.
    ''' </summary>
    Private Function Save_User_Preferences(ByVal oUserPref As clsUserPref) As Integer

        Dim sUP_ID As String
        Dim lRet As Integer
        Dim oPMUserPrefDB As PMUserPrefDB.clsPMUserPrefDB

        On Error GoTo ErrorHandler

        oPMUserPrefDB = New PMUserPrefDB.clsPMUserPrefDB

        With oPMUserPrefDB
            .DSN = Me.Session("DSN")
            .DBUserName = Me.Session("DBUserName")
            .DBPassword = Me.Session("DBPassword")
            .Site = Me.Session("Site")
            .UserName = Me.Session("UserName")
            .Password = Me.Session("Password")

            ' sUP_ID is passed here and then identifies the row for UpdateCheckLink, so the two
            ' calls must stay in this order; CheckLink is not among InsertEx2's arguments.
            lRet = .InsertEx2(oUserPref.Review_Left_Click, oUserPref.Review_Right_Click, _
                    oUserPref.Lineup_Left_Click, oUserPref.Lineup_Right_Click, _
                    oUserPref.Review_Rows, oUserPref.Review_Cols, oUserPref.Lineup_Rows, _
                    oUserPref.Lineup_Cols, oUserPref.SearchType, oUserPref.ImgCategory, _
                    oUserPref.ImageType, oUserPref.Language, sUP_ID)

            If lRet <> 0 Then
                Call SetErrorMessage(oPMUserPrefDB.LastError, True)
                oPMUserPrefDB = Nothing
                Return (1)
            End If


            lRet = .UpdateCheckLink(sUP_ID, oUserPref.CheckLink)

            If lRet <> 0 Then
                Call SetErrorMessage(oPMUserPrefDB.LastError, True)
                oPMUserPrefDB = Nothing
                Return (1)
            End If

        End With

        oPMUserPrefDB = Nothing


        Return (0)

ErrorHandler:

        Throw New Exception("Error saving user preferences:  " & Err.Number & " " & Err.Description)

    End Function

    ''' <summary>
    ''' Fills lstLanguage from the system Language codes and selects the entry whose value matches
    ''' Session("Language"), or the first entry when none does. Reports and returns ERROR_RET when
    ''' the query fails, returns no rows, or lacks the Code or Description column.
    ''' </summary>
    Private Function FillLanguageCodes() As Integer

        Dim lRetCode As Integer
        Dim lColIndex As Long
        Dim lLangIndex, lIDIndex As Long
        Dim lNumRows, lRowIndex As Long
        Dim oPMCodesDB As PMCodesDB.clsPMCodesDB
        Dim sCode() As String
        Dim sDescript() As String
        Dim lSelectedIndex As Long
        Dim lNumCols As Long

        Const ERROR_RET As Integer = 1

        On Error GoTo ErrorHandler

        oPMCodesDB = New PMCodesDB.clsPMCodesDB

        'Get the codes

        With oPMCodesDB
            .DSN = Me.Session("DSN")
            .DBUserName = Me.Session("DBUserName")
            .DBPassword = Me.Session("DBPassword")
            .Site = Me.Session("Site")
        End With

        lRetCode = oPMCodesDB.RetrieveSystemAll("Language", sCode, sDescript, lNumRows)

        If lRetCode <> 0 Then
            Call SetErrorMessage(oPMCodesDB.LastError.ToString, True)
            Return (ERROR_RET)
        End If

        If lNumRows < 1 Then
            Call SetErrorMessage("Unable to find Language codes.", True)
            Return (ERROR_RET)
        End If

        'set up the columns
        lNumCols = UBound(sCode)

        For lColIndex = 0 To lNumCols - 1
            Select Case sCode(lColIndex)
                Case "Description"
                    ' Positions are stored plus one so that 0 means not found, and the checks
                    ' below subtract the one again; a Description at position 0 is stored as 1 and
                    ' restored to 0.
                    lLangIndex = lColIndex + 1
                Case "Code"
                    lIDIndex = lColIndex + 1
            End Select
        Next lColIndex

        If lIDIndex = 0 Then
            Call SetErrorMessage("Column not found in result set", True, "Language Code")
            Return (ERROR_RET)
        Else : lIDIndex = lIDIndex - 1
        End If

        If lLangIndex = 0 Then
            Call SetErrorMessage("Column not found in result set", True, "Language Description")
            Return (ERROR_RET)
        Else : lLangIndex = lLangIndex - 1
        End If

        lSelectedIndex = 0

        'Fill the language list
        For lRowIndex = 0 To lNumRows - 1
            ' Item text comes from the Code column and the item value from the Description column.
            Me.lstLanguage.Items.Add(New WebControls.ListItem(sDescript(lRowIndex * lNumCols + lIDIndex), sDescript(lRowIndex * lNumCols + lLangIndex)))
            'positions the selected item on the current index
            If Me.Session("Language") = sDescript(lRowIndex * lNumCols + lLangIndex) Then lSelectedIndex = lRowIndex

        Next lRowIndex
        'select the chosen language item 
        lstLanguage.SelectedIndex = lSelectedIndex
        FillLanguageCodes = (0)

        Exit Function
ErrorHandler:

        Throw New Exception("Error retrieving language codes:  " & Err.Number & " " & Err.Description)

    End Function

    ''' <summary>
    ''' Returns to the lineup page without reading or saving any of the edits.
    ''' </summary>
    Private Sub btnClose_Click(sender As Object, e As System.EventArgs) Handles btnClose.Click
        'Close the window
        Response.Redirect("Lineup.aspx", True)
    End Sub

    ''' <summary>
    ''' Applies the edits and, only when Update_UserPreferences succeeds, returns to the lineup page
    ''' with the search mode's SM_ID as Mode, or "0" when SM_ID is blank; on failure the page stays
    ''' up with the error shown.
    ''' </summary>
    Private Sub btnOk_Click(sender As Object, e As System.EventArgs) Handles btnOk.Click

        Dim lRetCode As Integer
        Dim sSearchModeID As String

        lRetCode = Update_UserPreferences()
        If lRetCode <> 0 Then Exit Sub

        If Me.Session("SearchMode") IsNot Nothing Then
            Dim oPMSearchMode As clsSearchMode
            oPMSearchMode = CType(Me.Session("SearchMode"), clsSearchMode)
            If Not oPMSearchMode.SM_ID = "" Then
                sSearchModeID = oPMSearchMode.SM_ID
            Else
                sSearchModeID = "0"
            End If
        End If
        Response.Redirect("Lineup.aspx" & "?Mode=" & sSearchModeID, True)

    End Sub

End Class
