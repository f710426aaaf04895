Imports System.Web.UI

Partial Public Class Lineup
    Inherits clsBasePage



    ''' <summary>
    ''' Selection state is kept only in ReviewPanelInfo; the lineup panel's images are not changed
    ''' here.
    ''' </summary>
    Private Function Set_Selected_Image(ByVal O_ID As String, ByVal Panel As String) As Integer
        '****************************************************************
        ' Routine:      Set_Selected_Image
        '
        ' Description:  This routine is used to set the selected image 
        '               using the O_ID to locate the image and the Panel
        '               to point to the correct image collection.
        '
        ' Parameters:   O_ID - O_ID used to locate image.
        '               Panel - Indicate which image collection:
        '                       Lineup, Review
        '
        ' Returns:      > 0 - Failure
        '               0 - Success
        '****************************************************************

        Const Failure As Integer = 1
        Const Success As Integer = 0

        On Error GoTo ErrorHandler

        Dim I As Integer
        Dim ImageCollection As Collection
        Dim LineupImage As clsLineupImage
        Dim LineupPanelInfo As clsLineupPanelInfo

        Set_Selected_Image = Failure

        If Not (Me.Session.Item("ReviewPanelInfo") Is Nothing) Then
            LineupPanelInfo = Me.Session.Item("ReviewPanelInfo")
        Else
            ' No review panel yet, so there are no review flags to set or clear.
            Set_Selected_Image = Success
            Exit Function
        End If

        With LineupPanelInfo
            If .TableDef Is Nothing Then
                SetErrorMessage("Unable to retrieve current images.", True)
                Exit Function
            End If

            ' Loop through all of the images and set the selected flag.
            ImageCollection = .TableDef.ImageCollection
            ' Collection indexes run from 1 to Count. An empty collection skips the loop and still
            ' returns Success.
            For I = 1 To ImageCollection.Count
                LineupImage = ImageCollection(I)
                ' Only a Review panel selection marks an image; a Lineup selection clears every
                ' Selected flag in the review collection. Every image whose O_ID matches is
                ' marked, so duplicate O_IDs are all selected.
                If LineupImage.O_ID = O_ID And Panel = "Review" Then
                    LineupImage.Selected = True
                Else
                    LineupImage.Selected = False
                End If
            Next I
        End With

        Set_Selected_Image = Success
        Exit Function

