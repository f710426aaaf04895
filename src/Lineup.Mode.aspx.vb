' Loads one search-mode record by its ID from the database and turns it into a clsSearchMode
' object, which is then stored in the session under "SearchMode" for the Lineup page to use.
' Retrieve_Mode reads the connection settings from the session, fetches the record as a flat
' string array plus a list of column names, and finds where each column sits before copying values
' across. Any expected failure, such as a database error, a wrong row count or a missing required
' column, shows a message, hides the form, review and lineup frames, and returns 1. A runtime
' error becomes an exception instead.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports PhotoManagerTables
Imports FaceFinder
Imports IntegratedSecurity

Partial Public Class Lineup
  Inherits clsBasePage

#Region " Web Form Designer Generated Code "


#End Region

#Region "Page Events/Overrides"

  ''' <summary>
  ''' Returns 0 once the mode is stored in the session, and 1 for every handled failure. Callers
  ''' must check the result, because on 1 the session may still hold a "SearchMode" object from an
  ''' earlier call, and the page frames have already been hidden.
  ''' </summary>
  Private Function Retrieve_Mode(ByVal SM_ID As String) As Integer
    ' Any runtime error from here on, such as a failed CInt conversion or UBound on an array that
    ' was never filled, jumps to PROC_ERR. There it is rethrown as an exception that includes the
    ' SM_ID, so it is never returned as a code.
    On Error GoTo PROC_ERR

    Dim astrCols() As String
    Dim astrRslt() As String
    Dim lngUB As Integer
    Dim lngErr As Integer
    Dim lngIdxRow As Integer
    Dim lngIdxCol As Integer
    Dim objMode As clsSearchMode
    Dim lngColSM_ID, lngColModeDesc As Integer
    Dim lngColReviewDrag, lngColReviewDataImg, lngColReviewData As Integer
    Dim lngColReviewZoom, lngColReviewOther, lngColReviewLinked As Integer
    Dim lngColReviewInsertRandom, lngColReviewInsertPosition As Integer
    Dim lngColReviewInsertCandRandom, lngColReviewInsertCandSimilar As Integer
    Dim lngColReviewSimilar, lngColReviewPrint As Integer
    Dim lngColLineupDrag, lngColLineupDataImg, lngColLineupData As Integer
    Dim lngColLineupZoom, lngColLineupOther, lngColLineupLinked As Integer
    Dim lngColLineupCrop As Integer, lngColLineupRemove As Integer, lngColLineupMark As Integer, lngColLineupSimilar As Integer
    Dim lngColLineupPrint, lngColAllowDups, lngColRandomDrag, lngColLineupUpdate As Integer
    Dim lngColLineupSize, lngColLineupRows, lngColLineupCols, lngColLineupRequireFull, lngColLineupRandomizeFinal As Integer
    Dim lngColLineupBGColor, lngColLineupIdentifier, lngColLineupDescription, lngColLineupDelete As Integer
    Dim lngColLineupNarrative, lngColLineupSave, lngColLineupSaveAs, lngColLineupDisabled As Integer
    Dim lngColWittRow As Long, lngColWittCol As Long, lngColSrchProc As Long, lngColSaveSrch As Long
    Dim lngColAllowOnlyOneCandidate As Long
    Dim intValidMode As Integer
    Dim intIdxMode As Integer
    Dim objSearchModeDB As PMSearchModesDB.clsPMSearchModesDB

    ' The failure code is set before any check so that each early Return below passes back 1. Only
    ' the final Return passes back 0.
    intValidMode = 1
    ' Get the mode from the DB - do not get from session variable!
    objSearchModeDB = New PMSearchModesDB.clsPMSearchModesDB

    ' initialize the DB
    With objSearchModeDB
      ' The connection and user settings come from session values that must be set earlier in the
      ' session; if a key is absent, the session returns Nothing for it.
      .DSN = Session("DSN")
      .DBUserName = Session("DBUserName")
      .DBPassword = Session("DBPassword")
      .Site = Session("Site")
      .UserName = Session("UserName")
    End With

    ' RetrieveById fills astrCols with the result's column names and astrRslt with the row values
    ' laid out one after another in a single array. It sets lngUB to the number of rows and
    ' returns a nonzero code on failure.
    lngErr = objSearchModeDB.RetrieveById(SM_ID, astrCols, astrRslt, lngUB)

    ' A database error hides all three frames so that no partly set-up page is shown; the lookup's
    ' own LastError text becomes the message.
    If lngErr <> 0 Then
      SetErrorMessage(objSearchModeDB.LastError.ToString(), True)
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    ' An ID must match exactly one mode, so zero rows is treated as a failure rather than falling
    ' back to a default mode.
    If lngUB < 1 Then
      SetErrorMessage("No search modes found for SM_ID:  " & SM_ID & ".", True)
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    ' More than one row for a single ID is also refused rather than picking one of them, which
    ' means the copy loop further down only ever runs once.
    If lngUB > 1 Then
      SetErrorMessage("More than one mode found for SM_ID:  " & SM_ID & ".", True)
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    ' set column references
    lngColSM_ID = -1
    ' Each position starts at -1 so that a column missing from the result can be detected after
    ' the scan below, since 0 is a valid position.
    lngColModeDesc = -1
    lngColReviewDrag = -1
    lngColReviewDataImg = -1
    lngColReviewData = -1
    lngColReviewZoom = -1
    lngColReviewOther = -1
    lngColReviewLinked = -1
    lngColReviewInsertRandom = -1
    lngColReviewInsertPosition = -1
    lngColReviewInsertCandRandom = -1
    lngColReviewInsertCandSimilar = -1
    lngColReviewSimilar = -1
    lngColReviewPrint = -1
    lngColLineupDrag = -1
    lngColLineupDataImg = -1
    lngColLineupData = -1
    lngColLineupZoom = -1
    lngColLineupOther = -1
    lngColLineupLinked = -1
    lngColLineupCrop = -1
    lngColLineupRemove = -1
    lngColLineupMark = -1
    lngColLineupSimilar = -1
    lngColLineupPrint = -1
    lngColAllowDups = -1
    lngColRandomDrag = -1
    lngColLineupUpdate = -1
    lngColLineupSize = -1
    lngColLineupRows = -1
    lngColLineupCols = -1
    lngColLineupRequireFull = -1
    lngColLineupRandomizeFinal = -1
    lngColLineupBGColor = -1
    lngColLineupIdentifier = -1
    lngColLineupDescription = -1
    lngColLineupDelete = -1
    lngColLineupNarrative = -1
    lngColLineupSave = -1
    lngColLineupSaveAs = -1
    lngColLineupDisabled = -1
    lngColWittRow = -1
    lngColWittCol = -1
    lngColSrchProc = -1
    lngColSaveSrch = -1
    lngColAllowOnlyOneCandidate = -1
    ' Scans the returned column names once and records the position of each known name. Names the
    ' code does not know are ignored, and if a name appears twice, the later position wins.
    For lngIdxCol = 0 To UBound(astrCols)
      ' String Case matching is exact and case-sensitive under the default binary comparison, so a
      ' column returned as "rows" would not match "Rows" and would be reported missing below.
      Select Case astrCols(lngIdxCol)
        Case "SM_ID" : lngColSM_ID = lngIdxCol
        Case "ModeDesc" : lngColModeDesc = lngIdxCol
          ' Mode details
        Case "ReviewDrag" : lngColReviewDrag = lngIdxCol
        Case "ReviewDataImg" : lngColReviewDataImg = lngIdxCol
        Case "ReviewData" : lngColReviewData = lngIdxCol
        Case "ReviewZoom" : lngColReviewZoom = lngIdxCol
        Case "ReviewOther" : lngColReviewOther = lngIdxCol
        Case "ReviewLinked" : lngColReviewLinked = lngIdxCol
        Case "ReviewInsertRandom" : lngColReviewInsertRandom = lngIdxCol
        Case "ReviewInsertPosition" : lngColReviewInsertPosition = lngIdxCol
        Case "ReviewInsertCandRandom" : lngColReviewInsertCandRandom = lngIdxCol
        Case "ReviewInsertCandSimilar" : lngColReviewInsertCandSimilar = lngIdxCol
        Case "ReviewSimilar" : lngColReviewSimilar = lngIdxCol
        Case "ReviewPrint" : lngColReviewPrint = lngIdxCol
        Case "LineupDrag" : lngColLineupDrag = lngIdxCol
        Case "LineupDataImg" : lngColLineupDataImg = lngIdxCol
        Case "LineupData" : lngColLineupData = lngIdxCol
        Case "LineupZoom" : lngColLineupZoom = lngIdxCol
        Case "LineupOther" : lngColLineupOther = lngIdxCol
        Case "LineupLinked" : lngColLineupLinked = lngIdxCol
        Case "LineupCrop" : lngColLineupCrop = lngIdxCol
        Case "LineupRemove" : lngColLineupRemove = lngIdxCol
        Case "LineupMark" : lngColLineupMark = lngIdxCol
        Case "LineupSimilar" : lngColLineupSimilar = lngIdxCol
        Case "LineupPrint" : lngColLineupPrint = lngIdxCol
        Case "AllowDups" : lngColAllowDups = lngIdxCol
        Case "RandomDrag" : lngColRandomDrag = lngIdxCol
        Case "Update" : lngColLineupUpdate = lngIdxCol
        Case "LineupSize" : lngColLineupSize = lngIdxCol
        Case "Rows" : lngColLineupRows = lngIdxCol
        Case "Cols" : lngColLineupCols = lngIdxCol
        Case "RequireFull" : lngColLineupRequireFull = lngIdxCol
        Case "RandomizeFinal" : lngColLineupRandomizeFinal = lngIdxCol
        Case "BGColor" : lngColLineupBGColor = lngIdxCol
        Case "Identifier" : lngColLineupIdentifier = lngIdxCol
        Case "Description" : lngColLineupDescription = lngIdxCol
        Case "Delete" : lngColLineupDelete = lngIdxCol
        Case "Narrative" : lngColLineupNarrative = lngIdxCol
        Case "Save" : lngColLineupSave = lngIdxCol
        Case "SaveAs" : lngColLineupSaveAs = lngIdxCol
        Case "Disabled" : lngColLineupDisabled = lngIdxCol
        ' The last five columns matched here are optional. No check below rejects their absence,
        ' and the copy loop only reads them when their position is 0 or more.
        Case "WitnessRow" : lngColWittRow = lngIdxCol
        Case "WitnessCol" : lngColWittCol = lngIdxCol
        Case "SearchProc" : lngColSrchProc = lngIdxCol
        Case "SaveSearch" : lngColSaveSrch = lngIdxCol
        Case "AllowOnlyOneCandidate" : lngColAllowOnlyOneCandidate = lngIdxCol
      End Select
    Next lngIdxCol

    ' error checking
    If lngColSM_ID = -1 Then
      ' Every required column is checked in turn, and the first one missing stops processing. The
      ' third argument passes the name shown with the message.
      SetErrorMessage("Column not found in result set", True, "SM_ID")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    If lngColModeDesc = -1 Then
      SetErrorMessage("Column not found in result set", True, "Description")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    ' The same pattern repeats for every required Review and Lineup column: show the message, hide
    ' the three frames, return 1. A new required column needs both a Case entry above and a block
    ' like this one.
    If lngColReviewDrag = -1 Then
      SetErrorMessage("Column not found in result set", True, "ReviewDrag")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    If lngColReviewDataImg = -1 Then
      SetErrorMessage("Column not found in result set", True, "ReviewDataImg")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    If lngColReviewData = -1 Then
      SetErrorMessage("Column not found in result set", True, "ReviewData")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    If lngColReviewZoom = -1 Then
      SetErrorMessage("Column not found in result set", True, "ReviewZoom")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    If lngColReviewOther = -1 Then
      SetErrorMessage("Column not found in result set", True, "ReviewOther")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    If lngColReviewLinked = -1 Then
      SetErrorMessage("Column not found in result set", True, "ReviewLinked")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    If lngColReviewInsertRandom = -1 Then
      SetErrorMessage("Column not found in result set", True, "ReviewInsertRandom")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    If lngColReviewInsertPosition = -1 Then
      SetErrorMessage("Column not found in result set", True, "ReviewInsertPosition")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    If lngColReviewInsertCandRandom = -1 Then
      SetErrorMessage("Column not found in result set", True, "ReviewInsertCandRandom")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    If lngColReviewInsertCandSimilar = -1 Then
      SetErrorMessage("Column not found in result set", True, "ReviewInsertCandSimilar")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    If lngColReviewSimilar = -1 Then
      SetErrorMessage("Column not found in result set", True, "ReviewSimilar")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    If lngColReviewPrint = -1 Then
      SetErrorMessage("Column not found in result set", True, "ReviewPrint")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    If lngColLineupDrag = -1 Then
      SetErrorMessage("Column not found in result set", True, "LineupDrag")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    If lngColLineupDataImg = -1 Then
      SetErrorMessage("Column not found in result set", True, "LineupDataImg")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    If lngColLineupData = -1 Then
      SetErrorMessage("Column not found in result set", True, "LineupData")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    If lngColLineupZoom = -1 Then
      SetErrorMessage("Column not found in result set", True, "LineupZoom")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    If lngColLineupOther = -1 Then
      SetErrorMessage("Column not found in result set", True, "LineupOther")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    If lngColLineupLinked = -1 Then
      SetErrorMessage("Column not found in result set", True, "LineupLinked")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    If lngColLineupCrop = -1 Then
      SetErrorMessage("Column not found in result set", True, "LineupCrop")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    If lngColLineupRemove = -1 Then
      SetErrorMessage("Column not found in result set", True, "LineupRemove")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    If lngColLineupMark = -1 Then
      SetErrorMessage("Column not found in result set", True, "LineupMark")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    If lngColLineupSimilar = -1 Then
      SetErrorMessage("Column not found in result set", True, "LineupSimilar")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    If lngColLineupPrint = -1 Then
      SetErrorMessage("Column not found in result set", True, "LineupPrint")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    If lngColAllowDups = -1 Then
      SetErrorMessage("Column not found in result set", True, "AllowDups")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    If lngColRandomDrag = -1 Then
      SetErrorMessage("Column not found in result set", True, "RandomDrag")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    If lngColLineupUpdate = -1 Then
      SetErrorMessage("Column not found in result set", True, "Update")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    If lngColLineupSize = -1 Then
      SetErrorMessage("Column not found in result set", True, "LineupSize")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    ' The text reported here is "LineupRows", while the column actually matched above is "Rows";
    ' the same applies to "LineupCols" below.
    If lngColLineupRows = -1 Then
      SetErrorMessage("Column not found in result set", True, "LineupRows")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    If lngColLineupCols = -1 Then
      SetErrorMessage("Column not found in result set", True, "LineupCols")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    If lngColLineupRequireFull = -1 Then
      SetErrorMessage("Column not found in result set", True, "RequireFull")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    If lngColLineupRandomizeFinal = -1 Then
      SetErrorMessage("Column not found in result set", True, "RandomizeFinal")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    If lngColLineupBGColor = -1 Then
      SetErrorMessage("Column not found in result set", True, "BGColor")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    If lngColLineupIdentifier = -1 Then
      SetErrorMessage("Column not found in result set", True, "Identifier")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    If lngColLineupDescription = -1 Then
      SetErrorMessage("Column not found in result set", True, "Description")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    If lngColLineupDelete = -1 Then
      SetErrorMessage("Column not found in result set", True, "Delete")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    If lngColLineupNarrative = -1 Then
      SetErrorMessage("Column not found in result set", True, "Narrative")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    If lngColLineupSave = -1 Then
      SetErrorMessage("Column not found in result set", True, "Save")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    If lngColLineupSaveAs = -1 Then
      SetErrorMessage("Column not found in result set", True, "SaveAs")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    ' Once this check passes, every required position is 0 or more, so the indexing in the copy
    ' loop below can rely on them.
    If lngColLineupDisabled = -1 Then
      SetErrorMessage("Column not found in result set", True, "Disabled")
      frameForm.Visible = False
      frameReview.Visible = False
      frameLineup.Visible = False
      Return intValidMode
    End If

    ' lngIdxRow is the offset in the flat result array where the current row's values begin.
    ' Adding a column position to it gives that value, for example the value at 0 + 3 for a column
    ' found at position 3 in the first row.
    lngIdxRow = 0
    ' lngUB is known to be exactly 1 here, so this loop builds a single clsSearchMode object.
    For intIdxMode = 0 To lngUB - 1

      objMode = New clsSearchMode
      ' Most fields are assigned straight from the result strings, with any conversion left to the
      ' property types of clsSearchMode.
      objMode.SM_ID = astrRslt(lngIdxRow + lngColSM_ID)
      objMode.ModeDesc = astrRslt(lngIdxRow + lngColModeDesc)
      objMode.ReviewDrag = astrRslt(lngIdxRow + lngColReviewDrag)
      objMode.ReviewDataImg = astrRslt(lngIdxRow + lngColReviewDataImg)
      objMode.ReviewData = astrRslt(lngIdxRow + lngColReviewData)
      objMode.ReviewZoom = astrRslt(lngIdxRow + lngColReviewZoom)
      objMode.ReviewLinked = astrRslt(lngIdxRow + lngColReviewLinked)
      objMode.ReviewOther = astrRslt(lngIdxRow + lngColReviewOther)
      objMode.ReviewInsertRandom = astrRslt(lngIdxRow + lngColReviewInsertRandom)
      objMode.ReviewInsertPosition = astrRslt(lngIdxRow + lngColReviewInsertPosition)
      objMode.ReviewInsertCandRandom = astrRslt(lngIdxRow + lngColReviewInsertCandRandom)
      objMode.ReviewInsertCandSimilar = astrRslt(lngIdxRow + lngColReviewInsertCandSimilar)
      objMode.ReviewSimilar = astrRslt(lngIdxRow + lngColReviewSimilar)
      objMode.ReviewPrint = astrRslt(lngIdxRow + lngColReviewPrint)
      objMode.LineupDrag = astrRslt(lngIdxRow + lngColLineupDrag)
      objMode.LineupDataImg = astrRslt(lngIdxRow + lngColLineupDataImg)
      objMode.LineupData = astrRslt(lngIdxRow + lngColLineupData)
      objMode.LineupZoom = astrRslt(lngIdxRow + lngColLineupZoom)
      objMode.LineupLinked = astrRslt(lngIdxRow + lngColLineupLinked)
      objMode.LineupOther = astrRslt(lngIdxRow + lngColLineupOther)
      objMode.LineupCrop = astrRslt(lngIdxRow + lngColLineupCrop)
      objMode.LineupMark = astrRslt(lngIdxRow + lngColLineupMark)
      objMode.LineupRemove = astrRslt(lngIdxRow + lngColLineupRemove)
      ' LineupSimilar is converted with CInt directly, with no IsNumeric guard. An empty or
      ' non-numeric value raises an error, which jumps to PROC_ERR and becomes an exception.
      objMode.LineupSimilar = CInt(astrRslt(lngIdxRow + lngColLineupSimilar))
      objMode.LineupPrint = astrRslt(lngIdxRow + lngColLineupPrint)
      objMode.LineupAllowDups = astrRslt(lngIdxRow + lngColAllowDups)
      objMode.LineupRandomDrag = astrRslt(lngIdxRow + lngColRandomDrag)
      objMode.LineupUpdate = astrRslt(lngIdxRow + lngColLineupUpdate)
      objMode.LineupSize = astrRslt(lngIdxRow + lngColLineupSize)
      objMode.LineupRows = astrRslt(lngIdxRow + lngColLineupRows)
      objMode.LineupCols = astrRslt(lngIdxRow + lngColLineupCols)
      objMode.LineupRequireFull = astrRslt(lngIdxRow + lngColLineupRequireFull)
      objMode.LineupRandomizeFinal = astrRslt(lngIdxRow + lngColLineupRandomizeFinal)
      objMode.LineupBGColor = astrRslt(lngIdxRow + lngColLineupBGColor)
      objMode.LineupIdentifier = astrRslt(lngIdxRow + lngColLineupIdentifier)
      objMode.LineupDescription = astrRslt(lngIdxRow + lngColLineupDescription)
      objMode.LineupDelete = astrRslt(lngIdxRow + lngColLineupDelete)
      objMode.LineupNarrative = astrRslt(lngIdxRow + lngColLineupNarrative)
      objMode.LineupSave = astrRslt(lngIdxRow + lngColLineupSave)
      objMode.LineupSaveAs = astrRslt(lngIdxRow + lngColLineupSaveAs)
      objMode.Disabled = astrRslt(lngIdxRow + lngColLineupDisabled)
      ' Each optional integer is set only when its column exists and its value is numeric.
      ' Otherwise the property keeps whatever value a new clsSearchMode gives it, so a blank
      ' WitnessRow is skipped rather than raising an error.
      If lngColWittRow >= 0 AndAlso IsNumeric(astrRslt(lngIdxRow + lngColWittRow)) Then
        objMode.WitnessRow = CInt(astrRslt(lngIdxRow + lngColWittRow))
      End If
      If lngColWittCol >= 0 AndAlso IsNumeric(astrRslt(lngIdxRow + lngColWittCol)) Then
        objMode.WitnessCol = CInt(astrRslt(lngIdxRow + lngColWittCol))
      End If
      ' SearchProc is copied as text whenever the column exists, with no numeric check.
      If lngColSrchProc >= 0 Then
        objMode.SearchProc = astrRslt(lngIdxRow + lngColSrchProc)
      End If
      If lngColSaveSrch >= 0 AndAlso IsNumeric(astrRslt(lngIdxRow + lngColSaveSrch)) Then
        objMode.SaveSearch = CInt(astrRslt(lngIdxRow + lngColSaveSrch))
      End If
      If lngColAllowOnlyOneCandidate >= 0 AndAlso IsNumeric(astrRslt(lngIdxRow + lngColAllowOnlyOneCandidate)) Then
        objMode.AllowOnlyOneCandidate = CInt(astrRslt(lngIdxRow + lngColAllowOnlyOneCandidate))
      End If
      ' This moves the offset forward by UBound(astrCols), which is one less than the column
      ' count; with only one row allowed, the moved offset is never read.
      lngIdxRow = lngIdxRow + UBound(astrCols)

    Next intIdxMode

    ' record it in the session
    Me.Session.Add("SearchMode", objMode)

    ' The success code is returned here so that normal flow never reaches the error label below.
    Return 0

' Reached only through On Error. Err still holds the number and description of the failure that
' caused the jump.
PROC_ERR:
    ' The exception text puts together the SM_ID, the error number and the description; a caller
    ' that catches it gets no partly built mode in the session from this call.
    Throw New System.Exception("Error retrieving Search Mode for SM_ID:  " & SM_ID & ":  " & Err.Number & " " & Err.Description)

  End Function

#End Region

End Class
