' Checks the session on every request to the lineup page and, on a first non-postback load,
' rebuilds the page's state from the session and wires its client-side handlers. Each request goes
' back to FacialRecognition.aspx unless the session is old, marked Started, and has a Site and a
' UserName. On a first load, Page_Load chooses or creates the session's search mode and caption.
' It then sets a one-entry search level and runs a chain of retrieval calls, any of which can end
' the load. It then restores panel state and frame view, calls Add_Attributes, and finally handles
' an optional candidate-insertion request from the query string.
Option Strict Off
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Configuration
Imports PhotoMananger_Engine
Imports PhotoMananger_Utils
Imports Photomanager_Classes
Imports FaceFinder_SearchEngine
Imports System

Partial Public Class Lineup
    Inherits clsBasePage

    'Faceprint frame objects

    'hidden fields

    'Lineup Buttons

    'Message fields

    'Lineup Update flag


    ' Page load - Check for valid session start data

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim iReturn As Integer     ' error returned by call

        ' Each redirect passes True to end the response, and the Exit Sub after it keeps the rest
        ' of the handler from running, so all four checks guard postbacks too.
        If Me.Session.IsNewSession Then ' Session Variables lost, initialization failed
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If
        If Me.Session.Item("Started") Is Nothing Then   ' Session variables may have been destroyed, restart
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        Else
            ' Len returns 0 for a missing session item as well as for an empty one, so both count
            ' as no Site.
            If Len(Session("Site")) <= 0 Then
                Response.Redirect("FacialRecognition.aspx", True)
                Exit Sub
            Else
                If Len(Session("UserName")) <= 0 Then
                    Response.Redirect("FacialRecognition.aspx", True)
                    Exit Sub
                End If
            End If
        End If

        ' The error label is cleared on every load, postback or not.
        lblError.Text = ""
        lblError.Visible = False

        If Not Me.Page.IsPostBack Then
            Dim helpPath As String
            Dim Mode As String
            Dim UpdateOne As String
            Dim mLineup As clsSearchMode
            Dim SetupInsertCandidateSimilarO_ID As String   'Setup indicator for candidate and similar candidates search
            Dim SetupInsertCandidateO_ID As String          'Setup indicator for candidate search

            ' The flag is turned OFF only after CheckUserRights returns 0, so a failed check
            ' leaves it ON and the check runs again on the next first load.
            If Session("UserRightsFix") = "ON" Then
                iReturn = CheckUserRights(Session("D_ID"))
                If iReturn <> 0 Then Exit Sub
                Session("UserRightsFix") = "OFF"
            End If

            ' The setting is joined into the script call as it stands, so it must already be a
            ' valid JavaScript argument, quotes included.
            helpPath = ConfigurationManager.AppSettings("HelpURLLineup")
            If Len(helpPath) > 0 Then
                btnHelpButton.Attributes.Add("onclick", "return fnHelpSystem(" & helpPath & ");")
                btnHelpButton.Visible = True
                btnHelpButton.Enabled = True
            Else
                btnHelpButton.Visible = False
                btnHelpButton.Enabled = False
            End If

            Mode = Request.QueryString("Mode")
            ' The session value replaces the query-string value, so only Session("LineupMode")
            ' decides the branch below.
            Mode = Session("LineupMode")
            UpdateOne = Session("UpdateOne")
            ' "0" or an empty mode keeps the default path, which creates a search mode only when
            ' none is stored; a mode such as "2" goes through Retrieve_Mode first.
            If Mode <> "0" And Mode <> "" Then
                iReturn = Retrieve_Mode(Mode)
                If iReturn <> 0 Then Exit Sub
                If Not (Session("SearchMode") Is Nothing) Then
                    mLineup = Session("SearchMode")
                    ' Both flags are raised only when LineupUpdate is still 0; AllowOneUpdate = 1
                    ' later makes Add_Attributes attach the close confirmation.
                    If mLineup.LineupUpdate = 0 Then
                        If UpdateOne = "1" Then
                            mLineup.LineupUpdate = 1 'Set update flag if updating a single lineup
                            mLineup.AllowOneUpdate = 1
                        End If
                    End If
                    If mLineup.ModeDesc <> "" Then
                        Session("DefaultCaption") = mLineup.ModeDesc
                        AdjustLineupCaption(mLineup.ModeDesc)
                    End If
                End If
            Else
                If Session("SearchMode") Is Nothing Then
                    Dim newMode As New clsSearchMode
                    Session.Add("SearchMode", newMode)
                End If
                If Len(Session("DefaultCaption")) > 0 Then
                    AdjustLineupCaption(Session("DefaultCaption"))
                End If
            End If

            ' Set level for person level images
            Dim ThisLevel As New clsDBLevel
            ' The single level is its own parent and top, with empty R_ID values, and is keyed by
            ' D_ID in the collection.
            ThisLevel.D_ID = Session("D_ID")
            ThisLevel.Parent_D_ID = Session("D_ID")
            ThisLevel.Top_D_ID = Session("D_ID")
            ThisLevel.R_ID = ""
            ThisLevel.Parent_R_ID = ""
            ThisLevel.Top_R_ID = ""
            Dim nLevels As New Collection
            nLevels.Add(ThisLevel, Session("D_ID"))
            ' Session.Add replaces any stored value, so each first load resets the search level.
            Session.Add("DB_Search_Level", nLevels)

            ' Each Retrieve_ call returns 0 on success; any other value ends the load and skips
            ' all later setup, including Add_Attributes.
            iReturn = Retrieve_UserPref()

            If iReturn <> 0 Then Exit Sub


            iReturn = Retrieve_DBList
            If iReturn <> 0 Then Exit Sub

            iReturn = Retrieve_ImageCategories()

            If iReturn <> 0 Then Exit Sub
            iReturn = Retrieve_CustomSearches()

            If iReturn <> 0 Then Exit Sub

            ' Set lineup update flag
            Dim pReview As clsLineupPanelInfo
            Dim pLineup As clsLineupPanelInfo
            ' A missing panel object is replaced by a fresh one that gives defaults for the checks
            ' below; it is not stored back into the session.
            If (Not (Session("ReviewPanelInfo") Is Nothing)) Then
                pReview = Session("ReviewPanelInfo")
            Else
                pReview = New clsLineupPanelInfo
            End If

            If (Not (Session("LineupPanelInfo") Is Nothing)) Then
                pLineup = Session("LineupPanelInfo")
            Else
                pLineup = New clsLineupPanelInfo
            End If

            If pLineup.SaveNeeded = True Then
                ' The hidden field passes the unsaved-changes state to client script.
                txtLineupUpdate.Value = True
            Else
                txtLineupUpdate.Value = False
            End If

            'Set default search state
            iReturn = SetDefaultSearch()

            'Set lineup search frame state
            If pReview.FullView Then
                ' Review full view wins when both panels are marked full view.
                SetFrameFullView("Review")
            ElseIf pLineup.FullView Then
                SetFrameFullView("Lineup")
            Else
                Call Reset_Frames()
            End If

            ' A nonzero result here leaves the client handlers unwired and skips the candidate
            ' setup.
            iReturn = DisableButtons()
            If iReturn <> 0 Then Exit Sub
            Add_Attributes()
            Session("SourceURL") = "Lineup.aspx"

            txttempD_ID.Value = Session("D_ID")

            ' Set up to insert similar candidates in binder
            If Request.QueryString("Setup") = "CandidateSimilar" Then
                ' CandidateSimilar is tested first; each setup runs only with a non-empty O_ID.
                SetupInsertCandidateSimilarO_ID = Request.QueryString("O_ID")
                If Len(SetupInsertCandidateSimilarO_ID) > 0 Then
                    SetupInsertCandidateSimilar(SetupInsertCandidateSimilarO_ID)
                End If
            ElseIf Request.QueryString("Setup") = "Candidate" Then
                SetupInsertCandidateO_ID = Request.QueryString("O_ID")
                If Len(SetupInsertCandidateO_ID) > 0 Then
                    SetupInsertCandidate(SetupInsertCandidateO_ID)
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' The caption always goes to the title, but only English replaces the three script messages,
    ''' so other languages keep their existing text; the parameter is not changed despite ByRef.
    ''' </summary>
    Private Sub AdjustLineupCaption(ByRef LineupCaption As String)

        HEADTITLE.Text = LineupCaption
        If Session("Language") = "English" Then 'English
            ScriptMsg6.Value = "This will start a new " & LCase(LineupCaption) & ".  Any images currently display will be removed.  Continue?"
            ScriptMsg27.Value = LineupCaption & " must be saved before printing."
            ScriptMsg28.Value = LineupCaption & " must be saved."
        End If
    End Sub

    Private Sub Add_Attributes()

        'Attributes (onclick events, etc...) don't save between postbacks.  Must set them each time.
        btnFind.Attributes.Add("onclick", "btnFind_onclick();")
        ' Each handler returns the client function's result, so a false result stops the button's
        ' postback.
        btnDataImages.Attributes.Add("onclick", "return fnDisplayDataImg();")
        btnDataOnly.Attributes.Add("onclick", "return fnDisplayData();")
        btnZoom.Attributes.Add("onclick", "return fnDisplayZoom();")
        btnPrint.Attributes.Add("onclick", "return fnDisplayPrint();")
        btnOtherViews.Attributes.Add("onclick", "return fnRetrieveImageTypes('Other');")
        btnLinkedImages.Attributes.Add("onclick", "return fnRetrieveImageTypes('Linked');")
        btnSimilarImages.Attributes.Add("onclick", "return fnSimilarImages();")
        btnInsertRandom.Attributes.Add("onclick", "return fnInsertImageRandom(false);")
        btnInsertPosition.Attributes.Add("onclick", "return fnInsertImagePosition();")
        btnInsertCandidate.Attributes.Add("onclick", "return fnInsertImageRandom(true);")
        btnInsertCandidateSimilar.Attributes.Add("onclick", "return fnCandidateSimilarImages();")
        btnRemoveImage.Attributes.Add("onclick", "return fnRemoveLineupImage();")
        btnMarkCandidate.Attributes.Add("onclick", "return fnMarkUnmarkCandidate();")
        btnReset.Attributes.Add("onclick", "return fnResetSearch();")
        btnOptions.Attributes.Add("onclick", "return fnUpdateLineupImageInfo();")
        btnCrop.Attributes.Add("onclick", "return fnCropImage();")
        btnHideFace.Attributes.Add("onclick", "return fnUpdateLineupImageInfo();")
        lstDatabases.Attributes.Add("onchange", "return fnSwitchDB();")

        Dim mLineup As clsSearchMode
        ' The session item is used without a Nothing check, so a SearchMode must already be stored
        ' before this runs.
        mLineup = Session("SearchMode")
        ' Only a single-lineup update asks for confirmation on close.
        If mLineup.AllowOneUpdate = 1 Then
            btnClose.Attributes.Add("onclick", "return fnConfirm();")
        End If

    End Sub

End Class