ErrorHandler:
        ' Any runtime error in this routine is rethrown as an Exception carrying the O_ID. Callers
        ' therefore get Success, Failure or an exception.
        Throw New System.Exception("Error setting selected image for O_ID:  " & O_ID & ":  " & Err.Number & " " & Err.Description)

    End Function

    ''' <summary>
    ''' Unlike the image handlers, this one needs no selected image. It saves pending lineup
    ''' changes, then the search choices, then moves to Options.aspx.
    ''' </summary>
    Private Sub btnOptions_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOptions.Click
        '******************************************************************************
        ' Description:  This event is fired when the Options button is clicked.
        ' 
        ' Parameters:   
        ' 
        ' Returns:      
        '****************************************************************

        Const Success As Integer = 0

        Dim lErrorNumber As Integer
        Dim lSearchID As Integer
        Dim LineupPanelInfo As clsLineupPanelInfo
        Dim objSearch As PMSearchDB.clsPMSearchDB
        Dim objRecord As PMRecord.clsPMRecord
        Dim objRecordDB As PMRecordDB.clsPMRecordDB
        Dim LineupSearchMode As clsSearchMode
        Dim UserPreferences As clsUserPref
        Dim sErrorDescription As String

        ' Retrieve the user's preferences from the session variable.
        If Not (Me.Session.Item("User_Preferences") Is Nothing) Then
            UserPreferences = Session.Item("User_Preferences")
        Else
            SetErrorMessage("Unable to retrieve User Preferences.", True)
            Exit Sub
        End If

        ' Retrieve the St_ID from the search mode, so we'll have a valid value for the SearchModePrefs.St_ID
        ' If it's not set, the stored procedure will throw an error, and we won't be able to save the
        ' search mode choices.
        If Not (Me.Session.Item("SearchMode") Is Nothing) Then
            ' A missing search mode is allowed and passed on as Nothing. Only user preferences and
            ' lineup panel information are required.
            LineupSearchMode = Me.Session.Item("SearchMode")
        Else
            LineupSearchMode = Nothing
        End If

        ' Update the lineup record with any changes to the lineup images.
        If Not (Me.Session.Item("LineupPanelInfo") Is Nothing) Then
            LineupPanelInfo = Me.Session.Item("LineupPanelInfo")
        Else
            SetErrorMessage("Unable to retrieve lineup panel information.", True)
            Exit Sub
        End If
        ' An empty field means there are no pending lineup changes. When it has content, a failed
        ' update stops the handler before the search is saved.
        If txtLineupImagesInfo.Value.ToString <> "" Then
            lErrorNumber = UpdateLineupImages(txtLineupImagesInfo.Value.ToString, UserPreferences, LineupSearchMode, LineupPanelInfo, sErrorDescription)
            If lErrorNumber <> Success Then
                SetErrorMessage(sErrorDescription, True)
                Exit Sub
            End If
        End If

        UserPreferences = Nothing
        LineupSearchMode = Nothing
        ' Pending lineup changes are cleared once applied, so a re-posted page does not apply them
        ' a second time.
        txtLineupImagesInfo.Value = ""

        ' Save all of the search choices in case the user returns.
        lSearchID = CInt(Me.Session.Item("SearchID"))
        lErrorNumber = CreateSearch(Me.Session.Item("DSN"),
                                   Me.Session.Item("DBUserName"),
                                   Me.Session.Item("DBPassword"),
                                   Me.Session.Item("Site"),
                                   Me.Session.Item("SI_ID"),
                                   Me.Session.Item("UserName"),
                                   Me.Session.Item("Password"),
                                   objSearch,
                                   objRecordDB,
                                   objRecord,
                                   lSearchID,
                                   Me.Session.Item("D_ID"),
                                   Me.Session.Item("D_ID"),
                                   Me.Session.Item("D_ID"),
                                   sErrorDescription)
        If lErrorNumber <> Success Then
            SetErrorMessage(sErrorDescription, True)
            Exit Sub
        End If
        ' Session.Add replaces any existing SearchID entry.
        Me.Session.Add("SearchID", lSearchID)

        lErrorNumber = SaveSearchValues(Me.Session("DSN"),
                                   Me.Session("DBUserName"),
                                   Me.Session("DBPassword"),
                                   Me.Session.Item("Site"),
                                   Me.Session("UserName"),
                                   Me.Session("Password"),
                                   Me.Session("Language"),
                                   objRecordDB,
                                   objRecord,
                                   objSearch,
                                   txttempXMLData.Value.ToString,
                                   lSearchID,
                                   sErrorDescription)
        If lErrorNumber <> Success Then
            SetErrorMessage(sErrorDescription, True)
            Exit Sub
        End If

        ' Redirect to the options page.
        Response.Redirect("Options.aspx", True)
        Exit Sub

    End Sub

    ''' <summary>
    ''' This handler, btnZoom_Click and btnPrint_Click start the same way: they read the selection,
    ''' require user preferences and lineup panel information, and apply pending lineup changes, in
    ''' that order.
    ''' </summary>
    Private Sub btnDataImages_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnDataImages.Click
        '****************************************************************
        ' Routine:      btnDataImages_Click
        '
        ' Description:  This event is fired when the Images button is 
        '               clicked.  This routine redirects the user to 
        '               the Images page.  It needs a D_ID to find the 
        '               records.
        '
        ' Parameters:   sender - 
        '               e - 
        '
        ' Returns:      
        '****************************************************************

        Const Failure As Integer = 1
        Const Success As Integer = 0

        Dim D_ID As String
        Dim DB_Display_Level As clsDBLevel
        Dim ErrorDescription As String
        Dim ErrorNumber As Integer
        Dim ImageCollection As Collection
        Dim LineupPanelInfo As clsLineupPanelInfo
        Dim LineupSearchMode As clsSearchMode
        Dim O_ID As String
        Dim Panel As String
        Dim R_ID As String
        Dim UserPreferences As clsUserPref
        Dim strArr() As String

        ' Determine which image has been selected, i.e. which radio button.
        If txtSelectedO_ID.Value.ToString <> "" Then
            ' txtSelectedO_ID must hold "O_ID,Panel"; a value without a comma makes strArr(1)
            ' throw. The field is cleared at once so a later postback does not reuse this
            ' selection.
            strArr = txtSelectedO_ID.Value.Split(",")
            txtSelectedO_ID.Value = ""

            O_ID = strArr(0)
            Panel = strArr(1)

            ' Set the selected image value.
            ErrorNumber = Set_Selected_Image(O_ID, Panel)
            If ErrorNumber <> Success Then
                Exit Sub
            End If
        Else
            SetErrorMessage("No image selected.", False)
            Exit Sub
        End If

        ' Retrieve the user's preferences from the session variable.
        If Me.Session.Item("User_Preferences") IsNot Nothing Then
            UserPreferences = Me.Session.Item("User_Preferences")
        Else
            SetErrorMessage("Unable to retrieve User Preferences.", True)
            Exit Sub
        End If

        ' Retrieve the St_ID from the search mode, so we'll have a valid value for the SearchModePrefs.St_ID
        ' If it's not set, the stored procedure will throw an error, and we won't be able to save the
        ' search mode choices.
        If Me.Session.Item("SearchMode") IsNot Nothing Then
            LineupSearchMode = Me.Session.Item("SearchMode")
        Else
            LineupSearchMode = Nothing
        End If

        ' Update the lineup record with any changes to the lineup images.
        If Me.Session.Item("LineupPanelInfo") IsNot Nothing Then
            LineupPanelInfo = Me.Session.Item("LineupPanelInfo")
        Else
            SetErrorMessage("Unable to retrieve lineup panel information.", True)
            Exit Sub
        End If
        If txtLineupImagesInfo.Value.ToString <> "" Then
            ErrorNumber = UpdateLineupImages(txtLineupImagesInfo.Value.ToString, UserPreferences, LineupSearchMode, LineupPanelInfo, ErrorDescription)
            If ErrorNumber <> Success Then
                SetErrorMessage(ErrorDescription, True)
                Exit Sub
            End If
        End If

        UserPreferences = Nothing
        LineupSearchMode = Nothing
        txtLineupImagesInfo.Value = ""

        ' Retrieve the R_ID and D_ID of the record using the O_ID of the image selected by the user.
        ErrorNumber = Retrieve_R_ID_D_ID(O_ID, R_ID, D_ID)
        If ErrorNumber <> Success Then
            Exit Sub
        End If

        ' If the images belong to the other database and the "Use images from both databases..."
        ' option is chosen, we need to reset UseDB/WarpDB permissions, and set an indicator so
        ' we know whether or not we have changed them; otherwise, if the current record set is a
        ' result of a lineup search, and the user selects an image and clicks the Original Record
        ' button, the CheckUserDBLevel function (called from CheckUserRights) will NOT fail --
        ' and reset the original rights -- because there will be only one database in the database
        ' level collection.
        If Me.Session("D_ID") <> D_ID Then
            ' UserRightsFix is set to "ON" before the result is checked, so the flag is recorded
            ' even when CheckUserRights fails and the handler exits.
            ErrorNumber = CheckUserRights(D_ID)
            Me.Session("UserRightsFix") = "ON"
            If ErrorNumber <> Success Then
                Exit Sub
            End If
        End If

        DB_Display_Level = New clsDBLevel
        ' Set the Object properties needed.
        DB_Display_Level.D_ID = D_ID
        DB_Display_Level.R_ID = R_ID
        DB_Display_Level.Top_D_ID = D_ID
        DB_Display_Level.Top_R_ID = R_ID
        DB_Display_Level.DisplayType = "DataImages"
        DB_Display_Level.ReturnPage = "Lineup"

        ' Add the object to the collection, and save it in the
        ' session variable.
        ImageCollection = New Collection()
        ' The collection holds exactly one display level, keyed by its D_ID. Session.Add replaces
        ' any collection an earlier page saved under the same name.
        ImageCollection.Add(DB_Display_Level, DB_Display_Level.D_ID)
        Me.Session.Add("DB_Display_Level", ImageCollection)

        ' Redirect to the Record Images Page.
        Response.Redirect("DataImage.aspx?R_ID=" & StripBrackets(R_ID) & "&D_ID=" & StripBrackets(D_ID) & "&ReturnPage=Lineup.aspx")
        ' Response.Redirect ends the response, so this line is not reached after a successful
        ' redirect.
        Exit Sub

    End Sub


    Private Sub btnZoom_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnZoom.Click
        '****************************************************************
        ' Routine:      btnZoom_Click
        '
        ' Description:  This event is fired when the Zoom button is 
        '               clicked.  This routine redirects the user to 
        '               the Zoom page.
        '
        ' Parameters:   sender - 
        '               e - 
        '
        ' Returns:      
        '****************************************************************

        Const Failure As Integer = 1
        Const Success As Integer = 0

        Dim I As Integer
        Dim D_ID As String
        Dim DB_Display_Level As clsDBLevel
        Dim ErrorDescription As String
        Dim ErrorNumber As Integer
        Dim ImageCollection As Collection
        Dim LineupImage As clsLineupImage
        Dim LineupPanelInfo As clsLineupPanelInfo
        Dim LineupSearchMode As clsSearchMode
        Dim O_ID As String
        Dim Panel As String
        Dim R_ID As String
        Dim UserPreferences As clsUserPref
        Dim ZoomO_ID As String
        Dim strArr() As String


        ' Determine which image has been selected, i.e. which radio button.
        If txtSelectedO_ID.Value.ToString <> "" Then
            strArr = txtSelectedO_ID.Value.Split(",")
            txtSelectedO_ID.Value = ""

            O_ID = strArr(0)
            Panel = strArr(1)

            ' Set the selected image value.
            ErrorNumber = Set_Selected_Image(O_ID, Panel)
            If ErrorNumber <> Success Then
                Exit Sub
            End If
        Else
            SetErrorMessage("No image selected.", False)
            Exit Sub
        End If

        ' Retrieve the user's preferences from the session variable.
        If Me.Session.Item("User_Preferences") IsNot Nothing Then
            UserPreferences = Me.Session.Item("User_Preferences")
        Else
            SetErrorMessage("Unable to retrieve User Preferences.", True)
            Exit Sub
        End If

        ' Retrieve the St_ID from the search mode, so we'll have a valid value for the SearchModePrefs.St_ID
        ' If it's not set, the stored procedure will throw an error, and we won't be able to save the
        ' search mode choices.
        If Me.Session.Item("SearchMode") IsNot Nothing Then
            LineupSearchMode = Me.Session.Item("SearchMode")
        Else
            LineupSearchMode = Nothing
        End If

        ' Update the lineup record with any changes to the lineup images.
        If Me.Session.Item("LineupPanelInfo") IsNot Nothing Then
            LineupPanelInfo = Me.Session.Item("LineupPanelInfo")
        Else
            SetErrorMessage("Unable to retrieve lineup panel information.", True)
            Exit Sub
        End If
        If txtLineupImagesInfo.Value.ToString <> "" Then
            ErrorNumber = UpdateLineupImages(txtLineupImagesInfo.Value.ToString, UserPreferences, LineupSearchMode, LineupPanelInfo, ErrorDescription)
            If ErrorNumber <> Success Then
                SetErrorMessage(ErrorDescription, True)
                Exit Sub
            End If
        End If

        ' Determine if the selected image was a manipulated image.  If so, we must zoom
        ' into the original image.  This is necessary because we can't update the 
        ' manipulated image.
        ZoomO_ID = O_ID
        ImageCollection = LineupPanelInfo.TableDef.ImageCollection
        ' The loop does not stop at the first match. If several images share the O_ID, the last
        ' one with a ManipulatedO_ID decides the zoom target. Only the lineup panel's images are
        ' searched, not the review panel's.
        For I = 1 To ImageCollection.Count
            LineupImage = ImageCollection(I)
            If LineupImage.O_ID = O_ID Then
                If Len(LineupImage.ManipulatedO_ID) > 0 Then
                    ZoomO_ID = LineupImage.ManipulatedO_ID
                End If
            End If
        Next

        UserPreferences = Nothing
        LineupSearchMode = Nothing
        txtLineupImagesInfo.Value = ""

        ' Retrieve the R_ID and D_ID of the record using the O_ID of the image to zoom into.
        ErrorNumber = Retrieve_R_ID_D_ID(ZoomO_ID, R_ID, D_ID)
        If ErrorNumber <> Success Then
            ' Unlike the other handlers, a failed lookup does not stop the zoom. D_ID falls back
            ' to the session database and R_ID stays unset.
            D_ID = Me.Session.Item("D_ID")
        End If

        DB_Display_Level = New clsDBLevel
        ' Set the Object properties needed.
        DB_Display_Level.D_ID = D_ID
        DB_Display_Level.R_ID = R_ID
        ' The stored O_ID is ZoomO_ID, so it differs from the selected O_ID whenever a
        ' ManipulatedO_ID was found.
        DB_Display_Level.O_ID = ZoomO_ID
        DB_Display_Level.ReturnPage = "Lineup"

        ' Add the object to the collection, and save it in the
        ' session variable.
        ImageCollection = New Collection()
        ImageCollection.Add(DB_Display_Level, DB_Display_Level.D_ID)
        Me.Session.Add("DB_Display_Level", ImageCollection)

        ' Redirect the user to the Zoom page.
        Response.Redirect("Zoom.aspx", True)
        Exit Sub

    End Sub

    Private Sub btnPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnPrint.Click
        '****************************************************************
        ' Routine:      btnPrint_Click
        '
        ' Description:  This routine handles the click event of the 
        '               print button.  It retrieves ALL of the images 
        '               associated with the record because the print 
        '               page allows the user to determine which to print.
        '
        ' Parameters:   sender - 
        '               e - 
        '
        ' Returns:      
        '****************************************************************

        Const Failure As Integer = 1
        Const Success As Integer = 0

        Dim D_ID As String
        Dim DB_Display_Level As clsDBLevel
        Dim ErrorDescription As String
        Dim ErrorNumber As Integer
        Dim ImageCollection As Collection
        Dim LineupPanelInfo As clsLineupPanelInfo
        Dim LineupSearchMode As clsSearchMode
        Dim O_ID As String
        Dim Panel As String
        Dim R_ID As String
        Dim UserPreferences As clsUserPref
        Dim strArr() As String

        ' Determine which image has been selected, i.e. which radio button.
        If txtSelectedO_ID.Value.ToString <> "" Then
            strArr = txtSelectedO_ID.Value.Split(",")
            txtSelectedO_ID.Value = ""

            O_ID = strArr(0)
            Panel = strArr(1)

            ' Set the selected image value.
            ErrorNumber = Set_Selected_Image(O_ID, Panel)
            If ErrorNumber <> Success Then
                Exit Sub
            End If
        Else
            SetErrorMessage("No image selected.", False)
            Exit Sub
        End If

        ' Retrieve the user's preferences from the session variable.
        If Me.Session.Item("User_Preferences") IsNot Nothing Then
            UserPreferences = Me.Session.Item("User_Preferences")
        Else
            SetErrorMessage("Unable to retrieve User Preferences.", True)
            Exit Sub
        End If

        ' Retrieve the St_ID from the search mode, so we'll have a valid value for the SearchModePrefs.St_ID
        ' If it's not set, the stored procedure will throw an error, and we won't be able to save the
        ' search mode choices.
        If Me.Session.Item("SearchMode") IsNot Nothing Then
            LineupSearchMode = Me.Session.Item("SearchMode")
        Else
            LineupSearchMode = Nothing
        End If

        ' Update the lineup record with any changes to the lineup images.
        If Me.Session.Item("LineupPanelInfo") IsNot Nothing Then
            LineupPanelInfo = Me.Session.Item("LineupPanelInfo")
        Else
            SetErrorMessage("Unable to retrieve lineup panel information.", True)
            Exit Sub
        End If
        If txtLineupImagesInfo.Value.ToString <> "" Then
            ErrorNumber = UpdateLineupImages(txtLineupImagesInfo.Value.ToString, UserPreferences, LineupSearchMode, LineupPanelInfo, ErrorDescription)
            If ErrorNumber <> Success Then
                SetErrorMessage(ErrorDescription, True)
                Exit Sub
            End If
        End If

        UserPreferences = Nothing
        LineupSearchMode = Nothing
        txtLineupImagesInfo.Value = ""

        ' Retrieve the R_ID and D_ID of the record using the O_ID of the image selected by the user.
        ErrorNumber = Retrieve_R_ID_D_ID(O_ID, R_ID, D_ID)
        If ErrorNumber <> Success Then
            Exit Sub
        End If

        DB_Display_Level = New clsDBLevel
        ' Set the Object properties needed.
        DB_Display_Level.D_ID = D_ID
        DB_Display_Level.R_ID = R_ID
        DB_Display_Level.O_ID = O_ID
        DB_Display_Level.ReturnPage = "Lineup"
        DB_Display_Level.PrintReturnPage = "Lineup"

        ' Retrieve the images for the print routine.
        ErrorNumber = Retrieve_Record_Images(D_ID, R_ID, O_ID, DB_Display_Level.ImageOffset)
        ' On failure the handler exits without storing the display level or redirecting, so the
        ' print page is never reached with an incomplete image set.
        If ErrorNumber <> Success Then
            Exit Sub
        End If

        ' Add the object to the collection, and save it in the
        ' session variable.
        ImageCollection = New Collection()
        ImageCollection.Add(DB_Display_Level, DB_Display_Level.D_ID)
        Me.Session.Add("DB_Display_Level", ImageCollection)

        ' Set the print type.
        Me.Session.Add("PrintType", "WebDataImage")

        ' Goto print page.
        Response.Redirect("Print.aspx?PrintReturnPage=Lineup&PrintType=WebDataImage&D_ID=" & StripBrackets(D_ID) & "&R_ID=" & StripBrackets(R_ID) & "&O_ID1=" & StripBrackets(O_ID), True)
        Exit Sub

    End Sub

    Private Sub btnSimilarImages_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSimilarImages.Click
        btnSimilarImages_ClickLl()
    End Sub
    Private Sub btnSimilarImages_ClickLl()
        '****************************************************************
        ' Routine:      btnSimilarImages_ClickLl
        '
        ' Description:  This routine is called when the similar images
        '               button is clicked.  It retrieves similar 
        '               images for the selected image.
        '
        ' Parameters:   
        '
        ' Returns:      
        '****************************************************************

        Const Failure As Integer = 1
        Const Success As Integer = 0

        Dim ErrorDescription As String
        Dim UpdateErrorDescription As String
        Dim ErrorNumber As Integer
        Dim FullView As Boolean
        Dim ImageCategory_C_ID As String
        Dim ImageCategories As String  ' Holds the list of Matched image categories for an image.
        Dim LineupPanelInfo As clsLineupPanelInfo
        Dim LineupSearchMode As clsSearchMode
        Dim O_ID As String
        Dim UserPreferences As clsUserPref
        Dim strArr() As String

        ' Save FullView indicator.
        If Not (Me.Session.Item("ReviewPanelInfo") Is Nothing) Then
            LineupPanelInfo = Me.Session.Item("ReviewPanelInfo")
            ' FullView must be read here, before ReviewPanelInfo is removed below. The new review
            ' panel copies this value, and it is False when there was no earlier review panel.
            FullView = LineupPanelInfo.FullView
        Else
            FullView = False
        End If

        ' Remove the original lineup images.
        If Not (Me.Session.Item("OrigReviewPanelInfo") Is Nothing) Then
            ' Both review entries are removed before any check that can fail. After an early exit
            ' from this routine, the session holds no review panel until a similar images search
            ' succeeds.
            Me.Session.Remove("OrigReviewPanelInfo")
        End If

        ' Remove the current review images.
        If Not (Me.Session.Item("ReviewPanelInfo") Is Nothing) Then
            Me.Session.Remove("ReviewPanelInfo")
        End If

        ' Retrieve the user's preferences from the session variable.
        If Not (Me.Session.Item("User_Preferences") Is Nothing) Then
            UserPreferences = Me.Session.Item("User_Preferences")
        Else
            SetErrorMessage("Unable to retrieve User Preferences.", True)
            Exit Sub
        End If

        ' Retrieve the St_ID from the search mode, so we'll have a valid value for the SearchModePrefs.St_ID
        ' If it's not set, the stored procedure will throw an error, and we won't be able to save the
        ' search mode choices.
        If Not (Me.Session.Item("SearchMode") Is Nothing) Then
            LineupSearchMode = Me.Session.Item("SearchMode")
        Else
            LineupSearchMode = Nothing
        End If

        ' Update the lineup record with any changes to the lineup images.
        If Not (Me.Session.Item("LineupPanelInfo") Is Nothing) Then
            LineupPanelInfo = Me.Session.Item("LineupPanelInfo")
        Else
            SetErrorMessage("Unable to retrieve lineup panel information.", True)
            Exit Sub
        End If
        If txtLineupImagesInfo.Value.ToString <> "" Then
            ErrorNumber = UpdateLineupImages(txtLineupImagesInfo.Value.ToString, UserPreferences, LineupSearchMode, LineupPanelInfo, UpdateErrorDescription)
            If ErrorNumber <> Success Then
                SetErrorMessage(UpdateErrorDescription, True)
                Exit Sub
            End If
        End If

        UserPreferences = Nothing
        txtLineupImagesInfo.Value = ""

        ' Determine which image has been selected, i.e. which radio button.
        If txtSelectedO_ID.Value.ToString <> "" Then
            ' Only the O_ID part is read here, so no Panel part is needed. An empty first part, as
            ' in ",Review", is reported as no selection.
            strArr = txtSelectedO_ID.Value.Split(",")
            txtSelectedO_ID.Value = ""

            O_ID = strArr(0)
            If O_ID.Length <= 0 Then
                SetErrorMessage("No Image selected.", False)
                Exit Sub
            End If
        Else
            SetErrorMessage("No Image selected.", False)
            Exit Sub
        End If

        ' Retrieve Matched Image categories for the selected image.
        ImageCategory_C_ID = lstCategories.SelectedItem.Value.ToString
        ' lstCategories must have a selected item; an empty value means no category filter.
        If ImageCategory_C_ID <> "" Then
            ErrorNumber = Retrieve_ImageCategory(Me.Session.Item("DSN"), Me.Session.Item("DBUserName"), Me.Session.Item("DBPassword"), Me.Session.Item("Site"), Me.Session.Item("UserName"), Me.Session.Item("Password"), ImageCategory_C_ID, ImageCategories, ErrorDescription)
            If ErrorNumber <> Success Then
                SetErrorMessage(ErrorDescription, True)
                Exit Sub
            End If
        End If
        ' ImageCategories is filled only when a category is chosen; otherwise it stays Nothing.
        ' The matched category list is what gets passed on, not the list box value.
        ErrorNumber = Retrieve_SimilarImages(O_ID, ImageCategories, FullView)
        ' SimilarSearch is set only after the search succeeded; a failure leaves any earlier value
        ' untouched.
        If ErrorNumber <> Success Then
            Exit Sub
        End If


        ' Indicate that a similar images search is to be performed.
        Me.Session.Add("SimilarSearch", True)

    End Sub

    ''' <summary>
    ''' ImageCategory_C_ID receives the matched category list from the caller, not the list box
    ''' value.
    ''' </summary>
    Private Function Retrieve_SimilarImages(ByVal O_ID As String,
                                            ByVal ImageCategory_C_ID As String,
                                            ByVal FullViewStatus As Boolean) As Integer

        '****************************************************************
        ' Routine:      Retrieve_SimilarImages
        '
        ' Description:  
        '
        ' Parameters:   O_ID - Image ID of image that we are searching 
        '                      for similar images.
        '               ImageCategory_C_ID - 
        '               FullView - 
        '
        ' Returns:      > 0 - Failure
        '               0 - Success
        '****************************************************************

        Const Failure As Integer = 1
        Const Success As Integer = 0

        On Error GoTo ErrorHandler

        Dim D_ID As String
        Dim R_ID As String
        Dim SearchDB As PMSearchDB.clsPMSearchDB
        Dim SearchID As Integer
        Dim SelectObjectDB As PMObjectDB.clsPMObjectDB

        Retrieve_SimilarImages = Failure

        ' Create DB object.
        SelectObjectDB = New PMObjectDB.clsPMObjectDB
        With SelectObjectDB
            .DSN = Me.Session.Item("DSN")
            .DBUserName = Me.Session.Item("DBUserName")
            .DBPassword = Me.Session.Item("DBPassword")
            .Site = Me.Session.Item("Site")
            .UserName = Me.Session.Item("UserName")
            .Password = Me.Session.Item("Password")

            ' Retrieve the R_ID/D_ID for the image.
            If .RetrieveR_ID_D_ID(O_ID, R_ID, D_ID) <> Success Then
                SetErrorMessage(SelectObjectDB.LastError.ToString, True)
                Exit Function
            End If

        End With

        ' Check that R_ID/D_ID is for the current database.
        If StripBrackets(D_ID) <> StripBrackets(Me.Session.Item("D_ID")) Then
            ' StripBrackets is applied to both sides, so a bracketed and an unbracketed form of
            ' the same ID count as equal. Only images from the current database can start a
            ' similar images search.
            SetErrorMessage("The similar images option is not supported for images from other databases.", False)
            Exit Function
        End If

        ' Create DB object.
        SearchDB = New PMSearchDB.clsPMSearchDB
        With SearchDB
            .DSN = Me.Session.Item("DSN")
            .DBUserName = Me.Session.Item("DBUserName")
            .DBPassword = Me.Session.Item("DBPassword")
            .Site = Me.Session.Item("Site")
            .UserName = Me.Session.Item("UserName")

            ' Now we must associate the look like categories with the search.
            ' Get the SearchID if it exists.
            If Not (Me.Session.Item("SearchID") Is Nothing) Then
                SearchID = CInt(Me.Session.Item("SearchID"))
            Else
                ' Create new empty search.
                If SearchID = Nothing Then
                    ' SearchID is still 0 here because it has only been declared, so this test
                    ' always passes. A new search is therefore created whenever the session holds
                    ' no SearchID, and its ID is stored so later calls reuse it.
                    If .Create(D_ID, SearchID) <> Success Then
                        SetErrorMessage(SearchDB.LastError.ToString, True)
                        Exit Function
                    Else
                        Me.Session.Add("SearchID", SearchID)
                    End If
                End If
            End If

            ' Associate look like categories with the search.
            If .LookLike(SearchID, R_ID) <> Success Then
                ' LookLike links the selected image's record to the search, so it needs the
                ' SearchID found or created above and must run before Similar_SearchDB.
                SetErrorMessage(SearchDB.LastError.ToString, True)
                Exit Function
            End If

            ' Now retrieve the similar images.
            If Similar_SearchDB(SearchDB, ImageCategory_C_ID, SearchID, FullViewStatus) <> Success Then
                Exit Function
            End If

        End With

        Retrieve_SimilarImages = Success
        Exit Function

ErrorHandler:
        Throw New System.Exception("Error searching for similar images:  " & Err.Number & " " & Err.Description)

    End Function


    ''' <summary>
    ''' This routine builds a fresh Review panel from the chosen search. SearchDB is used only on
    ''' the SQL path; the custom search and index server paths use their own objects.
    ''' </summary>
    Private Function Similar_SearchDB(ByRef SearchDB As PMSearchDB.clsPMSearchDB, ByVal ImageCategory_C_ID As String, ByVal SearchID As Integer, ByVal FullViewStatus As Boolean) As Integer
        '****************************************************************
        ' Routine:      Similar_SearchDB
        '
        ' Description:  This routine calls the stored procedure to retrieve 
        '               the similar images collection.
        '
        ' Parameters:   SearchDB - Reference to search database object.
        '               ImageCategory_C_ID - C_ID of Image Category to search on.
        '               SearchID - Search object to use.
        '               FullView - 
        '
        ' Returns:      > 0 - Failure
        '               0 - Success
        '****************************************************************

        Const Failure As Integer = 1
        Const Success As Integer = 0

        On Error GoTo ErrorHandler

        Dim lResultsLastPage As String
        Dim lResultsMatches As String
        Dim sError As String

        Dim lError As Integer
        Dim LineupPanelInfo As clsLineupPanelInfo
        Dim UserPreferences As clsUserPref
        Dim sArrOIDs() As String
        Dim sArrRIDs() As String

        Similar_SearchDB = Failure

        ' Retrieve the user's preferences from the session variable.
        If Not (Me.Session.Item("User_Preferences") Is Nothing) Then
            UserPreferences = Me.Session.Item("User_Preferences")
        Else
            SetErrorMessage("Unable to retrieve User Preferences.", True)
            Exit Function
        End If

        ' Create the new lineup panel information.
        LineupPanelInfo = New clsLineupPanelInfo

        ' Indicate first set.
        LineupPanelInfo.CurrentPage = 1

        ' Save rows and cols in the table def.
        LineupPanelInfo.TableDef = New clsImageTableDef
        ' Rows and Cols come from the Review preferences because this panel is the Review panel.
        With LineupPanelInfo.TableDef
            .Panel = "Review"
            .Rows = UserPreferences.Review_Rows
            .Cols = UserPreferences.Review_Cols
        End With

        LineupPanelInfo.FullView = FullViewStatus

        ' Retrieve the custom search that was selected.
        If lstCustomSearch.SelectedItem.Value.ToString <> "" Then
            ' A custom search takes precedence over the category and index server paths. This
            ' branch only records the procedure, search object and categories; no results are
            ' fetched here.
            Dim procedureName As String = ""

            lError = Retrieve_CustomSearchInfo(Me.Session.Item("DSN"), Me.Session.Item("DBUserName"), Me.Session.Item("DBPassword"), Me.Session.Item("Site"), Me.Session.Item("D_ID"), lstCustomSearch.SelectedItem.Value.ToString, procedureName, sError)
            If lError <> Success Then
                SetErrorMessage(sError, True)
                Exit Function
            End If
            ' Create the new CDB object and assign variables.
            Dim CustomSearchDB As New PMSearchCDB.clsPMSearchCDB
            With CustomSearchDB
                .DSN = Me.Session.Item("DSN")
                .DBUserName = Me.Session.Item("DBUserName")
                .DBPassword = Me.Session.Item("DBPassword")
                .Site = Me.Session.Item("Site")
                .UserName = Me.Session.Item("UserName")
            End With

            LineupPanelInfo.SearchType = "CustomSearch"
            LineupPanelInfo.SearchObject = CustomSearchDB
            LineupPanelInfo.ImageCategoryC_ID = ImageCategory_C_ID
            LineupPanelInfo.SearchProc = procedureName
            LineupPanelInfo.CustomSearchID = lstCustomSearch.SelectedItem.Value.ToString
        Else
            Dim currentDID As String = Me.Session.Item("D_ID")
            ' Check the search type for this lineup, IF the search type is IS then
            ' retrieve the matched categories.
            If UserPreferences.SearchType = SearchTypes.IndexServer Then
                ' The index server path stores Matches and Universe but no image collection or
                ' LastPage. The SQL path below fills those instead.
                Dim ISGroup As PMISGroup.clsPMISGroup
                Dim strTemp As String
                ISGroup = New PMISGroup.clsPMISGroup
                With ISGroup
                    .DSN = Me.Session.Item("DSN")
                    .DBUserName = Me.Session.Item("DBUserName")
                    .DBPassword = Me.Session.Item("DBPassword")
                    .Site = Me.Session.Item("Site")
                    .UserName = Me.Session.Item("UserName")
                    .Password = Me.Session.Item("Password")
                    .D_ID = CStr(currentDID)

                    ' Retrieve the group categories and initialize the ISGroup members.
                    lError = .Init()
                End With
                If lError <> Success Then
                    SetErrorMessage(ISGroup.LastError, True)
                    ISGroup = Nothing
                    Exit Function
                End If

                ' Retrieve the search results using the user selected category.
                If lstCategories.SelectedItem.Value.ToString <> "" Then
                    ' The raw list value and the matched categories are both passed to
                    ' CalculateCategory.
                    strTemp = lstCategories.SelectedItem.Value.ToString


                    lError = ISGroup.CalculateCategory(SearchID, strTemp, ImageCategory_C_ID, lResultsMatches, lResultsLastPage)

                    If lError <> Success Then
                        ISGroup = Nothing
                        Exit Function
                    End If
                Else

                    ' Retrieve the search results.
                    lError = ISGroup.CalculateImage(SearchID, lResultsMatches, lResultsLastPage)

                    If lError <> Success Then
                        ISGroup = Nothing
                        Exit Function
                    End If
                End If

                LineupPanelInfo.SearchType = "IndexServer"
                LineupPanelInfo.SearchObject = ISGroup
                LineupPanelInfo.ImageCategoryC_ID = ImageCategory_C_ID
                LineupPanelInfo.Matches = lResultsMatches
                LineupPanelInfo.Universe = lResultsLastPage

            Else


                ' Retrieve the search results.
                If lstCategories.SelectedItem.Value.ToString <> "" Then
                    lError = SearchDB.RetrieveObjByCat(SearchID, (ImageCategory_C_ID), sArrOIDs, sArrRIDs, lResultsMatches)
                    If lError <> Success Then
                        SetErrorMessage(SearchDB.LastError.ToString, True)
                        Exit Function
                    End If
                Else
                    lError = SearchDB.RetrieveObj(SearchID, sArrOIDs, sArrRIDs, lResultsMatches)
                    If lError <> Success Then
                        SetErrorMessage(SearchDB.LastError.ToString, True)
                        Exit Function
                    End If
                End If
                ' lResultsMatches is a String, so this comparison converts it to a number. Zero
                ' matches stop here, and no review panel is saved.
                If lResultsMatches < 1 Then
                    SetErrorMessage("No matches.", False)
                    Exit Function
                End If

                ' Fill the collection with clsLineupImage objects.
                lError = Fill_Collection(sArrOIDs,
                                         sArrRIDs,
                                         lResultsMatches,
                                         LineupPanelInfo.ImageCollection,
                                         sError)

                If lError <> Success Then
                    SetErrorMessage(sError, True)
                    Exit Function
                End If

                lError = Calculate_LastPage(lResultsMatches, UserPreferences.Review_Rows, UserPreferences.Review_Cols, lResultsLastPage, sError)
                If lError <> Success Then
                    SetErrorMessage(sError, True)
                    Exit Function
                End If

                LineupPanelInfo.SearchType = "SQLSearch"
                LineupPanelInfo.LastPage = lResultsLastPage
                LineupPanelInfo.Matches = lResultsMatches
            End If
        End If

        ' Save the new lineup panel information into a session variable.
        Me.Session.Add("ReviewPanelInfo", LineupPanelInfo)

        ' Reaching here means ReviewPanelInfo was stored. Every earlier exit leaves the session
        ' without a review panel, because the caller already removed it.
        Similar_SearchDB = Success
        Exit Function

ErrorHandler:
        Throw New System.Exception("Error retrieving similar images:  " & Err.Number & " " & Err.Description)

    End Function

    Private Sub btnInsertCandidateSimilar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnInsertCandidateSimilar.Click
        ' The insert candidate button runs the same similar images search as the Similar Images
        ' button.
        btnSimilarImages_Click(sender, e)
    End Sub
End Class
