' Builds, stores and reloads photo lineups for a web session. It renders a grid of lineup images
' as HTML table cells, merges the cell state the client posts back into clsLineupImage objects,
' and saves, loads, checks and deletes the object collections that hold them through the PM
' database classes. Images live in VB Collections keyed by the string form of their Position, and
' each image carries a Status: UpdateLineupImages marks posted cells Insert or Delete, Save_Lineup
' writes those and resets them to None, and GenerateImageTable draws Delete entries as blanks.
' Retrieve_Lineup_Info fills either the lineup panel or a review panel, and a review panel gets
' its candidates from a SQL, IndexServer or custom search, which GetIndexServerPage and
' GetCustomSearchPage then page through. Most functions preset a failure code, report problems
' through a ByRef ErrorMsg, and set the success code only on their normal exit.
Imports FacialRecognition.clsColumns
Imports System.Web.UI.HtmlControls
Imports PMObjectCategory
Imports PMCodes
Imports PMRecord
Imports PMSearchCDB
Imports PMXML
Imports PMLink
Imports PMSelectAct
Imports PMSrchCustom
Imports PMObjCollDB
Imports PMObjectDB
Imports PMRecordDB
Imports PMSearchDB
Imports PMFRDB
Imports FacialRecognition.modGlobalConstants
Imports System.Web.UI.WebControls
Imports PMLogDB
Imports FacialRecognition.modColumns
Imports System.Text
Module modLineupFunctions
    ''' <summary>
    ''' Rebuilds ImageTableClass.ImageTable from its ImageCollection, one cell per grid slot, and
    ''' returns TABLE_SUCCESS only when every slot has been rendered. A failed link lookup or view
    ''' log returns TABLE_ERROR partway through and leaves the rows built so far in the table. With
    ''' DisplayData, each image row is followed by a row of FillLineupData tables for the same
    ''' images. Items are read with an Integer index, which a VB Collection treats as a 1-based
    ''' ordinal rather than a key, so cells follow insertion order.
    ''' </summary>
    Public Function GenerateImageTable(ByVal DSN As String, ByVal DBUserName As String, ByVal DBPassword As String, ByVal Site As String, ByVal SI_ID As String, ByVal UserName As String, ByVal Password As String, ByVal D_ID As String, ByVal View As Integer, ByRef ImageTableClass As clsImageTableDef, ByVal LogView As Boolean, ByVal Workstation As String, ByRef ErrorMsg As String, Optional ByRef DisplayData As Boolean = False) As Integer
        On Error GoTo lGenerateImageTableErr

        Dim r, c As Integer
        Dim UpperRow As Integer
        Dim Row As HtmlTableRow
        Dim Cell As HtmlTableCell
        Dim ImageID As String
        Dim LinkVal As String
        Dim Image As clsLineupImage
        Dim Style As String
        Dim ImageSource As String
        Dim iImagePosition, iTempImageTablePosition As Integer
        Dim ManipulatedO_ID As String
        Dim BorderStyle As String
        Dim SpecificMugViewUnavailable As Boolean
        Dim Criminal_O_ID As String
        Dim PMRetVal As Integer
        Dim NewImage() As Byte

        Dim clsImageDisplay As clsImageDisplay

        ' Preset to the error code because the handler at lGenerateImageTableErr only fills
        ' ErrorMsg and does not set a return value of its own.
        GenerateImageTable = TABLE_ERROR

        ' The ImageDisplay helper comes from session state. If it is missing, the first call to
        ' its ImageSource method raises, and the handler turns that into TABLE_ERROR.
        clsImageDisplay = System.Web.HttpContext.Current.Session("ImageDisplay")

        ' Clearing first lets the same table object be regenerated on every request without
        ' keeping the rows from the last build.
        ImageTableClass.ImageTable.Rows.Clear()

        ' The position is the 1-based ordinal of the image for the next cell, and it carries over
        ' from row to row. It also numbers the img element ids Image1, Image2 and so on.
        iTempImageTablePosition = 1
        UpperRow = ImageTableClass.Rows
        ' Doubling the row count makes room for an information row under every image row. Example:
        ' a 2 x 3 grid becomes 4 table rows, and rows 2 and 4 hold the data.
        If DisplayData Then
            UpperRow = UpperRow * 2
        End If
        For r = 1 To UpperRow
            Row = New HtmlTableRow()
            ImageTableClass.ImageTable.Rows.Add(Row)
            ' On a data row the position is rewound by one row width so that the data cells line
            ' up with the images just drawn. Example with 3 columns: row 1 uses positions 1 to 3
            ' and leaves 4; row 2 rewinds to 1 and covers 1 to 3 again; row 3 covers 4 to 6.
            If r Mod 2 = 0 And DisplayData Then
                iTempImageTablePosition = iTempImageTablePosition - ImageTableClass.Cols
            End If
            ' Every cell starts with the emptyCell class and a blank image object, so slots past
            ' the end of the collection render as placeholders.
            For c = 1 To ImageTableClass.Cols
                Cell = New HtmlTableCell()
                Cell.NoWrap = True
                Cell.Align = "left"
                Cell.Attributes.Add("class", "emptyCell")
                Image = New clsLineupImage

                If ImageTableClass.ImageCollection IsNot Nothing Then
                    ' Positions above Count keep the blank clsLineupImage created above rather
                    ' than raising an index error.
                    If iTempImageTablePosition <= ImageTableClass.ImageCollection.Count Then
                        Image = ImageTableClass.ImageCollection(iTempImageTablePosition)
                    End If
                End If

                If r Mod 2 = 0 And DisplayData Then
                    ' This is a row of data.
                    If ImageTableClass.ImageCollection IsNot Nothing Then
                        If iTempImageTablePosition <= ImageTableClass.ImageCollection.Count Then
                            Image = ImageTableClass.ImageCollection(iTempImageTablePosition)

                        End If
                    End If
                    ' Data cells are filled only when the image has an O_ID. A cell whose image
                    ' has none, and any empty slot, stays empty.
                    If Len(Image.O_ID) > 0 Then
                        Cell.Controls.Add(FillLineupData(DSN, DBUserName, DBPassword, Site, SI_ID,
                         UserName, Password, Image.O_ID))
                    End If
                Else
                If ImageTableClass.ImageCollection IsNot Nothing Then
                    ' Only slots that hold some image id and are not marked Delete get a real
                    ' picture. Delete entries stay in the collection until Save_Lineup drops them,
                    ' and until then they render as blanks.
                    If (Len(Image.InsertedO_ID) > 0 Or Len(Image.O_ID) > 0) And Image.Status <> "Delete" Then

                        ' Selection takes precedence over candidacy, so a selected candidate gets
                        ' the blue groove border and not the red one.
                        If Image.Selected Then
                            Style = "display:block; border-right: 2px groove #33ccff; border-left: 2px groove #33ccff; border-top: 2px groove #33ccff; border-bottom: 2px groove #33ccff;"
                        ElseIf Image.Candidate = 1 Then
                            Style = "display:block; border-right: 2px groove red; border-left: 2px groove red; border-top: 2px groove red; border-bottom: 2px groove red;"
                        Else
                            Style = "display:block; border-right: 2px solid #515659; border-left: 2px solid #515659; border-top: 2px solid #515659; border-bottom: 2px solid #515659;"
                        End If
                        ' Inserted images carry no link value. For the rest, the link is looked up
                        ' through the panel's D_ID, and a failed lookup aborts the whole table.
                        If Len(Image.InsertedO_ID) > 0 Then
                            LinkVal = ""
                        Else
                            PMRetVal = Retrieve_Link(DSN, DBUserName, DBPassword, Site, UserName, Password, D_ID, Image.O_ID, LinkVal, ErrorMsg)
                            If PMRetVal Then
                                Return TABLE_ERROR
                            End If
                        End If


                        ' The picture shown prefers the manipulated copy, then the inserted image,
                        ' and only then the original O_ID.
                        If Len(Image.ManipulatedO_ID) > 0 Then
                            ImageID = Image.ManipulatedO_ID
                        ElseIf Len(Image.InsertedO_ID) > 0 Then
                            ImageID = Image.InsertedO_ID
                        Else
                            ImageID = Image.O_ID
                        End If
                        SpecificMugViewUnavailable = False

                        ' When image blocking is on, the original object is fetched to test
                        ' whether its image exists. An inserted image with no manipulation has no
                        ' original to test, so it is never blocked.
                        If System.Web.HttpContext.Current.Session("ImageBlockInLineup") = "ON" Then
                            If Len(Image.ManipulatedO_ID) > 0 Then
                                Criminal_O_ID = Image.O_ID
                            Else
                                If Len(Image.InsertedO_ID) > 0 Then
                                    Criminal_O_ID = ""
                                Else
                                    Criminal_O_ID = Image.O_ID
                                End If
                            End If

                            ' Retrieve_Image reports a missing image with exactly the text 'Image
                            ' not found.', and only that message marks the view as blocked. Any
                            ' other failure leaves the flag False, and the image is shown as
                            ' usual.
                            If Len(Criminal_O_ID) > 0 Then
                                PMRetVal = Retrieve_Image(DSN,
                                                         DBUserName,
                                                         DBPassword,
                                                         Site,
                                                         UserName,
                                                         Criminal_O_ID,
                                                         NewImage,
                                                         ErrorMsg)
                                If PMRetVal <> 0 Then
                                    If ErrorMsg = "Image not found." Then
                                        SpecificMugViewUnavailable = True
                                    End If
                                End If
                            End If
                        End If

                        ' A blocked view shows a fixed placeholder graphic, but the cell
                        ' attributes written below still carry the real ids.
                        If SpecificMugViewUnavailable Then
                            ImageSource = "./graphics/ImageBlocked.jpg"
                        Else
                            ' Manipulated images are streamed through ImageStream.aspx with the
                            ' stored view, rotation, crop box, brightness, contrast and mirror
                            ' settings in the query string. All other images get their URL from
                            ' the session's ImageDisplay helper, which receives the same settings.
                            If Len(Image.ManipulatedO_ID) > 0 Then
                                ImageSource = "ImageStream.aspx?O_ID=" & _
                                             ImageID & _
                                             "&View=" & View & _
                                             "&Rotation=" & Image.Rotation & _
                                             "&X=" & Image.X & _
                                             "&Y=" & Image.Y & _
                                             "&Width=" & Image.Width & _
                                             "&Height=" & Image.Height & _
                                             "&Brightness=" & Image.Brightness & _
                                             "&Contrast=" & Image.Contrast & _
                                             "&Mirror=" & Image.Mirror
                            Else
                                ImageSource = clsImageDisplay.ImageSource(ImageID,
                                            View,
                                            Image.Rotation,
                                            Image.X,
                                            Image.Y,
                                            Image.Width,
                                            Image.Height,
                                            Image.Brightness,
                                            Image.Contrast,
                                            Image.Mirror)

                            End If
                        End If

                        ' Log View of image
                        If LogView And Len(Image.O_ID) > 0 Then

                            ' When LogView is set, each rendered image with an O_ID writes one log
                            ' row, so regenerating the table logs the views again. Blocked views
                            ' are logged under a separate action name, and the workstation variant
                            ' is used whenever a workstation name was supplied.
                            Dim clsPMLogDB As New clsPMLogDB


                            With clsPMLogDB
                                .DSN = DSN
                                .DBUserName = DBUserName
                                .DBPassword = DBPassword
                                .Site = Site
                                .UserName = UserName

                                .Password = Password

                                If SpecificMugViewUnavailable Then
                                    If Len(Workstation) > 0 Then
                                        PMRetVal = .ObjectInsertWkst("ObjectViewBlocked",
                                                                 Image.O_ID,
                                                                 Workstation)
                                    Else
                                        PMRetVal = .ObjectInsert("ObjectViewBlocked",
                                                             Image.O_ID)
                                    End If
                                Else
                                    If Len(Workstation) > 0 Then
                                        PMRetVal = .ObjectInsertWkst("ObjectView",
                                                                 Image.O_ID,
                                                                 Workstation)
                                    Else
                                        PMRetVal = .ObjectInsert("ObjectView",
                                                             Image.O_ID)
                                    End If
                                End If

                                ' A logging failure is handled like a rendering failure: the table
                                ' stops mid-build and the log class's text becomes ErrorMsg.
                                If PMRetVal Then
                                    ErrorMsg = .LastError
                                    Return TABLE_ERROR
                                End If
                            End With

                        End If

                    Else
                        ' A new blank object replaces a Delete entry so that the attributes
                        ' written below carry no ids from the deleted image.
                        ImageSource = "./graphics/black_blank.jpg"
                        Image = New clsLineupImage
                    End If

                    ' The img element carries the image's whole state as attributes (link, O_ID,
                    ' ManipulatedO_ID, InsertedO_ID, candidate flag and crop settings) for the
                    ' client-side handlers named in it. Id-like values and the source URL are
                    ' HTML-attribute encoded, while the numeric fields and the style string are
                    ' written as they are.
                    Cell.InnerHtml = "<img id=""Image" & iTempImageTablePosition _
                       & """ name=""Image" & iTempImageTablePosition & """ class=""dwpImage"" onmousedown=""CheckClick();""" _
                       & " ondragstart=""fnHandleDragStart();""" _
                       & " ondragenter=""fnHandleDragOver();""" _
                       & " ondragover=""fnHandleDragOver();""" _
                       & " ondrop=""fnHandleDrop();""" _
                       & " randominsert="""" link=""" & System.Web.HttpUtility.HtmlAttributeEncode(LinkVal) _
                       & """ O_ID=""" & System.Web.HttpUtility.HtmlAttributeEncode(Image.O_ID) _
                       & """ ManipulatedO_ID=""" & System.Web.HttpUtility.HtmlAttributeEncode(Image.ManipulatedO_ID) _
                       & """ candidate=""" & Image.Candidate _
                       & """ CropX=""" & Image.X _
                       & """ CropY=""" & Image.Y _
                       & """ CropWidth=""" & Image.Width _
                       & """ CropHeight=""" & Image.Height _
                       & """ CropRotation=""" & Image.Rotation _
                       & """ CropBrightness=""" & Image.Brightness _
                       & """ CropContrast=""" & Image.Contrast _
                       & """ CropMirror=""" & Image.Mirror _
                       & """ InsertedO_ID=""" & System.Web.HttpUtility.HtmlAttributeEncode(Image.InsertedO_ID) _
                       & """ onclick=""fnHighLightImage(this);"" src=""" & System.Web.HttpUtility.HtmlAttributeEncode(ImageSource) & """ style=""" & Style & """>"

                Else

                    ' Without an image collection every cell is a blank placeholder with empty
                    ' ids. Its crop attributes come from the defaults of a new clsLineupImage.
                    Cell.InnerHtml = "<img id=""Image" & iTempImageTablePosition _
                       & """ name=""Image" & iTempImageTablePosition & """ class=""dwpImage"" onmousedown=""CheckClick();"""
                    Cell.InnerHtml = Cell.InnerHtml _
                       & " ondragstart=""fnHandleDragStart();""" _
                       & " ondragenter=""fnHandleDragOver();""" _
                       & " ondragover=""fnHandleDragOver();""" _
                       & " ondrop=""fnHandleDrop();""" _
                       & " randominsert="""" link="""" O_ID="""" candidate=""" & Image.Candidate _
                       & """ CropX=""" & Image.X _
                       & """ CropY=""" & Image.Y _
                       & """ CropWidth=""" & Image.Width _
                       & """ CropHeight=""" & Image.Height _
                       & """ CropRotation=""" & Image.Rotation _
                       & """ CropBrightness=""" & Image.Brightness _
                       & """ CropContrast=""" & Image.Contrast _
                       & """ CropMirror=""" & Image.Mirror _
                       & """ InsertedO_ID="""" onclick=""fnHighLightImage(this);"" src=""./graphics/black_blank.jpg"" style=""display:block; border-right: 2px solid #515659; border-left: 2px solid #515659; border-top: 2px solid #515659; border-bottom: 2px solid #515659;"">"
                End If
                End If
                ' The position is advanced after every cell, data cells included, which is why
                ' data rows rewind it first.
                iTempImageTablePosition = iTempImageTablePosition + 1
                ' HtmlTable rows are indexed from zero, while r starts at 1.
                ImageTableClass.ImageTable.Rows(r - 1).Cells.Add(Cell)
            Next c
        Next r

        GenerateImageTable = TABLE_SUCCESS

        Exit Function

' Only ErrorMsg is set here, so the function keeps the TABLE_ERROR value preset at the start.
lGenerateImageTableErr:
        ErrorMsg = CStr(Err.Number) & " " & Err.Description
        Exit Function

    End Function

    ''' <summary>
    ''' Translates an object category Code into its C_ID by reading every category for the site and
    ''' taking the first enabled row with that code. Disabled rows are skipped even when their code
    ''' matches, and a code with no enabled match fails with an 'Unable to find C_ID' message. C_ID
    ''' is written only on a match, so the final check detects a miss only when the caller passes
    ''' C_ID in empty, as Save_Search and AddSearch do.
    ''' </summary>
    Public Function Retrieve_ImageCategory(ByVal DSN As String, _
                                           ByVal DBUserName As String, _
                                           ByVal DBPassword As String, _
                                           ByVal Site As String, _
                                           ByVal UserName As String, _
                                           ByVal Password As String, _
                                           ByVal Code As String, _
                                           ByRef C_ID As String, _
                                           ByRef ErrorMsg As String) As Integer

        On Error GoTo lRetrieve_ImageCategory

        ' Purpose : This function retrieves the image category

        Dim PMRetVal As Integer
        Dim objPMObjectCtgy As PMObjectCtgyDB.clsPMObjectCtgyDB
        Dim Columns() As String
        Dim Data() As String
        Dim Rows As Integer
        Dim C_IDIndex As Integer
        Dim DescriptionIndex As Integer
        Dim CodeIndex As Integer
        Dim DisabledFlagIndex As Integer
        Dim RetrieveIndex As Integer
        Dim ColumnIndex As Integer
        Dim ColumnName As String

        ' Default return value (Error)
        Retrieve_ImageCategory = TABLE_ERROR

        ' Create object category object
        objPMObjectCtgy = New PMObjectCtgyDB.clsPMObjectCtgyDB

        ' Set object category DB info
        With objPMObjectCtgy
            .DSN = DSN
            .DBUserName = DBUserName
            .DBPassword = DBPassword
        End With

        ' Retrieve all Object Categories to get the C_IDs so they only need 
        ' to be stored in a LineupImage object.
        PMRetVal = objPMObjectCtgy.RetrieveAll(Site, Columns, Data, Rows)

        ' Any nonzero result from the category class counts as failure, and its LastError becomes
        ' ErrorMsg.
        If PMRetVal Then
            ErrorMsg = objPMObjectCtgy.LastError
            Exit Function
        End If

        ' An empty category table is reported as an error of its own, not as a missing code.
        If Rows <= 0 Then
            ErrorMsg = "Not able to find object category code."
            Exit Function
        End If

        ' loop through to find the Code and fill the C_ID
        ' Set indexes to -1 to check if we were unable to 
        ' get the column index from the retrieved data
        C_IDIndex = -1
        DescriptionIndex = -1
        CodeIndex = -1
        DisabledFlagIndex = -1

        ' Loop through the column fields
        With objPMObjectCtgy
            ' Column positions are looked up by name because the order of the result set is not
            ' fixed, and -1 marks a column that never appeared. All four columns are required,
            ' Description included, although only C_ID, Code and Disabled are read below.
            For ColumnIndex = 0 To UBound(Columns)
                ' Initialize the variable with the column
                ColumnName = Columns(ColumnIndex)
                Select Case ColumnName
                    Case "C_ID"
                        C_IDIndex = ColumnIndex
                    Case "Description"
                        DescriptionIndex = ColumnIndex
                    Case "Code"
                        CodeIndex = ColumnIndex
                    Case "Disabled"
                        DisabledFlagIndex = ColumnIndex
                    Case Else
                        ' Do Nothing
                End Select
            Next ColumnIndex
        End With

        ' Validate all the indexes
        If C_IDIndex = -1 Then
            ErrorMsg = "Column not found in result set."
            Exit Function
        End If
        If DescriptionIndex = -1 Then
            ErrorMsg = "Column not found in result set."
            Exit Function
        End If
        If CodeIndex = -1 Then
            ErrorMsg = "Column not found in result set."
            Exit Function
        End If
        If DisabledFlagIndex = -1 Then
            ErrorMsg = "Column not found in result set."
            Exit Function
        End If

        ' Initialize the retrieved position
        RetrieveIndex = 0
        ' The loop counter counts rows, while RetrieveIndex holds the start of the current row in
        ' the flat Data array. The Disabled value goes through CInt, so a non-numeric flag raises
        ' and ends in the handler; a row whose flag converts to 1 is skipped.
        For ColumnIndex = 0 To Rows - 1
            If CInt(Data(RetrieveIndex + DisabledFlagIndex)) <> 1 Then
                If Data(RetrieveIndex + CodeIndex) = Code Then
                    C_ID = Data(RetrieveIndex + C_IDIndex)
                    Exit For
                End If
            End If

            ' Add the used to the return data for single line
            ' RetrieveIndex = Column Amount
            RetrieveIndex = RetrieveIndex + UBound(Columns)
        Next ColumnIndex
        ' A comparison with "" is also true when C_ID is Nothing, so an output that was never
        ' assigned counts as a miss.
        If C_ID = "" Then
            ErrorMsg = "Unable to find C_ID for code:  " & Code
            Exit Function
        End If

        ' Success
        Retrieve_ImageCategory = TABLE_SUCCESS

        Exit Function
lRetrieve_ImageCategory:
        ErrorMsg = "Error retrieving Image Category:  " & CStr(Err.Number) & " " & Err.Description
        Exit Function
    End Function

    ''' <summary>
    ''' Reverse of Retrieve_ImageCategory: it reads the categories the same way and applies the same
    ''' column checks and disabled-row rule, but it matches on C_ID and returns the Code.
    ''' Retrieve_Search_Images uses it to turn the collection's stored ImageCategoryID into the
    ''' value it keeps as ImageCategoryC_ID.
    ''' </summary>
    Public Function Retrieve_ImageCategory_Code(ByVal DSN As String, _
                                                ByVal DBUserName As String, _
                                                ByVal DBPassword As String, _
                                                ByVal Site As String, _
                                                ByVal UserName As String, _
                                                ByVal Password As String, _
                                                ByVal C_ID As String, _
                                                ByRef Code As String, _
                                                ByRef ErrorMsg As String) As Integer

        On Error GoTo lRetrieve_ImageCategory_Code

        ' Purpose : This function retrieves the image category code

        Dim PMRetVal As Integer
        Dim objPMObjectCtgy As PMObjectCtgyDB.clsPMObjectCtgyDB
        Dim Columns() As String
        Dim Data() As String
        Dim Rows As Integer
        Dim C_IDIndex As Integer
        Dim DescriptionIndex As Integer
        Dim CodeIndex As Integer
        Dim DisabledFlagIndex As Integer
        Dim RetrieveIndex As Integer
        Dim ColumnIndex As Integer
        Dim ColumnName As String

        ' Default return value (Error)
        Retrieve_ImageCategory_Code = TABLE_ERROR

        ' Create object category object
        objPMObjectCtgy = New PMObjectCtgyDB.clsPMObjectCtgyDB

        ' Set object category DB info
        With objPMObjectCtgy
            .DSN = DSN
            .DBUserName = DBUserName
            .DBPassword = DBPassword
        End With

        ' Retrieve all Object Categories to get the C_IDs so they only need 
        ' to be stored in a LineupImage object.
        PMRetVal = objPMObjectCtgy.RetrieveAll(Site, Columns, Data, Rows)

        If PMRetVal Then
            ErrorMsg = objPMObjectCtgy.LastError
            Exit Function
        End If

        If Rows <= 0 Then
            ErrorMsg = "Not able to find object category code."
            Exit Function
        End If

        ' loop through to find the C_ID and fill the Code
        ' Set indexes to -1 to check if we were unable to 
        ' get the column index from the retrieved data
        C_IDIndex = -1
        DescriptionIndex = -1
        CodeIndex = -1
        DisabledFlagIndex = -1

        ' Loop through the column fields
        With objPMObjectCtgy
            For ColumnIndex = 0 To UBound(Columns)
                ' Initialize the variable with the column
                ColumnName = Columns(ColumnIndex)
                Select Case ColumnName
                    Case "C_ID"
                        C_IDIndex = ColumnIndex
                    Case "Description"
                        DescriptionIndex = ColumnIndex
                    Case "Code"
                        CodeIndex = ColumnIndex
                    Case "Disabled"
                        DisabledFlagIndex = ColumnIndex
                    Case Else
                        ' Do Nothing
                End Select
            Next ColumnIndex
        End With

        ' Validate all the indexes
        If C_IDIndex = -1 Then
            ErrorMsg = "Column not found in result set."
            Exit Function
        End If
        If DescriptionIndex = -1 Then
            ErrorMsg = "Column not found in result set."
            Exit Function
        End If
        If CodeIndex = -1 Then
            ErrorMsg = "Column not found in result set."
            Exit Function
        End If
        If DisabledFlagIndex = -1 Then
            ErrorMsg = "Column not found in result set."
            Exit Function
        End If

        ' Initialize the retrieved position
        RetrieveIndex = 0
        ' As in Retrieve_ImageCategory, the first enabled row whose C_ID equals the argument wins,
        ' so duplicate C_IDs resolve to the earliest row.
        For ColumnIndex = 0 To Rows - 1
            If CInt(Data(RetrieveIndex + DisabledFlagIndex)) <> 1 Then
                If Data(RetrieveIndex + C_IDIndex) = C_ID Then
                    Code = Data(RetrieveIndex + CodeIndex)
                    Exit For
                End If
            End If

            ' Add the used to the return data for single line
            ' RetrieveIndex = Column Amount
            RetrieveIndex = RetrieveIndex + UBound(Columns)
        Next ColumnIndex
        ' Code is assigned only inside the loop, so an unmatched or disabled C_ID leaves it as it
        ' was passed in. An unassigned string compares equal to "", so a miss is reported.
        If Code = "" Then
            ErrorMsg = "Unable to find Code for C_ID:  " & C_ID
            Exit Function
        End If

        ' Success
        Retrieve_ImageCategory_Code = TABLE_SUCCESS

        Exit Function
lRetrieve_ImageCategory_Code:
        ErrorMsg = "Error retrieving Image Category Code:  " & CStr(Err.Number) & " " & Err.Description
        Exit Function
    End Function

    ''' <summary>
    ''' Returns in LastPage the number of pages needed to show Matches images on a page of Rows x
    ''' Cols, and never less than 1. Example: 14 matches on a 2 x 3 page gives Fix(14 / 6) = 2 full
    ''' pages plus a remainder of 2, so 3 pages; 12 matches gives exactly 2; 0 matches gives 0,
    ''' which is raised to 1. A page size of zero raises in the conversion or in Mod and returns
    ''' TABLE_ERROR through the handler.
    ''' </summary>
    Public Function Calculate_LastPage(ByVal Matches As Integer, ByVal Rows As Integer, ByVal Cols As Integer, ByRef LastPage As Integer, ByRef ErrorMsg As String) As Integer

        On Error GoTo lCalculate_LastPage

        ' Purpose : This function returns the last page of the review panel

        Dim iMaxImages As Integer
        ' Get the size of the review page
        iMaxImages = Rows * Cols

        ' Get the last page
        LastPage = Fix(Matches / iMaxImages)
        ' The ElseIf runs only on an exact fit, and there a zero quotient can only mean zero
        ' matches.
        If Matches Mod iMaxImages > 0 Then
            LastPage = LastPage + 1
        ElseIf LastPage = 0 Then
            LastPage = 1
        End If

        ' Success
        Calculate_LastPage = TABLE_SUCCESS

        Exit Function
lCalculate_LastPage:
        ErrorMsg = "Error in calcuating review last page. " & CStr(Err.Number) & " " & Err.Description
        Calculate_LastPage = TABLE_ERROR
        Exit Function
    End Function

    ''' <summary>
    ''' Turns a flat search result into a new Collection of clsLineupImage objects. The images are
    ''' numbered 1 to Rows in result order, and each is keyed by that number as a string. Only the
    ''' O_ID and ObjectCategoryCode columns are read. A missing column leaves its index at -1, so
    ''' the first Data read raises and the handler returns TABLE_ERROR. Zero rows gives an empty
    ''' collection and success.
    ''' </summary>
    Public Function Fill_Collection(ByVal Columns() As String, _
                                    ByVal Data() As String, _
                                    ByVal Rows As Integer, _
                                    ByRef Images As Collection, _
                                    ByRef ErrorMsg As String) As Integer
        On Error GoTo lFill_Collection

        ' Purpose : This function fill a set of images
        Dim OIDIndex As Integer
        Dim ObjectCtgyIndex As Integer
        Dim ColumnIndex As Integer
        Dim ColumnName As String
        Dim DataPosition As Integer
        Dim RowIncrement As Integer
        Dim LineupImage As clsLineupImage

        ' Default return value (Error)
        Fill_Collection = TABLE_ERROR

        ' Set indexes to -1 to check if we were unable to 
        ' get the column index from the retrieved data
        ObjectCtgyIndex = -1
        OIDIndex = -1

        ' Loop through the column fields
        For ColumnIndex = 0 To UBound(Columns)
            ' Initialize the variable with the column
            ColumnName = Columns(ColumnIndex)
            Select Case ColumnName
                Case "O_ID"
                    OIDIndex = ColumnIndex
                Case "ObjectCategoryCode"
                    ObjectCtgyIndex = ColumnIndex
                Case Else
                    ' Do Nothing
            End Select
        Next ColumnIndex

        ' Initialize the retrieved position
        DataPosition = 0
        ' The caller's Images reference is replaced, not appended to, so nothing that was in it
        ' before is carried over.
        Images = New Collection
        For ColumnIndex = 1 To Rows
            LineupImage = New clsLineupImage
            LineupImage.O_ID = Data(DataPosition + OIDIndex)
            LineupImage.Position = ColumnIndex
            LineupImage.ImageCategory = Data(DataPosition + ObjectCtgyIndex)
            ' Items are added in position order, so each key's number equals its ordinal. This is
            ' why reading by index in GenerateImageTable and reading by key elsewhere give the
            ' same image.
            Images.Add(LineupImage, CStr(LineupImage.Position))

            ' Add the used to the return data for single line
            ' DataPosition = Column Amount
            DataPosition = DataPosition + UBound(Columns)
        Next ColumnIndex

        ' Success
        Fill_Collection = TABLE_SUCCESS

        Exit Function

lFill_Collection:
        ErrorMsg = "Error filling images to display:  " & CStr(Err.Number) & " " & Err.Description
        Exit Function

    End Function

    ''' <summary>
    ''' Finds the stored procedure name of custom search SD_ID among the custom searches defined for
    ''' D_ID. SearchProc is written only on a match, so an unknown SD_ID still returns TABLE_SUCCESS
    ''' with SearchProc unchanged. An empty list also succeeds, but it leaves the text 'No custom
    ''' searches defined.' in ErrorMsg.
    ''' </summary>
    Public Function Retrieve_CustomSearchInfo(ByVal DSN As String,
                                              ByVal DBUserName As String,
                                              ByVal DBPassword As String,
                                              ByVal Site As String,
                                              ByVal D_ID As String,
                                              ByVal SD_ID As String,
                                              ByRef SearchProc As String,
                                              ByRef ErrorMsg As String) As Integer

        On Error GoTo lRetrieve_CustomSearchInfo

        ' Purpose : This function retrieves the custom search info

        Dim PMRetVal As Integer
        Dim Columns() As String
        Dim Data() As String
        Dim Rows As Integer
        Dim SearchIDIndex As Integer
        Dim DescriptionIndex As Integer
        Dim SearchProcIndex As Integer
        Dim RetrieveIndex As Integer
        Dim l As Integer

        ' Default return value (Error)
        Retrieve_CustomSearchInfo = TABLE_ERROR

        ' Retrieve searches
        PMRetVal = Retrieve_CustomSearches(DSN, DBUserName, DBPassword, Site, D_ID,
                                           Columns, Data, Rows, SearchIDIndex,
                                           DescriptionIndex, SearchProcIndex, ErrorMsg)
        ' Retrieve_CustomSearches has already filled ErrorMsg when it fails.
        If PMRetVal <> TABLE_SUCCESS Then Exit Function

        ' With no rows, the column indexes were never set, so this early return also keeps the
        ' loop below from using them.
        If Rows < 1 Then
            ErrorMsg = "No custom searches defined."
            Retrieve_CustomSearchInfo = TABLE_SUCCESS 'No custom searches
            Exit Function
        End If

        ' Initialize the retrieved position
        RetrieveIndex = 0
        ' The first row whose SD_ID matches exactly wins. Later rows with the same id are not
        ' looked at.
        For l = 0 To Rows - 1
            If Data(RetrieveIndex + SearchIDIndex) = SD_ID Then
                SearchProc = Data(RetrieveIndex + SearchProcIndex)
                Exit For
            End If
            ' Add the used to the return data for single line
            ' RetrieveIndex = Column Amount
            RetrieveIndex = RetrieveIndex + UBound(Columns)
        Next l

        ' Success
        Retrieve_CustomSearchInfo = TABLE_SUCCESS

        Exit Function

lRetrieve_CustomSearchInfo:
        ErrorMsg = "Error retrieving custom search info:  " & CStr(Err.Number) & " " & Err.Description
        Exit Function

    End Function

    ''' <summary>
    ''' Loads the custom search definitions for D_ID and returns the positions of the SD_ID,
    ''' Description and SearchingProc columns through the ByRef index arguments. With no rows it
    ''' returns success without touching those indexes, which is why Retrieve_CustomSearchInfo
    ''' checks Rows before it uses them.
    ''' </summary>
    Private Function Retrieve_CustomSearches(ByVal DSN As String,
                                             ByVal DBUserName As String,
                                             ByVal DBPassword As String,
                                             ByVal Site As String,
                                             ByVal D_ID As String,
                                             ByRef Columns() As String,
                                             ByRef Data() As String,
                                             ByRef Rows As Integer,
                                             ByRef SD_ID_Index As Integer,
                                             ByRef Desc_Index As Integer,
                                             ByRef Proc_Index As Integer,
                                             ByRef ErrorMsg As String) As Integer
        On Error GoTo lRetrieve_CustomSearches

        Dim PMRetVal As Integer
        Dim objPMSrchCustom As New PMSrchCustomDB.clsPMSrchCustomDB
        Dim i As Integer    'Loop counter
        Dim Column As String    'Column name from list of columns

        Retrieve_CustomSearches = TABLE_ERROR

        objPMSrchCustom = New PMSrchCustomDB.clsPMSrchCustomDB

        With objPMSrchCustom
            .DSN = DSN
            .DBUserName = DBUserName
            .DBPassword = DBPassword
            .Site = Site
        End With

        ' Retrieve searches
        PMRetVal = objPMSrchCustom.RetrieveType(D_ID, 0, Columns, Data, Rows)
        ' A failed read returns the preset TABLE_ERROR with the search class's LastError.
        If PMRetVal <> 0 Then
            ErrorMsg = objPMSrchCustom.LastError
            Exit Function
        End If

        If Rows < 1 Then
            Return TABLE_SUCCESS
        End If

        ' Get column indexes
        ' Set indexes to -1 to check if we were unable 
        ' to get the column index from the retrieved data
        SD_ID_Index = -1
        Desc_Index = -1
        Proc_Index = -1

        ' Loop through the column fields
        For i = 0 To UBound(Columns)
            ' Initialize the variable with the column
            Column = Columns(i)

            ' The positions are matched by exact column name, and each of the three must turn up
            ' once or the call fails below.
            Select Case Column
                Case "SD_ID"
                    SD_ID_Index = i
                Case "Description"
                    Desc_Index = i
                Case "SearchingProc"
                    Proc_Index = i
                Case Else
                    ' Do Nothing
            End Select
        Next i

        ' Validate all the indexes
        If SD_ID_Index = -1 Then
            ErrorMsg = "Column not found in result set."
            Exit Function
        End If
        If Desc_Index = -1 Then
            ErrorMsg = "Column not found in result set."
            Exit Function
        End If
        If Proc_Index = -1 Then
            ErrorMsg = "Column not found in result set."
            Exit Function
        End If

        ' Returning here, before the label, keeps the handler from overwriting ErrorMsg on the
        ' success path.
        Return TABLE_SUCCESS

lRetrieve_CustomSearches:
        ErrorMsg = "Error retrieving custom searches:  " & CStr(Err.Number) & " " & Err.Description
        Exit Function

    End Function

    ''' <summary>
    ''' Merges the lineup state posted by the client into PanelInfo.ImageCollection for the current
    ''' page. LineupInfo holds one ';'-separated entry per grid cell, and each entry has 14
    ''' ','-separated fields: 0 offset within the page, 1 O_ID, 2 Candidate, 3 Selected, 4
    ''' ManipulatedO_ID, 5 to 8 X, Y, Width, Height, 9 Rotation, 10 Brightness, 11 Contrast, 12
    ''' Mirror, 13 InsertedO_ID. Every cell holding an id is marked Insert and every emptied cell
    ''' Delete. Nothing reaches the database until Save_Lineup runs.
    ''' </summary>
    Public Function UpdateLineupImages(ByVal LineupInfo As String,
                                       ByVal UserPref As clsUserPref,
                                       ByVal SearchMode As clsSearchMode,
                                       ByRef PanelInfo As clsLineupPanelInfo,
                                       ByRef ErrorMsg As String) As Integer

        On Error GoTo lUpdateLineupImages

        ' This function will return whether the operation completed

        Dim LineupArray(),
            LineupInfoArray() As String
        Dim i As Integer
        Dim LastRow,
            LastCol,
            Counter,
            LineupImageIndex As Integer

        Dim Image As clsLineupImage


        ' Default return value (Error)
        UpdateLineupImages = FAILURE

        ' Get the Lineup passed
        LineupArray = LineupInfo.Split(";"c)

        ' Check if the lineup holder is nothing
        If PanelInfo Is Nothing Then
            ' A missing panel is created on page 1 with the user's preferred lineup size. A search
            ' mode whose LineupSize is 1 then replaces that size with its own rows and columns.
            PanelInfo = New clsLineupPanelInfo
            PanelInfo.CurrentPage = 1
            PanelInfo.TableDef = New clsImageTableDef
            PanelInfo.TableDef.Panel = "Lineup"
            PanelInfo.TableDef.Rows = UserPref.Lineup_Rows
            PanelInfo.TableDef.Cols = UserPref.Lineup_Cols
            PanelInfo.ImageCollection = New Collection

            ' Initialize lineup panel
            If SearchMode IsNot Nothing Then
                If SearchMode.LineupSize = 1 Then
                    PanelInfo.TableDef.Rows = SearchMode.LineupRows
                    PanelInfo.TableDef.Cols = SearchMode.LineupCols
                End If
            End If
        End If

        ' Counter is the number of cells per page, and LineupImageIndex is the first position on
        ' the current page. Example: a 2 x 3 lineup on page 2 gives Counter = 6 and
        ' LineupImageIndex = 2 * 6 - 5 = 7, so an entry with offset 0 maps to position and key 7.
        LastRow = PanelInfo.TableDef.Rows
        LastCol = PanelInfo.TableDef.Cols

        ' UserPref is passed ByVal, so this clears only the local reference and not the caller's
        ' object.
        UserPref = Nothing

        ' Calculate last positions for lineup structure
        Counter = LastRow * LastCol
        'Initialize the last position for the lineup and the lineup holder
        LineupImageIndex = PanelInfo.CurrentPage * Counter - (Counter - 1)

        'Update the lineup info
        For i = 1 To Counter
            Image = New clsLineupImage

            ' Fewer than Counter entries, or an entry with fewer than 14 fields, raises an index
            ' error and returns FAILURE through the handler. Cells merged before that point stay
            ' merged.
            LineupInfoArray = LineupArray(i - 1).Split(","c)

            ' Retrieve the Image of the particular position (Row and Col)
            ' if exists - assign
            ' if not there, then image stays blank
            On Error Resume Next
            ' Under Resume Next, a missing key skips the assignment, so Image stays the blank
            ' object created above. Adding the offset text to the Integer index gives a number:
            ' index 7 and offset "2" give the key "9".
            Image = PanelInfo.ImageCollection(CStr((LineupImageIndex +
                                                    LineupInfoArray(0))))
            On Error GoTo lUpdateLineupImages

            ' An image already at this position is updated without being added again. This relies
            ' on the collection handing back the stored object itself.
            If Len(Image.O_ID) > 0 Or Len(Image.InsertedO_ID) > 0 Then
                ' Fields 1 and 13 decide whether the cell still holds an image; either an O_ID or
                ' an InsertedO_ID is enough to keep it.
                If Len(LineupInfoArray(1)) > 0 Or Len(LineupInfoArray(13)) > 0 Then
                    ' Image is in the location
                    Image.Position = LineupImageIndex + LineupInfoArray(0)
                    Image.O_ID = LineupInfoArray(1)
                    ' CInt and CBool raise on text they cannot convert, which aborts the whole
                    ' update through the handler.
                    Image.Candidate = CInt(LineupInfoArray(2))
                    Image.Selected = CBool(LineupInfoArray(3))
                    Image.ManipulatedO_ID = LineupInfoArray(4)
                    Image.X = CInt(LineupInfoArray(5))
                    Image.Y = CInt(LineupInfoArray(6))
                    Image.Width = CInt(LineupInfoArray(7))
                    Image.Height = CInt(LineupInfoArray(8))
                    Image.Rotation = CInt(LineupInfoArray(9))
                    Image.Brightness = CInt(LineupInfoArray(10))
                    Image.Contrast = CInt(LineupInfoArray(11))
                    Image.Mirror = CInt(LineupInfoArray(12))
                    Image.InsertedO_ID = LineupInfoArray(13)
                    ' Insert is set even when nothing changed, so Save_Lineup writes every
                    ' occupied cell of the page again.
                    Image.Status = "Insert"
                Else
                    ' This should not happen, but if for some reason the client
                    ' sends the images without O_ID -- then mark for deletion
                    ' O_IDs were already deleted after they got saved
                    Image.Status = "Delete"
                    ' The ids are left in place. Save_Lineup deletes an instance by Position
                    ' alone, so it does not need them.
                    Image.Candidate = 0
                    Image.Brightness = 0
                    Image.Contrast = 0
                    Image.Mirror = 0
                    Image.Rotation = 0
                    Image.X = 0
                    Image.Y = 0
                    Image.Height = 0
                    Image.Width = 0
                    Image.Selected = False
                End If
            Else
                ' An empty slot that now holds an image gets a new entry keyed by its position. An
                ' empty slot that stays empty adds nothing to the collection.
                If Len(LineupInfoArray(1)) > 0 Or Len(LineupInfoArray(13)) > 0 Then
                    ' Image is in the location
                    Image.Position = LineupImageIndex + LineupInfoArray(0)
                    Image.O_ID = LineupInfoArray(1)
                    Image.Candidate = CInt(LineupInfoArray(2))
                    Image.Selected = CBool(LineupInfoArray(3))
                    Image.ManipulatedO_ID = LineupInfoArray(4)
                    Image.X = CInt(LineupInfoArray(5))
                    Image.Y = CInt(LineupInfoArray(6))
                    Image.Width = CInt(LineupInfoArray(7))
                    Image.Height = CInt(LineupInfoArray(8))
                    Image.Rotation = CInt(LineupInfoArray(9))
                    Image.Brightness = CInt(LineupInfoArray(10))
                    Image.Contrast = CInt(LineupInfoArray(11))
                    Image.Mirror = CInt(LineupInfoArray(12))
                    Image.InsertedO_ID = LineupInfoArray(13)
                    Image.Status = "Insert"

                    ' Add the image to the lineup collection
                    PanelInfo.ImageCollection.Add(Image,
                                                         CStr((LineupImageIndex + LineupInfoArray(0))))
                End If
            End If
        Next i

        'Set return value to success
        UpdateLineupImages = SUCCESS

        Exit Function

lUpdateLineupImages:
        ErrorMsg = "Error updating lineup images. " & CStr(Err.Number) & " " & Err.Description
        Exit Function

    End Function


    ''' <summary>
    ''' Clears the Selected flag on every image in PanelInfo.TableDef.ImageCollection, which is the
    ''' collection GenerateImageTable renders when it is handed that TableDef. It does not touch
    ''' PanelInfo.ImageCollection. A missing collection raises in the For Each and returns FAILURE
    ''' through the handler.
    ''' </summary>
    Public Function Reset_Selected_Status(ByVal PanelInfo As clsLineupPanelInfo, _
                                          ByRef ErrorMsg As String) As Integer

        On Error GoTo lReset_Selected_Status

        Dim Coll As Collection
        Dim Image As clsLineupImage

        ' Default return value (Error)
        Reset_Selected_Status = FAILURE

        ' Initalize image collection
        Coll = PanelInfo.TableDef.ImageCollection

        ' The images are changed in place, so anything else holding them sees the cleared flag.
        For Each Image In Coll
            Image.Selected = False
        Next Image

        ' Success
        Reset_Selected_Status = SUCCESS

        Exit Function

lReset_Selected_Status:
        ErrorMsg = "Error resetting selected status:  " & CStr(Err.Number) & " " & Err.Description
        Exit Function

    End Function

    ''' <summary>
    ''' Finds the link value shown with an image. The link definition for D_ID names a field (F_ID),
    ''' the image's object gives its record id (R_ID), and the value of that field in that record is
    ''' returned. Every missing piece (no definition, no field, no record, no value row) returns
    ''' TABLE_SUCCESS with an empty LinkVal, so a panel without links still renders.
    ''' </summary>
    Public Function Retrieve_Link(ByVal DSN As String, _
                                  ByVal DBUserName As String, _
                                  ByVal DBPassword As String, _
                                  ByVal Site As String, _
                                  ByVal UserName As String, _
                                  ByVal Password As String, _
                                  ByVal D_ID As String, _
                                  ByVal O_ID As String, _
                                  ByRef LinkVal As String, _
                                  ByRef ErrorMsg As String) As Integer


        ' Purpose : This function retrieves the link

        On Error GoTo lRetrieve_Link

        Dim PMRetVal As Integer
        Dim objPMLink As PMLinkDB.clsPMLinkDB
        Dim objPMObject As PMObjectDB.clsPMObjectDB
        Dim Columns() As String
        Dim Data() As String
        Dim Rows As Integer
        Dim ColumnIndex As Integer
        Dim FFID As String
        Dim R_ID As String

        ' Default return value (Error)
        Retrieve_Link = TABLE_ERROR

        ' Create Link object
        objPMLink = New PMLinkDB.clsPMLinkDB

        ' Set Link DB info
        With objPMLink
            .DSN = DSN
            .DBUserName = DBUserName
            .DBPassword = DBPassword
        End With

        'Retrieve the link definition
        PMRetVal = objPMLink.Retrieve(D_ID, Columns, Data, Rows)

        ' A failed definition read clears LinkVal but leaves both the TABLE_ERROR preset and
        ' ErrorMsg as they were.
        If PMRetVal Then
            LinkVal = ""
            Exit Function
        End If

        ' Check if there was a link defined
        If Rows > 0 Then
            ' FindIndex is treated as returning a 1-based column number with 0 for not found,
            ' hence the test for > 0 and the - 1. Only the first definition row is read.
            ColumnIndex = FindIndex(Columns, "F_ID")
            If ColumnIndex > 0 Then
                FFID = Data(ColumnIndex - 1)
            End If
        End If

        ' Comparing with "" also catches an FFID that was never assigned, so a definition without
        ' an F_ID column counts as no link.
        If FFID = "" Then
            LinkVal = ""
            Return TABLE_SUCCESS
        End If

        ' Retrieve criminal id
        objPMObject = New PMObjectDB.clsPMObjectDB
        With objPMObject
            .DSN = DSN
            .DBUserName = DBUserName
            .DBPassword = DBPassword
            .Site = Site
            .UserName = UserName
            .Password = Password
        End With

        ' The object's R_ID ties the image to the record that holds the linked field.
        PMRetVal = objPMObject.RetrieveR_ID(O_ID, R_ID)

        If PMRetVal Then
            ErrorMsg = objPMObject.LastError
            Exit Function
        End If

        ' An object without a record has nothing to link, which is not an error.
        If R_ID = "" Then
            LinkVal = ""
            Return TABLE_SUCCESS
        End If

        objPMObject = Nothing

        ' Retrieve link value
        PMRetVal = objPMLink.RetrieveValue(D_ID, FFID, R_ID, Columns, Data, Rows)
        If PMRetVal Then
            ErrorMsg = objPMLink.LastError
            objPMLink = Nothing
            Exit Function
        End If

        objPMLink = Nothing

        ' Check that there is at least one row returned
        If Rows < 1 Then
            LinkVal = ""
            Return TABLE_SUCCESS
        End If

        ' Check if there was a data returned
        ' Assign it to the 1st column. The 0 returned was the Record ID.
        LinkVal = Data(0)

        ' Success
        Retrieve_Link = TABLE_SUCCESS

        Exit Function

lRetrieve_Link:
        ErrorMsg = "Error retrieving link:  " & CStr(Err.Number) & " " & Err.Description
        Exit Function

    End Function

    ''' <summary>
    ''' Same lookup as Retrieve_Link, and it also returns the definition's Prompt. Both outputs are
    ''' cleared first. The prompt is set as soon as the definition is read, so it can come back
    ''' alongside an empty value when the record has no R_ID or no value row.
    ''' </summary>
    Public Function Retrieve_LinkEx(ByVal DSN As String,
                                    ByVal DBUserName As String,
                                    ByVal DBPassword As String,
                                    ByVal Site As String,
                                    ByVal UserName As String,
                                    ByVal Password As String,
                                    ByVal D_ID As String,
                                    ByVal O_ID As String,
                                    ByRef LinkVal As String,
                                    ByRef LinkPrompt As String,
                                    ByRef ErrorMsg As String) As Integer


        ' Purpose : This function retrieves the link and its prompt

        On Error GoTo lRetrieve_Link

        Dim PMRetVal As Integer
        Dim objPMLink As PMLinkDB.clsPMLinkDB
        Dim objPMObject As PMObjectDB.clsPMObjectDB
        Dim Columns() As String
        Dim Data() As String
        Dim Rows As Integer
        Dim ColumnIndex As Long
        Dim PromptColumnIndex As Long
        Dim Prompt As String
        Dim FFID As String
        Dim R_ID As String

        ' Default return value (Error)
        Retrieve_LinkEx = TABLE_ERROR
        ' The outputs are cleared up front so that no early return can hand back values left over
        ' from an earlier call.
        LinkVal = ""
        LinkPrompt = ""

        ' Create Link object
        objPMLink = New PMLinkDB.clsPMLinkDB

        ' Set Link DB info
        With objPMLink
            .DSN = DSN
            .DBUserName = DBUserName
            .DBPassword = DBPassword
        End With

        'Retrieve the link definition
        PMRetVal = objPMLink.Retrieve(D_ID, Columns, Data, Rows)

        If PMRetVal Then
            LinkVal = ""
            Exit Function
        End If

        ' Check if there was a link defined
        If Rows > 0 Then
            ColumnIndex = FindIndex(Columns, "F_ID")
            If ColumnIndex > 0 Then
                FFID = Data(ColumnIndex - 1)
            End If

            ' Prompt is read before the F_ID check, so it is returned even when the definition
            ' names no field.
            PromptColumnIndex = FindIndex(Columns, "Prompt")
            If PromptColumnIndex > 0 Then
                Prompt = Data(PromptColumnIndex - 1)
                LinkPrompt = Prompt
            End If
        End If

        If FFID = "" Then
            LinkVal = ""
            Return TABLE_SUCCESS
        End If

        ' Retrieve criminal id
        objPMObject = New PMObjectDB.clsPMObjectDB
        With objPMObject
            .DSN = DSN
            .DBUserName = DBUserName
            .DBPassword = DBPassword
            .Site = Site
            .UserName = UserName
            .Password = Password
        End With

        PMRetVal = objPMObject.RetrieveR_ID(O_ID, R_ID)

        If PMRetVal Then
            ErrorMsg = objPMObject.LastError
            Exit Function
        End If

        If R_ID = "" Then
            LinkVal = ""
            Return TABLE_SUCCESS
        End If

        objPMObject = Nothing

        ' Retrieve link value
        PMRetVal = objPMLink.RetrieveValue(D_ID, FFID, R_ID, Columns, Data, Rows)
        If PMRetVal Then
            ErrorMsg = objPMLink.LastError
            objPMLink = Nothing
            Exit Function
        End If

        objPMLink = Nothing

        ' Check that there is at least one row returned
        If Rows < 1 Then
            LinkVal = ""
            Return TABLE_SUCCESS
        End If

        ' Check if there was a data returned
        ' Assign it to the 1st column. The 0 returned was the Record ID.
        LinkVal = Data(0)

        ' Success
        Retrieve_LinkEx = TABLE_SUCCESS

        Exit Function

lRetrieve_Link:
        ErrorMsg = "Error retrieving link:  " & CStr(Err.Number) & " " & Err.Description
        Exit Function

    End Function

    ''' <summary>
    ''' Writes the lineup in PanelInfo to the database. The object collection is created when
    ''' PanelInfo.OC_ID is empty and updated otherwise. Then each image's Status is applied: Delete
    ''' removes the instance at its Position, Insert writes the image and resets it to None, and
    ''' None is left alone. Afterwards the optional external check in CheckLineup runs against the
    ''' saved collection. Any failure returns FAILURE at once, and writes already made in this call
    ''' stay in the database.
    ''' </summary>
    Public Function Save_Lineup(ByVal DSN As String,
                                ByVal DBUserName As String,
                                ByVal DBPassword As String,
                                ByVal Site As String,
                                ByVal UserName As String,
                                ByVal Password As String,
                                ByVal SearchID As Integer,
                                ByVal SM_ID As String,
                                ByVal Matches As Integer,
                                ByVal Universe As Integer,
                                ByRef PanelInfo As clsLineupPanelInfo,
                                ByRef CheckLineupDLL As String,
                                ByRef CheckLineupTypeName As String,
                                ByRef CheckLineupFunctionName As String,
                                ByRef ErrorMsg As String) As Integer

        On Error GoTo lSave_Lineup

        Dim PMRetVal As Integer
        Dim AddedLineup As Boolean
        Dim clsFR As PMFRDB.clsPMFRDB
        Dim Image As clsLineupImage
        Dim TempLineup As Collection
        Dim objPMObjColl As PMObjCollDB.clsPMObjCollDB
        Dim PMRecID As String
        Dim objPMSession As System.Web.HttpContext
        Dim SS_ID As clsSession

        ' Default return value (Error)
        Save_Lineup = FAILURE

        'Get session information
        objPMSession = System.Web.HttpContext.Current
        ' The session state object is stored under SessionState; its SS_ID ties a newly created
        ' collection to the current session.
        SS_ID = objPMSession.Session("SessionState")

        clsFR = New PMFRDB.clsPMFRDB

        With clsFR
            .DSN = DSN
            .DBUserName = DBUserName
            .DBPassword = DBPassword
            .Site = Site
            .UserName = UserName
            .Password = Password
        End With

        'Create the Object Collection class
        objPMObjColl = New PMObjCollDB.clsPMObjCollDB

        With objPMObjColl
            .DSN = DSN
            .DBUserName = DBUserName
            .DBPassword = DBPassword
            .Site = Site
            .UserName = UserName
            .Password = Password
        End With

        'Clean if object collection is null
        If Len(PanelInfo.Description) <= 0 Then
            ' Len of Nothing is 0, so a null Description becomes an empty string before it is sent
            ' to the database.
            PanelInfo.Description = ""
        End If

        ' AddedLineup records that the collection was created in this call, which decides below
        ' whether a rejected check may clear it again.
        AddedLineup = False

        ' Not most recent criminal saved
        If PanelInfo.OC_ID = "" Then
            AddedLineup = True
            ' PanelInfo.OC_ID is passed as the last argument here, and from then on it serves as
            ' the collection id for the session link and for every instance write below.
            PMRetVal = objPMObjColl.InsertCollEX2(PanelInfo.Identifier,
                                                  PanelInfo.Description,
                                                  PanelInfo.Narrative,
                                                  PanelInfo.TableDef.Rows,
                                                  PanelInfo.TableDef.Cols,
                                                  SM_ID,
                                                  SearchID,
                                                  Matches,
                                                  Universe,
                                                  PanelInfo.OC_ID)
            ' Without a collection nothing else can be saved, so a failed insert stops before any
            ' image is written.
            If PMRetVal Then
                ErrorMsg = objPMObjColl.LastError
                Exit Function
            End If

            ' Update the session information
            PMRetVal = clsFR.SessionObjectCollection(PanelInfo.OC_ID,
                                                     SS_ID.SS_ID,
                                                     PMRecID)
            If PMRetVal Then
                ErrorMsg = clsFR.LastError
                Exit Function
            End If
        Else
            ' Most recent criminal saved
            PMRetVal = objPMObjColl.UpdateObjCollEX2(PanelInfo.OC_ID,
                                                     PanelInfo.Identifier,
                                                     PanelInfo.Description,
                                                     PanelInfo.Narrative,
                                                     PanelInfo.TableDef.Rows,
                                                     PanelInfo.TableDef.Cols,
                                                     SM_ID,
                                                     SearchID,
                                                     Matches,
                                                     Universe)
            If PMRetVal Then
                ErrorMsg = objPMObjColl.LastError
                Exit Function
            End If
        End If


        ' Cycle through all images in image collection
        ' then synchronize it with the database
        TempLineup = New Collection

        ' Instances are written one at a time. If a write fails, the loop exits before the
        ' collection is replaced, so images inserted earlier in the pass keep status None but
        ' still sit in the old collection.
        For Each Image In PanelInfo.ImageCollection
            ' Deleted entries are not copied to TempLineup, so a complete pass drops them from
            ' memory as well.
            If Image.Status = "Delete" Then
                ' Delete Image from Collection
                PMRetVal = objPMObjColl.DeleteCollInst(PanelInfo.OC_ID,
                                                       Image.Position)

                If PMRetVal Then
                    ErrorMsg = objPMObjColl.LastError
                    Exit Function
                End If
            ElseIf Image.Status = "Insert" Then
                ' Insert Image into Collection
                PMRetVal = objPMObjColl.InsertCollInstExExEx(Image.O_ID,
                                                      Image.Position,
                                                      PanelInfo.OC_ID,
                                                      Image.Candidate,
                                                      Image.X,
                                                      Image.Y,
                                                      Image.Width,
                                                      Image.Height,
                                                      Image.Rotation,
                                                      Image.Mirror,
                                                      Image.Contrast,
                                                      Image.Brightness,
                                                      Image.ManipulatedO_ID,
                                                      Image.InsertedO_ID,
                                                      Image.OCI_ID)

                ' On a failed insert the image keeps status Insert, so the next save tries it
                ' again.
                If PMRetVal Then
                    ErrorMsg = objPMObjColl.LastError
                    Exit Function
                End If
                ' Resetting to None keeps the next save from inserting the same instance a second
                ' time.
                Image.Status = "None"
                TempLineup.Add(Image,
                               CStr(Image.Position))
            Else
                ' Entries with any other status, None included, are carried over unchanged under
                ' their position key.
                TempLineup.Add(Image,
                               CStr(Image.Position))
            End If
        Next Image

        ' The replacement holds the images inserted in this pass and those left as stored. When
        ' there are none, the old collection is kept, including any entries still marked "Delete".
        If TempLineup.Count > 0 Then
            PanelInfo.ImageCollection = TempLineup
        End If

        ' The check runs after all writes, so a rejection does not undo the saved instances.
        PMRetVal = CheckLineup(PanelInfo.OC_ID,
                               CheckLineupDLL,
                               CheckLineupTypeName,
                               CheckLineupFunctionName,
                               ErrorMsg)

        If PMRetVal Then
            ' A result of 2 for a collection created in this call clears the collection and blanks
            ' OC_ID and Identifier, so the next save starts a new collection. Either way the
            ' function returns FAILURE with the check's message in ErrorMsg.
            If PMRetVal = 2 And AddedLineup Then
                PMRetVal = objPMObjColl.ClearColl(PanelInfo.OC_ID)
                PanelInfo.OC_ID = ""
                PanelInfo.Identifier = ""
            End If

            Exit Function
        End If

        'Set success return value
        Save_Lineup = SUCCESS
        Exit Function

lSave_Lineup:
        ErrorMsg = "Error saving lineup:  " & CStr(Err.Number) & " " & Err.Description
        Exit Function

    End Function

    ''' <summary>
    ''' Runs an optional, configured validation routine. The assembly at CheckLineupDLL is loaded,
    ''' CheckLineupTypeName is instantiated, and CheckLineupFunctionName is invoked by reflection
    ''' with the arguments (result, message, OC_ID). Whatever the routine leaves in the first
    ''' argument becomes the return value, and the second becomes ErrorMsg. An empty OC_ID, type
    ''' name or function name skips the check with SUCCESS. Any load, create or invoke error returns
    ''' FAILURE with 'CheckLineup failed.' and the exception text.
    ''' </summary>
    Public Function CheckLineup(ByRef OC_ID As String,
                                ByRef CheckLineupDLL As String,
                                ByRef CheckLineupTypeName As String,
                                ByRef CheckLineupFunctionName As String,
                                ByRef ErrorMsg As String) As Integer

        On Error GoTo lCheckLineupErr

        ' This function will call a user defined function to verify the lineup

        Dim R As Integer
        Dim ReturnMsg As String
        Dim CheckLineupFunctionParameters(2) As Object
        Dim OCollFieldsClass As Object


        If Len(OC_ID) <= 0 Then
            ' No object collection specified
            CheckLineup = SUCCESS
            Exit Function
        End If

        If Len(CheckLineupTypeName) <= 0 Then
            ' No type name specified
            CheckLineup = SUCCESS
            Exit Function
        End If

        If Len(CheckLineupFunctionName) <= 0 Then
            ' No function name specified
            CheckLineup = SUCCESS
            Exit Function
        End If

        ' LoadFrom loads the assembly by file path. CreateInstance returns Nothing for a type name
        ' it cannot find, and the GetType call below then raises into the handler.
        With System.Reflection.Assembly.LoadFrom(CheckLineupDLL)
            OCollFieldsClass = .CreateInstance(CheckLineupTypeName)
        End With

        ' Call to verify lineup

        CheckLineupFunctionParameters(0) = R
        CheckLineupFunctionParameters(1) = ReturnMsg
        CheckLineupFunctionParameters(2) = OC_ID


        ' InvokeMember copies ByRef results back into the argument array, which is why R and the
        ' message are read from the array afterwards rather than from the locals.
        OCollFieldsClass.GetType.InvokeMember(CheckLineupFunctionName,
                                              Reflection.BindingFlags.InvokeMethod,
                                              Nothing,
                                              OCollFieldsClass,
                                              CheckLineupFunctionParameters)

        R = CheckLineupFunctionParameters(0)
        ReturnMsg = CheckLineupFunctionParameters(1)
        ' ErrorMsg is overwritten even when the routine succeeds, with whatever message it
        ' returned, which may be Nothing.
        ErrorMsg = ReturnMsg

        'Set return value to R
        Return R

lCheckLineupErr:
        ' Set error return value
        ErrorMsg = "CheckLineup failed. " & Err.Description
        CheckLineup = FAILURE
        Exit Function

    End Function

    ''' <summary>
    ''' Saves a search in an object collection together with the lineup panel's identifier,
    ''' description, narrative, grid size and search type. A non-empty ImageCategory code is first
    ''' turned into its C_ID, and a failed category lookup stops before any write. With no category,
    ''' an empty C_ID is saved.
    ''' </summary>
    Public Function Save_Search(ByVal DSN As String,
                                ByVal DBUserName As String,
                                ByVal DBPassword As String,
                                ByVal Site As String,
                                ByVal UserName As String,
                                ByVal Password As String,
                                ByVal D_ID As String,
                                ByVal SearchID As Integer,
                                ByVal Matches As Integer,
                                ByVal Universe As Integer,
                                ByVal SM_ID As String,
                                ByVal ImageCategory As String,
                                ByVal CustomSearch As String,
                                ByRef PanelInfo As clsLineupPanelInfo,
                                ByRef ErrorMsg As String) As Integer

        On Error GoTo lSave_Search

        Dim PMRetVal As Integer
        Dim objPMObjColl As PMObjCollDB.clsPMObjCollDB
        Dim C_ID As String = String.Empty

        ' Default return value (Error)
        Save_Search = FAILURE

        ' Nothing also compares equal to String.Empty, so an unset category skips the lookup as
        ' well.
        If ImageCategory <> String.Empty Then
            ' Retrieve Image Category C_ID
            PMRetVal = Retrieve_ImageCategory(DSN,
                                             DBUserName,
                                             DBPassword,
                                             Site,
                                             UserName,
                                             Password,
                                             ImageCategory,
                                             C_ID,
                                             ErrorMsg)
            If PMRetVal <> 0 Then
                Exit Function
            End If
        End If

        'Create the Object Collection class
        objPMObjColl = New PMObjCollDB.clsPMObjCollDB

        With objPMObjColl
            .DSN = DSN
            .DBUserName = DBUserName
            .DBPassword = DBPassword

            .Site = Site
            .UserName = UserName
            .Password = Password
        End With
        ' Update object collection lineup panel info
        PMRetVal = objPMObjColl.SaveSearch(PanelInfo.Identifier,
                                           PanelInfo.Description,
                                           PanelInfo.Narrative,
                                           PanelInfo.TableDef.Rows,
                                           PanelInfo.TableDef.Cols,
                                           SM_ID,
                                           SearchID,
                                           Matches,
                                           Universe,
                                           C_ID,
                                           PanelInfo.SearchType,
                                           CustomSearch,
                                           PanelInfo.OC_ID)

        ' A failed save leaves the preset FAILURE and takes ErrorMsg from the collection class.
        If PMRetVal Then
            ErrorMsg = objPMObjColl.LastError
            Exit Function
        End If

        'Set success return value
        Save_Search = SUCCESS
        Exit Function

lSave_Search:
        ErrorMsg = "Error saving search:  " & CStr(Err.Number) & " " & Err.Description
        Exit Function

    End Function

    ''' <summary>
    ''' Deletes the object collection PanelInfo.OC_ID through DeleteCollEX. PanelInfo itself is not
    ''' changed, so the caller still holds its images and OC_ID afterwards.
    ''' </summary>
    Public Function Delete_Lineup(ByVal DSN As String,
                                  ByVal DBUserName As String,
                                  ByVal DBPassword As String,
                                  ByVal Site As String,
                                  ByVal UserName As String,
                                  ByVal Password As String,
                                  ByRef PanelInfo As clsLineupPanelInfo,
                                  ByRef ErrorMsg As String) As Integer

        On Error GoTo lDelete_Lineup

        ' This function will return whether the collection was deleted

        Dim PMRetVal As Integer
        Dim clsPMObjColl As PMObjCollDB.clsPMObjCollDB

        ' Default return value (Error)
        Delete_Lineup = FAILURE

        'Create object collection object
        clsPMObjColl = New PMObjCollDB.clsPMObjCollDB
        With clsPMObjColl
            .DSN = DSN
            .DBUserName = DBUserName
            .DBPassword = DBPassword
            .Site = Site
            .UserName = UserName
            .Password = Password
        End With

        ' Delete object collection
        ' Return error if function doesn't succeed
        PMRetVal = clsPMObjColl.DeleteCollEX(PanelInfo.OC_ID)
        If PMRetVal Then
            ErrorMsg = clsPMObjColl.LastError
            Exit Function
        End If

        'Set return value to success
        Delete_Lineup = SUCCESS
        Exit Function

lDelete_Lineup:
        ErrorMsg = "Error deleting lineup:  " & CStr(Err.Number) & " " & Err.Description
        Exit Function

    End Function

    ''' <summary>
    ''' Reads object O_ID and returns the first element of its variant data, the image bytes, in
    ''' Image. When no row comes back it reports 'Unable to find Image.'. Success returns SUCCESS,
    ''' and every failure keeps the TABLE_ERROR preset.
    ''' </summary>
    Public Function RetrieveImageByO_ID(ByVal DSN As String,
                                        ByVal DBUserName As String,
                                        ByVal DBPassword As String,
                                        ByVal Site As String,
                                        ByVal UserName As String,
                                        ByVal Password As String,
                                        ByVal O_ID As String,
                                        ByRef Image() As Byte,
                                        ByRef ErrorMsg As String) As Integer

        On Error GoTo lRetrieveImageByO_ID

        Dim objPMObject As PMObjectDB.clsPMObjectDB
        Dim Columns() As String
        Dim Data() As String
        Dim Rows As Integer
        Dim DataVar As Object
        Dim ArrayLength As Integer
        Dim PMRetVal As Integer

        ' Default return value (Error)
        RetrieveImageByO_ID = TABLE_ERROR

        objPMObject = New PMObjectDB.clsPMObjectDB
        With objPMObject
            .DSN = DSN
            .DBUserName = DBUserName
            .DBPassword = DBPassword
            .Site = Site
            .UserName = UserName
            .Password = Password
        End With

        ' Retrieve fills both the string columns and a separate variant array; only the variant
        ' array is used here.
        PMRetVal = objPMObject.Retrieve(O_ID, Columns, Data, DataVar, Rows)

        If PMRetVal Then
            ErrorMsg = objPMObject.LastError
            Exit Function
        End If

        If Rows < 1 Then
            ErrorMsg = "Unable to find Image."
            Exit Function
        End If

        ArrayLength = (UBound(DataVar(0)) + 1)
        ReDim Image(ArrayLength)

        Image = DataVar(0)

        'Set success return value
        RetrieveImageByO_ID = SUCCESS
        Exit Function

lRetrieveImageByO_ID:
        ErrorMsg = "Error retrieving image:  " & CStr(Err.Number) & " " & Err.Description
        Exit Function

    End Function
    ''' <summary>
    ''' Encodes bytes as uppercase hexadecimal, two characters per byte, so the text is twice as
    ''' long as the input. Hex drops leading zeros, hence the padding: byte 10 comes out as "A" and
    ''' is stored as "0A", byte 255 as "FF". ConvertImageDataToByte reverses the encoding. An empty
    ''' array gives an empty string.
    ''' </summary>
    Private Sub ConvertImageDataToString(ByVal Image() As Byte,
                                        ByRef BinaryImageData As String)

        ' This subroutine will convert the image binary data to string

        Dim i As Integer
        Dim Temp As String

        BinaryImageData = ""

        ' A StringBuilder avoids building a new string for every byte of what can be a large
        ' image.
        Dim b As New StringBuilder
        For i = 0 To UBound(Image)
            Temp = Hex(Image(i))
            If Len(Temp) = 1 Then
                Temp = "0" & Temp
            End If
            b.Append(Temp)

        Next i

        BinaryImageData = b.ToString

    End Sub

    ''' <summary>
    ''' Asks the object collection class for the OC_ID associated with SearchID, passing the search
    ''' id as text, and returns that id in OC_ID.
    ''' </summary>
    Public Function SearchCriteriaRetrieve(ByVal DSN As String, _
                                           ByVal DBUserName As String, _
                                           ByVal DBPassword As String, _
                                           ByVal Site As String, _
                                           ByVal UserName As String, _
                                           ByVal Password As String, _
                                           ByVal SearchID As Integer, _
                                           ByRef OC_ID As String, _
                                           ByRef ErrorMsg As String) As Integer

        On Error GoTo lSearchCriteriaRetrieve

        Dim PMRetVal As Integer
        Dim objPMObjColl As PMObjCollDB.clsPMObjCollDB

        ' Default return value (Error)
        SearchCriteriaRetrieve = TABLE_ERROR

        ' Create object collection object
        objPMObjColl = New PMObjCollDB.clsPMObjCollDB

        ' Set object collection DB info
        With objPMObjColl
            .DSN = DSN
            .DBUserName = DBUserName
            .DBPassword = DBPassword
            .Site = Site
            .UserName = UserName
            .Password = Password
        End With

        PMRetVal = objPMObjColl.SearchCriteriaRetrieve(CStr(SearchID), OC_ID)
        If PMRetVal Then
            ErrorMsg = objPMObjColl.LastError
            Exit Function
        End If

        ' Success
        SearchCriteriaRetrieve = TABLE_SUCCESS

        Exit Function

lSearchCriteriaRetrieve:
        ErrorMsg = "Error retrieving search criteria:  " & CStr(Err.Number) & " " & Err.Description
        Exit Function

    End Function

    ''' <summary>
    ''' Restores the criteria of an earlier search. It creates a fresh SearchDB, replacing the
    ''' caller's, reads the stored Tag, FieldTypeCode, Value1 and Value2 rows for SearchID and D_ID,
    ''' and copies each value into Record by field type. A SearchID of 0 or less skips the read and
    ''' only returns the new SearchDB. Select-list values go through RecordDB.GetCodeById to a code
    ''' id, dates and numbers become ranges from Value1 to Value2, and Alphanumeric and YesNo fields
    ''' take Value1. Other types are ignored.
    ''' </summary>
    Public Function SetSearchValues(ByVal DSN As String, _
                                    ByVal DBUserName As String, _
                                    ByVal DBPassword As String, _
                                    ByVal Site As String, _
                                    ByVal UserName As String, _
                                    ByVal SearchID As Integer, _
                                    ByRef D_ID As String, _
                                    ByRef RecordDB As PMRecordDB.clsPMRecordDB, _
                                    ByRef Record As PMRecord.clsPMRecord, _
                                    ByRef SearchDB As PMSearchDB.clsPMSearchDB, _
                                    ByRef ErrorMsg As String) As Integer

        On Error GoTo lSetSearchValues

        Dim PMRetVal As Integer
        Dim Columns() As String
        Dim Data() As String
        Dim Rows As Integer
        Dim TagIndex As Integer
        Dim FieldTypeCodeIndex As Integer
        Dim Value1Index As Integer
        Dim Value2Index As Integer
        Dim ColumnCount As Integer
        Dim i As Integer
        Dim DataIndex As Integer
        Dim Tag As String
        Dim FieldTypeCode As String
        Dim ColumnName As String
        Dim CT_ID As String

        ' Default return value (Error)
        SetSearchValues = TABLE_ERROR

        ' Create search object
        SearchDB = New PMSearchDB.clsPMSearchDB

        ' Set search DB info
        With SearchDB
            .DSN = DSN
            .DBUserName = DBUserName
            .DBPassword = DBPassword
            .Site = Site
            .UserName = UserName
        End With

        ' Retrieve search criteria if a search was performed
        If SearchID > 0 Then
            ' the values return are listed in an array in order
            ' of decreasing confidence value
            PMRetVal = SearchDB.RetrieveVal(SearchID, D_ID, Columns, Data, Rows)
            ' A failed read returns TABLE_ERROR with the search class's LastError, and Record is
            ' left untouched.
            If PMRetVal Then
                ErrorMsg = SearchDB.LastError
                Exit Function
            End If

            ' Assign values to the record object
            ' Modify as needed to handle null values returned.
            If Rows > 0 Then
                ColumnCount = Columns.GetUpperBound(0)
                ' Indexes are stored one higher than the column position so that 0 can mean 'not
                ' found' until they are decremented below.
                TagIndex = 0
                FieldTypeCodeIndex = 0
                Value1Index = 0
                Value2Index = 0
                i = 0
                While i < ColumnCount
                    ' Select each Column, locate it, pass data into their respective variables
                    ColumnName = Columns(i)
                    Select Case ColumnName
                        Case "Tag"
                            TagIndex = i + 1
                        Case "FieldTypeCode"
                            FieldTypeCodeIndex = i + 1
                        Case "Value1"
                            Value1Index = i + 1
                        Case "Value2"
                            Value2Index = i + 1
                        Case Else
                            ' Do Nothing
                    End Select

                    i = i + 1
                End While

                ' Unlike the other lookups in this module, each missing column is named in its own
                ' message.
                Dim ErrorMsgPortion As String = "Column not found in result set"
                ' Validate all the indexes
                If TagIndex = 0 Then
                    ErrorMsg = ErrorMsgPortion & ": Tag"
                    Exit Function
                End If
                TagIndex = TagIndex - 1
                If FieldTypeCodeIndex = 0 Then
                    ErrorMsg = ErrorMsgPortion & ": FieldTypeCode"
                    Exit Function
                End If
                FieldTypeCodeIndex = FieldTypeCodeIndex - 1
                If Value1Index = 0 Then
                    ErrorMsg = ErrorMsgPortion & ": Value1"
                    Exit Function
                End If
                Value1Index = Value1Index - 1
                If Value2Index = 0 Then
                    ErrorMsg = ErrorMsgPortion & ": Value2"
                    Exit Function
                End If
                Value2Index = Value2Index - 1

                ' Initialize the retrieved position
                i = 0
                ' Each stored row is one criterion, applied to the field named by its Tag.
                While i < Rows
                    DataIndex = i * ColumnCount

                    Tag = Data(DataIndex + TagIndex)
                    FieldTypeCode = Data(DataIndex + FieldTypeCodeIndex)
                    ' Single-select values are handled exactly like multi-select ones: both go
                    ' through the code lookup and SetFieldCodeOn.
                    If FieldTypeCode = "SingleSelectList" Then
                        FieldTypeCode = "MultiSelectList"
                    End If
                    If FieldTypeCode = "SingleSelectList" Or _
                        FieldTypeCode = "MultiSelectList" Then
                        ' Is a Single Select Field.
                        RecordDB.GetCodeById(Tag, Data(DataIndex + Value1Index), CT_ID)
                        ' SetFieldCodeOn is called only with a non-empty code id. An empty one
                        ' leaves the field unset without failing the restore.
                        If CT_ID <> "" Then
                            ' Retrieved the CT_ID successfully.
                            Record.SetFieldCodeOn(Tag, CT_ID)
                        End If
                    ElseIf FieldTypeCode = "Date" Or _
                                        FieldTypeCode = "DateTime" Or _
                                        FieldTypeCode = "Numeric" Then
                        ' Is a numeric or date field
                        Record.SetFieldRange(Tag, Data(DataIndex + Value1Index), Data(DataIndex + Value2Index))
                    ElseIf FieldTypeCode = "Alphanumeric" Or _
                                FieldTypeCode = "YesNo" Then
                        ' Is a Alphanumeric or Text.
                        ' Store the value into the data holder.
                        Record.SetFieldVal(Tag, Data(DataIndex + Value1Index))
                    End If
                    i = i + 1
                End While
            End If
        End If

        ' Success
        SetSearchValues = TABLE_SUCCESS

        Exit Function

lSetSearchValues:
        ErrorMsg = "Error retrieving search criteria:  " & CStr(Err.Number) & " " & Err.Description
        Exit Function

    End Function
    ''' <summary>
    ''' Loads the header of one object collection into a new clsObjColl: identifier, description,
    ''' narrative, grid size, search mode, stored search, image category, search type, custom search
    ''' and last D_ID. Exactly one row must come back, and none or several is an error. Columns are
    ''' located by name before any value is copied.
    ''' </summary>
    Public Function RetrieveLineupByOC_ID(ByVal DSN As String,
                                          ByVal DBUserName As String,
                                          ByVal DBPassword As String,
                                          ByVal Site As String,
                                          ByVal UserName As String,
                                          ByVal Password As String,
                                          ByVal OC_ID As String,
                                          ByRef ObjColl As clsObjColl,
                                          ByRef ErrorMsg As String) As Integer

        On Error GoTo lRetrieveLineupByOC_ID

        Dim PMRetVal As Integer
        Dim clsPMObjColl As PMObjCollDB.clsPMObjCollDB
        Dim ColumnNames() As String
        Dim Data() As String
        Dim Rows As Integer
        Dim ColumnIndex As Integer
        Dim ValueIndex As Integer
        Dim FieldCount As Integer
        Dim OC_IDInd As Integer
        Dim IdentifierInd As Integer
        Dim DescriptionInd As Integer
        Dim NarrativeInd As Integer
        Dim RowsInd As Integer
        Dim ColumnsInd As Integer
        Dim SearchInd As Integer
        Dim SearchModeDescInd As Integer
        Dim SM_IDInd As Integer
        Dim ImageCategoryIDInd As Integer
        Dim CustomSearchIDInd As Integer
        Dim SearchTypeInd As Integer
        Dim LastD_IDInd As Integer

        ' Default return value (Error)
        RetrieveLineupByOC_ID = TABLE_ERROR

        'Create object collection object
        clsPMObjColl = New PMObjCollDB.clsPMObjCollDB

        ' Initialize CDB settings
        With clsPMObjColl
            .DSN = DSN
            .DBUserName = DBUserName
            .DBPassword = DBPassword
            .Site = Site
            .UserName = UserName
            .Password = Password
        End With

        'Retrieve data
        PMRetVal = clsPMObjColl.RetrieveByOC_ID(OC_ID, ColumnNames, Data, Rows)

        If PMRetVal Then
            ErrorMsg = clsPMObjColl.LastError
            Exit Function
        End If

        ' An unknown OC_ID is an error here, not an empty result.
        If Rows < 1 Then
            ErrorMsg = "No object collection for OC_ID:  " & OC_ID
            Exit Function
        End If

        ' More than one row for a single OC_ID is also an error, so the caller always receives one
        ' collection.
        If Rows > 1 Then
            ErrorMsg = "More than one object collection returned for OC_ID:  " & OC_ID
            Exit Function
        End If

        'Get the Column Numbers if they don't come back in order 
        OC_IDInd = -1
        IdentifierInd = -1
        DescriptionInd = -1
        NarrativeInd = -1
        RowsInd = -1
        ColumnsInd = -1
        SM_IDInd = -1
        SearchModeDescInd = -1
        SearchInd = -1
        ImageCategoryIDInd = -1
        SearchTypeInd = -1
        CustomSearchIDInd = -1
        LastD_IDInd = -1

        'Loop through the column fields 
        For ColumnIndex = 0 To UBound(ColumnNames)
            ValueIndex = ColumnIndex

            ' The name match is exact, so a column returned under another spelling counts as
            ' missing.
            Select Case ColumnNames(ValueIndex)
                Case "OC_ID"
                    OC_IDInd = ColumnIndex
                Case "Identifier"
                    IdentifierInd = ColumnIndex
                Case "Description"
                    DescriptionInd = ColumnIndex
                Case "Narrative"
                    NarrativeInd = ColumnIndex
                Case "Rows"
                    RowsInd = ColumnIndex
                Case "Columns"
                    ColumnsInd = ColumnIndex
                Case "SM_ID"
                    SM_IDInd = ColumnIndex
                Case "SearchModeDesc"
                    SearchModeDescInd = ColumnIndex
                Case "Search"
                    SearchInd = ColumnIndex
                Case "ImageCategoryID"
                    ImageCategoryIDInd = ColumnIndex
                Case "SearchType"
                    SearchTypeInd = ColumnIndex
                Case "CustomSearchID"
                    CustomSearchIDInd = ColumnIndex
                Case "LastD_ID"
                    LastD_IDInd = ColumnIndex
                Case Else
                    ' Do nothing
            End Select
        Next ColumnIndex

        ' Validate all the indexes
        If OC_IDInd = -1 Then
            ErrorMsg = "Column OC_ID not found in result set."
            Exit Function
        End If
        If DescriptionInd = -1 Then
            ErrorMsg = "Column Description not found in result set."
            Exit Function
        End If
        If NarrativeInd = -1 Then
            ErrorMsg = "Column Narrative not found in result set."
            Exit Function
        End If
        If RowsInd = -1 Then
            ErrorMsg = "Column Rows not found in result set."
            Exit Function
        End If
        If ColumnsInd = -1 Then
            ErrorMsg = "Column Columns not found in result set."
            Exit Function
        End If
        If SM_IDInd = -1 Then
            ErrorMsg = "Column SM_ID not found in result set."
            Exit Function
        End If
        If SearchModeDescInd = -1 Then
            ErrorMsg = "Column SearchModeDesc not found in result set."
            Exit Function
        End If
        If SearchInd = -1 Then
            ErrorMsg = "Column Search not found in result set."
            Exit Function
        End If
        If ImageCategoryIDInd = -1 Then
            ErrorMsg = "Column ImageCategoryID not found in result set."
            Exit Function
        End If
        If SearchTypeInd = -1 Then
            ErrorMsg = "Column SearchType not found in result set."
            Exit Function
        End If
        If CustomSearchIDInd = -1 Then
            ErrorMsg = "Column CustomSearchID not found in result set."
            Exit Function
        End If
        If LastD_IDInd = -1 Then
            ErrorMsg = "Column LastD_ID not found in result set."
            Exit Function
        End If

        ' Only one row can reach this loop, so ObjColl is filled once, from the start of Data.
        For ColumnIndex = 0 To Rows - 1
            FieldCount = ColumnIndex * ColumnNames.GetUpperBound(0)

            ObjColl = New clsObjColl

            ObjColl.OC_ID = Data(FieldCount + OC_IDInd)
            ObjColl.Identifier = Data(FieldCount + IdentifierInd)
            ObjColl.Description = Data(FieldCount + DescriptionInd)
            ObjColl.Narrative = Data(FieldCount + NarrativeInd)
            ObjColl.Rows = Data(FieldCount + RowsInd)
            ObjColl.Columns = Data(FieldCount + ColumnsInd)
            ObjColl.SM_ID = Data(FieldCount + SM_IDInd)
            ObjColl.SearchModeDesc = Data(FieldCount + SearchModeDescInd)
            ObjColl.Search = Data(FieldCount + SearchInd)
            ObjColl.ImageCategoryID = Data(FieldCount + ImageCategoryIDInd)
            ObjColl.SearchType = Data(FieldCount + SearchTypeInd)
            ObjColl.CustomSearchID = Data(FieldCount + CustomSearchIDInd)
            ObjColl.LastD_ID = Data(FieldCount + LastD_IDInd)

        Next ColumnIndex

        'Set success return value
        RetrieveLineupByOC_ID = TABLE_SUCCESS
        Exit Function

lRetrieveLineupByOC_ID:
        ErrorMsg = "Error retrieving object collection information:  " & CStr(Err.Number) & " " & Err.Description
        Exit Function

    End Function

    ''' <summary>
    ''' Decodes the hex text made by ConvertImageDataToString, two characters per byte: "0AFF"
    ''' becomes the bytes 10 and 255. An empty string gives a zero-length array. There is no error
    ''' handler, so an odd length or a pair that is not hexadecimal raises to the caller.
    ''' </summary>
    Private Sub ConvertImageDataToByte(ByVal BinaryImageData As String,
                                        ByRef Image() As Byte)

        ' This subroutine will convert the image binary data to byte
        Dim i As Integer
        Dim hex As String
        Dim Counter As Integer

        Counter = 0

        ' The array size is fixed from the text length before the loop: 4 characters give ReDim
        ' Image(1), which holds two bytes.
        ReDim Image(BinaryImageData.Length \ 2 - 1)

        ' Counter walks the text two characters at a time while i walks the byte array. The &H
        ' prefix makes CByte read each pair as a hexadecimal literal.
        While Counter < BinaryImageData.Length
            ' Represents new hex value
            hex = "&H" & BinaryImageData.Substring(Counter, 2)

            ' Convert the hex value to a byte
            Image(i) = CByte(hex)

            'Increment hex by 2 to get next portion
            Counter = Counter + 2

            ' Increment image byte location by 1
            i = i + 1
        End While

    End Sub

    ''' <summary>
    ''' Fills NumImages slots of PanelInfo.ImageCollection with images from an IndexServer group,
    ''' starting at slot ImagePosCount. Slots that already hold an image are left alone. A missing
    ''' slot 1 is filled with ISList.Last, and every later missing slot with ISList.Prev.
    ''' ImagePosCount is ByRef and ends one past the last slot handled, so the next call continues
    ''' from there. Example: an empty collection with ImagePosCount 1 and NumImages 6 fetches slots
    ''' 1 to 6 and leaves ImagePosCount at 7.
    ''' </summary>
    Public Function GetIndexServerPage(ByVal NumImages As Integer,
                                       ByRef ImagePosCount As Integer,
                                       ByRef ISList As PMISGroup.clsPMISGroup,
                                       ByRef PanelInfo As clsWitnessInfo,
                                       ByRef ErrorMsg As String) As Integer

        On Error GoTo lGetIndexServerPage

        ' This function returns the next set of index server images or 
        ' returns the first set of images if there are no more images to be returned.

        Dim PMRetVal As Integer
        Dim Counter As Integer
        Dim Image As clsLineupImage

        ' Default return value (Error)
        GetIndexServerPage = TABLE_ERROR

        ' For each number of images
        For Counter = 1 To NumImages
            ' Lineup Image object set to blank
            Image = New clsLineupImage

            ' Under Resume Next, a missing key skips the assignment and leaves the blank image.
            ' This is how empty slots are found.
            On Error Resume Next
            Image = PanelInfo.ImageCollection(CStr(ImagePosCount))
            On Error GoTo lGetIndexServerPage

            ' If there is no image, get the image
            If Image.O_ID = "" Then
                'Initialize criminal for previous
                If ImagePosCount = 1 Then
                    PMRetVal = ISList.Last(Image.O_ID,
                                           Image.ImageCategory)

                    ' Check if there is an error
                    If PMRetVal Then
                        ErrorMsg = ISList.LastError
                        Exit Function
                    End If
                Else
                    ' If there is an image, sort for the next available image
                    PMRetVal = ISList.Prev(Image.O_ID,
                                           Image.ImageCategory)

                    ' Check if there is an error
                    If PMRetVal Then
                        ErrorMsg = ISList.LastError
                        Exit Function
                    End If
                End If

                ' Set the position
                Image.Position = ImagePosCount

                ' If there is an O_ID, it adds it to the list.
                ' If there is no O_ID or another criminal, it cancels the search
                If Image.O_ID <> "" Then
                    ' An empty O_ID from the group ends the page early, and ImagePosCount is left
                    ' pointing at the slot that could not be filled.
                    PanelInfo.ImageCollection.Add(Image, CStr(Image.Position))
                Else
                    Exit For
                End If
            End If
            ' Increment collection counter
            ImagePosCount = ImagePosCount + 1
        Next

        ' Set success return value
        GetIndexServerPage = TABLE_SUCCESS

        Exit Function

lGetIndexServerPage:
        ErrorMsg = "Error retrieving indexserver page:  " & CStr(Err.Number) & " " & Err.Description
        Exit Function

    End Function

    ''' <summary>
    ''' Pages like GetIndexServerPage, but fed by a custom search. Slot 1 opens the result with
    ''' RetrieveObjFirst and records where the O_ID and ObjectCategoryCode columns are, and later
    ''' slots take RetrieveObjNext. The positions are kept in PanelInfo.CSO_IDIndex and
    ''' CSImageCategoryIndex because RetrieveObjNext returns no column names, so a call that starts
    ''' after slot 1 relies on positions saved by an earlier call. No first match is an error ('No
    ''' matches.'), while running out later only ends the page.
    ''' </summary>
    Public Function GetCustomSearchPage(ByVal NumImages As Integer,
                                        ByVal SearchID As Integer,
                                        ByRef ImagePosCount As Integer,
                                        ByRef SearchCDB As PMSearchCDB.clsPMSearchCDB,
                                        ByRef PanelInfo As clsWitnessInfo,
                                        ByRef ErrorMsg As String) As Integer

        On Error GoTo lGetCustomSearchPage

        ' This function returns the next set of custom search images or 
        ' returns the first set of images if there are no more images to be returned.

        Dim PMRetVal As Integer
        Dim Columns() As String
        Dim Data() As String
        Dim FoundMatch As Boolean
        Dim i As Integer
        Dim Counter As Integer
        Dim Image As clsLineupImage
        Dim ColumnName As String
        Dim ImageCategoryIndex As Integer

        ' Default return value (Error)
        GetCustomSearchPage = TABLE_ERROR

        ' For each number of images
        For Counter = 1 To NumImages
            ' Lineup Image object set to blank
            Image = New clsLineupImage

            On Error Resume Next
            Image = PanelInfo.ImageCollection(CStr(ImagePosCount))
            On Error GoTo lGetCustomSearchPage

            ' If there is no image, get the image
            If Image.O_ID = "" Then
                ' Get first image if it is first loop
                If ImagePosCount = 1 Then
                    ' Initialize for first record
                    PMRetVal = SearchCDB.RetrieveObjFirst(SearchID,
                                                          PanelInfo.ImageCategoryC_ID,
                                                          PanelInfo.CustomSearchID,
                                                          PanelInfo.SearchProc,
                                                          Columns,
                                                          Data,
                                                          FoundMatch)

                    ' Check if there is an error
                    If PMRetVal Then
                        ErrorMsg = SearchCDB.LastError
                        Exit Function
                    End If

                    ' Check if there was a match
                    If FoundMatch = False Then
                        ErrorMsg = "No matches."
                        Exit Function
                    End If

                    ' Get position of O_ID column
                    ColumnName = "O_ID"
                    ' FindIndex gives a 1-based position with 0 for missing, so 0 is the error
                    ' case and the stored index is one less.
                    i = FindIndex(Columns, ColumnName)
                    If i = 0 Then
                        ErrorMsg = "Image id (O_ID) was not returned from procedure."
                        Exit Function
                    End If
                    i = i - 1
                    PanelInfo.CSO_IDIndex = i

                    ' Get position of Object Category
                    ColumnName = "ObjectCategoryCode"
                    ImageCategoryIndex = FindIndex(Columns, ColumnName)
                    If ImageCategoryIndex = 0 Then
                        ErrorMsg = "Image Category was not returned from procedure."
                        Exit Function
                    End If
                    ImageCategoryIndex = ImageCategoryIndex - 1
                    PanelInfo.CSImageCategoryIndex = ImageCategoryIndex
                Else
                    ' For all other repetitions of the loop, get the next record
                    ' after the previous one
                    PMRetVal = SearchCDB.RetrieveObjNext(Data,
                                                         FoundMatch)
                    ' Check if there is an error
                    If PMRetVal Then
                        ErrorMsg = SearchCDB.LastError
                        Exit Function
                    End If
                End If

                ' Set the position
                ' If there is no more matches, exit
                If FoundMatch = True Then
                    ' Each row is read through the saved positions, so Data must keep the column
                    ' layout of the first result.
                    Image.O_ID = Data(PanelInfo.CSO_IDIndex)
                    Image.Position = ImagePosCount
                    Image.ImageCategory = Data(PanelInfo.CSImageCategoryIndex)
                    PanelInfo.ImageCollection.Add(Image, CStr(Image.Position))
                Else
                    Exit For
                End If

            End If

            ' Increment collection counter
            ImagePosCount = ImagePosCount + 1
        Next

        ' Set success return value
        GetCustomSearchPage = TABLE_SUCCESS

        Exit Function

lGetCustomSearchPage:
        ErrorMsg = "Error retrieving indexserver page:  " & CStr(Err.Number) & " " & Err.Description
        Exit Function

    End Function


    ''' <summary>
    ''' Builds the small information table shown under an image. It resolves the image's record
    ''' (R_ID and D_ID) from O_ID, reads that record, and lists up to four fields as prompt and
    ''' value rows, picking the lowest positive priorities from GetFieldInsUpd. Building is tried at
    ''' most twice and stops once at least two rows are produced. Any lookup failure jumps to the
    ''' handler, which returns an empty table without an ID, so the caller always gets a table back.
    ''' </summary>
    Private Function FillLineupData(ByVal DSN As String, _
                                ByVal DBUserName As String, _
                                ByVal DBPassword As String, _
                                ByVal Site As String, _
                                ByVal SI_ID As String, _
                                ByVal UserName As String, _
                                ByVal Password As String, _
                                ByRef O_ID As String) As HtmlTable

        On Error GoTo lFillLineupDataErr

        Dim Columns() As String
        Dim Data() As String

        Const FieldCnt As Integer = 4
        Dim FldPriority As Integer


        Dim k As Integer
        Dim j As Integer
        Dim l As Integer
        Dim s As Integer
        Dim Inserted As Boolean
        Dim Increment As Integer

        Const MaxDataFields = 4

        ' The slots hold the chosen fields in priority order; only the first FieldCnt of them are
        ' filled and read.
        Dim sFieldPrompts(FieldCnt) As FieldInfo
        Dim NewField As FieldInfo

        Dim LocFieldTypeCode As String
        Dim sFieldPrompt As String
        Dim rowCount As Integer
        Dim n As Integer
        Dim lPMRetVal As Integer
        Dim R_ID As String
        Dim D_ID As String

        Dim oRecordDB As PMRecordDB.clsPMRecordDB

        ' This function fills up the information layer of a image
        ' (Pops up the information layer of a image)

        Dim Table As HtmlTable
        Dim Row As HtmlTableRow
        Dim Cell As HtmlTableCell
        Dim Label As Label
        Dim PMRetVal As Integer
        Dim Filled As Boolean

        Dim clsPMObjectDB As New PMObjectDB.clsPMObjectDB

        With clsPMObjectDB
            .DSN = DSN
            .DBUserName = DBUserName
            .DBPassword = DBPassword
            .Site = Site
            .UserName = UserName
            .Password = Password
        End With

        ' Check if there is a O_ID
        If IsNothing(O_ID) = False Then
            ' R_ID and D_ID come from the object itself, so the table shows the record that owns
            ' the image, whatever D_ID the panel was built for.
            PMRetVal = clsPMObjectDB.RetrieveR_ID_D_ID(O_ID, R_ID, D_ID)
            If PMRetVal Then
                GoTo lFillLineupDataErr
            End If
            If Len(R_ID) <= 0 Or Len(D_ID) <= 0 Then
                GoTo lFillLineupDataErr
            End If

            ' Try up to twice until the table is filled
            Filled = False
            n = 0
            While n < 2 And Not Filled
                ' A new record object is created on each attempt, so a retry starts with a fresh
                ' Init and Retrieve.
                oRecordDB = Nothing
                oRecordDB = New PMRecordDB.clsPMRecordDB
                With oRecordDB
                    .DSN = DSN
                    .DBUserName = DBUserName
                    .DBPassword = DBPassword
                    .UserName = UserName
                    .Password = Password
                    .Site = Site
                    .SI_ID = SI_ID
                    .R_ID = R_ID
                    .D_ID = D_ID

                    lPMRetVal = .Init
                    If lPMRetVal Then
                        GoTo lFillLineupDataErr
                    End If
                    'Get the record
                    lPMRetVal = .Retrieve(Columns, Data, rowCount)
                    If lPMRetVal Then
                        GoTo lFillLineupDataErr
                    End If

                    Dim R_IDIndex As Integer
                    ' A result without an R_ID column is treated as a failure and produces the
                    ' empty table.
                    R_IDIndex = FindIndex(Columns, "R_ID")
                    If R_IDIndex = 0 Then
                        GoTo lFillLineupDataErr
                    End If
                    R_IDIndex = R_IDIndex - 1


                    'Parse the field information and store

                    Dim ColCnt As Integer
                    ColCnt = UBound(Columns)
                    j = 0
                    For k = 0 To FieldCnt - 1
                        ' The value 1000 marks an empty slot. A real field needs a priority below
                        ' it to be inserted, and only slots below 1000 become rows.
                        sFieldPrompts(k).iInsUpd = 1000
                        sFieldPrompts(k).sPrompt = ""
                        sFieldPrompts(k).sValue = ""
                    Next




                    ' For each piece of data in the columns do the following
                    For l = 0 To ColCnt - 1
                        ' If the Data is not equal to R_ID which we already know the
                        ' retrieved record ID, process it
                        If l <> R_IDIndex Then
                            ' Get the prompt, type and priority of the field
                            ' and keep the fields with the highest priority
                            oRecordDB.GetFieldPrompt(Columns(l), sFieldPrompt)
                            'If the Field Prompt is Null then don't save the value.
                            If sFieldPrompt <> "" Then
                                ' Only these field types are shown. Fields with an empty prompt or
                                ' a priority of 0 or less are also left out.
                                oRecordDB.GetFieldTypeCode(Columns(l), LocFieldTypeCode)
                                If LocFieldTypeCode = "Alphanumeric" _
                                Or LocFieldTypeCode = "Numeric" _
                                Or LocFieldTypeCode = "YesNo" _
                                Or LocFieldTypeCode = "Date" _
                                Or LocFieldTypeCode = "DateTime" _
                                Or LocFieldTypeCode = "Text" _
                                Or LocFieldTypeCode = "SingleSelectList" _
                                Then

                                    oRecordDB.GetFieldInsUpd(Columns(l), FldPriority)
                                    If FldPriority > 0 Then

                                        NewField.iInsUpd = FldPriority
                                        NewField.sPrompt = sFieldPrompt
                                        NewField.sValue = ""

                                        ' With no record row the prompts are still listed, each
                                        ' with an empty value.
                                        If rowCount > 0 Then
                                            ' Validate if field type code is Single Select List
                                            ' If Not insert the value
                                            ' If it is a Single Select List, then
                                            ' find the code and insert the description
                                            If LocFieldTypeCode = "SingleSelectList" Then
                                                ' Select-list values are shown as their code
                                                ' description instead of the stored code. Data(l)
                                                ' lies in the first row, and later rows are never
                                                ' read.
                                                NewField.sValue = RetrieveCodeDesc(DSN, DBUserName, DBPassword, Site, Columns(l), Data(l), oRecordDB)
                                            Else
                                                NewField.sValue = Data(l)
                                            End If
                                        End If

                                        ' Insert the field in order of priority
                                        Inserted = False
                                        ' Insertion into the sorted slots: the new field goes
                                        ' before the first slot with a larger priority, the rest
                                        ' shift down, and the last is dropped. Example: slots [2,
                                        ' 5, 1000, 1000] and a new priority 3 become [2, 3, 5,
                                        ' 1000]. Equal priorities keep the earlier field first
                                        ' because the test is strictly less than.
                                        For k = 0 To FieldCnt - 1
                                            If Not Inserted Then
                                                If NewField.iInsUpd < sFieldPrompts(k).iInsUpd Then
                                                    Inserted = True
                                                    Increment = FieldCnt - 1
                                                    While Increment > k
                                                        sFieldPrompts(Increment) = sFieldPrompts(Increment - 1)
                                                        Increment = Increment - 1
                                                    End While
                                                    sFieldPrompts(k) = NewField
                                                End If
                                            End If
                                        Next

                                    End If
                                End If
                            End If
                        End If
                    Next l


                    'Create the table

                    l = 0
                    ' s caps the output at four rows, the same limit as MaxDataFields. Empty
                    ' slots, which still hold 1000, are skipped without using up a row.
                    s = 4
                    k = 0
                    Table = New HtmlTable()
                    Table.CellPadding = "0"
                    Table.CellSpacing = "0"
                    ' The table's ID is the image's O_ID, the same value written into the O_ID
                    ' attribute of the image cell.
                    Table.ID = O_ID
                    While k < MaxDataFields And l < s
                        If sFieldPrompts(k).iInsUpd < 1000 Then
                            Row = New HtmlTableRow()
                            Table.Rows.Add(Row)

                            Cell = New HtmlTableCell()
                            Cell.NoWrap = True
                            Cell.Align = "left"
                            Label = New Label()

                            Label.CssClass = "spanWhite"
                            Label.Text = sFieldPrompts(k).sPrompt
                            Cell.Controls.Add(Label)

                            Table.Rows(Table.Rows.Count - 1).Cells.Add(Cell)

                            Cell = New HtmlTableCell()
                            Cell.NoWrap = True
                            Cell.Align = "left"
                            Label = New Label()

                            Label.CssClass = "spanWhite"
                            Label.Text = sFieldPrompts(k).sValue

                            Cell.Controls.Add(Label)
                            Table.Rows(Table.Rows.Count - 1).Cells.Add(Cell)

                            l = l + 1
                        End If
                        k = k + 1
                    End While

                    'Checks if there is at least the number of fields in the row  
                    If l > 1 Then
                        ' Two or more rows count as filled. A one-row result triggers the single
                        ' retry, and if the retry also yields one row, that table is returned
                        ' anyway.
                        Filled = True
                    End If

                End With

                n = n + 1
            End While

        Else

            ' Create a table to return
            Table = New HtmlTable()
            Table.CellPadding = "0"
            Table.CellSpacing = "0"
            Table.ID = O_ID

        End If

        Return Table

lFillLineupDataErr:
        ' Create a table to return
        Table = New HtmlTable()
        Table.CellPadding = "0"
        Table.CellSpacing = "0"
        Return Table
    End Function

    ''' <summary>
    ''' Turns a select-list code into its description for display. It falls back to the code itself
    ''' when the code is empty, the field has no code table, the lookup fails or finds nothing, or
    ''' the result has no Description column. An unexpected error returns an error text instead, and
    ''' that text then appears as the field's value in the information table.
    ''' </summary>
    Private Function RetrieveCodeDesc(ByVal DSN As String,
                                       ByVal DBUserName As String,
                                       ByVal DBPassword As String,
                                       ByVal Site As String,
                                       ByVal Tag As String,
                                       ByVal Code As String,
                                       ByVal oRecordDB As PMRecordDB.clsPMRecordDB) As String
        On Error GoTo lRetrieveCodeDescErr

        Dim PMRetVal As Integer
        Dim objPMCodes As PMCodesDB.clsPMCodesDB
        Dim Columns() As String
        Dim Data() As String
        Dim Rows As Integer
        Dim DescriptionIndex As Integer
        Dim FieldCTID As String
        Dim DefaultValue As String

        DefaultValue = Code
        ' An empty code has nothing to translate and is returned as it is.
        If Code = "" Then
            Return DefaultValue
        End If

        objPMCodes = New PMCodesDB.clsPMCodesDB
        With objPMCodes
            .DSN = DSN
            .DBUserName = DBUserName
            .DBPassword = DBPassword
            .Site = Site
        End With

        'Get the Field CT_ID
        oRecordDB.GetFieldCT_ID(Tag, FieldCTID)

        ' GetFieldCT_ID gives the code table behind the field; without one there is nothing to
        ' look up.
        If FieldCTID = "" Then
            Return DefaultValue
        End If

        PMRetVal = objPMCodes.Retrieve(FieldCTID, Code, Columns, Data, Rows)

        If PMRetVal Then
            Return DefaultValue
        End If
        If Rows <= 0 Then
            Return DefaultValue
        End If

        DescriptionIndex = FindIndex(Columns, "Description")
        If DescriptionIndex = 0 Then
            Return DefaultValue
        End If
        'decrement the value
        DescriptionIndex = DescriptionIndex - 1


        ' Only the first returned row is used, so a code listed more than once shows its first
        ' description.
        Return Data(DescriptionIndex)

lRetrieveCodeDescErr:
        ' Set error return value
        Return "Error retrieving description for code:  " & Tag & ":  " & CStr(Err.Number) & " " & Err.Description

    End Function

    ''' <summary>
    ''' Loads a saved object collection and uses its Search value to decide which panel it fills.
    ''' Search = 0 makes it the lineup panel, with its grid size, mode and stored images; any other
    ''' value makes it a review panel whose candidates are rebuilt from the stored search. PanelInfo
    ''' is always replaced by a new object, even in the review branch, where it keeps its empty
    ''' defaults. ReviewPanelInfo is replaced only in that branch.
    ''' </summary>
    Public Function Retrieve_Lineup_Info(ByVal DSN As String, _
                                         ByVal DBUserName As String, _
                                         ByVal DBPassword As String, _
                                         ByVal Site As String, _
                                         ByVal SI_ID As String, _
                                         ByVal UserName As String, _
                                         ByVal OC_ID As String, _
                                         ByRef PanelInfo As clsLineupPanelInfo, _
                                         ByRef ReviewPanelInfo As clsLineupPanelInfo, _
                                         ByRef Mode As String, _
                                         ByRef SearchId As Integer, _
                                         ByRef ErrorMsg As String) As Integer


        On Error GoTo lRetrieve_Lineup_Info

        Dim PMRetVal As Integer
        Dim ObjColl As clsObjColl

        'Lineup retrieval process

        ' Default return value (Error)
        Retrieve_Lineup_Info = TABLE_ERROR

        ' Retrieve Lineup info and construct the panelinfo
        PMRetVal = RetrieveLineupByOC_ID(DSN, DBUserName, DBPassword,
                                         Site, UserName, "",
                                         OC_ID, ObjColl, ErrorMsg)

        If PMRetVal Then
            Exit Function
        End If

        ' Initialize the objects
        PanelInfo = New clsLineupPanelInfo
        PanelInfo.CurrentPage = 1
        PanelInfo.TableDef = New clsImageTableDef
        PanelInfo.ImageCollection = New Collection
        ' The freshly loaded lineup matches what is stored, so it starts with no pending save.
        PanelInfo.SaveNeeded = False

        If ObjColl.Search = 0 Then
            PanelInfo.OC_ID = OC_ID
            PanelInfo.Identifier = ObjColl.Identifier
            PanelInfo.Description = ObjColl.Description
            PanelInfo.Narrative = ObjColl.Narrative

            PanelInfo.TableDef.Panel = "Lineup"

            PanelInfo.TableDef.Rows = ObjColl.Rows
            ' Stored sizes of zero or less fall back to 2 rows and 3 columns, so the grid always
            ' has cells.
            If PanelInfo.TableDef.Rows <= 0 Then
                PanelInfo.TableDef.Rows = 2
            End If
            PanelInfo.TableDef.Cols = ObjColl.Columns
            If PanelInfo.TableDef.Cols <= 0 Then
                PanelInfo.TableDef.Cols = 3
            End If

            ' Mode receives the search mode id stored with the collection.
            Mode = ObjColl.SM_ID

            ' Retrieve all the lineup images associated with the object collection
            PMRetVal = Retrieve_Lineup_Images(DSN, DBUserName, DBPassword, Site, UserName,
                                              PanelInfo, ErrorMsg)
            If PMRetVal Then
                Exit Function
            End If
        Else
            ' The review panel takes only the id, identifier and description from the collection;
            ' the rest is filled by Retrieve_Search_Images.
            ReviewPanelInfo = New clsLineupPanelInfo
            ReviewPanelInfo.CurrentPage = 1
            ReviewPanelInfo.TableDef = New clsImageTableDef
            ReviewPanelInfo.TableDef.Panel = "Review"

            ReviewPanelInfo.OC_ID = OC_ID
            ReviewPanelInfo.Identifier = ObjColl.Identifier
            ReviewPanelInfo.Description = ObjColl.Description

            ' Retrieve all the search images associated with the object collection
            PMRetVal = Retrieve_Search_Images(DSN, DBUserName, DBPassword, Site, UserName,
                                              SI_ID, OC_ID, ObjColl.LastD_ID, ObjColl.ImageCategoryID,
                                              ObjColl.SearchModeDesc, ObjColl.CustomSearchID, ReviewPanelInfo, SearchId, ErrorMsg)
            If PMRetVal Then
                Exit Function
            End If

        End If

        'Set success return value
        Retrieve_Lineup_Info = TABLE_SUCCESS
        Exit Function

lRetrieve_Lineup_Info:
        ErrorMsg = "Error retrieving lineup info:  " & CStr(Err.Number) & " " & Err.Description
        Exit Function

    End Function

    ''' <summary>
    ''' Reads every stored instance of PanelInfo.OC_ID into a new Collection keyed by Position and
    ''' marks each one None, so Save_Lineup leaves them alone until the client changes them. Empty
    ''' values keep the clsLineupImage defaults. Two instances with the same Position raise on Add
    ''' and return TABLE_ERROR through the handler, with PanelInfo.ImageCollection unchanged.
    ''' </summary>
    Public Function Retrieve_Lineup_Images(ByVal DSN As String, _
                                           ByVal DBUserName As String, _
                                           ByVal DBPassword As String, _
                                           ByVal Site As String, _
                                           ByVal UserName As String, _
                                           ByRef PanelInfo As clsLineupPanelInfo, _
                                           ByRef ErrorMsg As String) As Integer

        On Error GoTo lRetrieve_Lineup_Images

        Dim PMRetVal As Integer
        Dim objPMObjColl As PMObjCollDB.clsPMObjCollDB
        Dim ColumnNames() As String
        Dim Data() As String
        Dim ColumnIndex As Integer
        Dim ValueIndex As Integer
        Dim OCI_IDIndex As Integer
        Dim O_IDIndex As Integer
        Dim IdIndex As Integer
        Dim PositionIndex As Integer
        Dim CandidateIndex As Integer
        Dim XIndex As Integer
        Dim YIndex As Integer
        Dim WidthIndex As Integer
        Dim HeightIndex As Integer
        Dim RotationIndex As Integer
        Dim MirrorIndex As Integer
        Dim ContrastIndex As Integer
        Dim BrightnessIndex As Integer
        Dim ManipulatedO_IDIndex As Integer
        Dim InsertedO_ID As Integer
        Dim ImageCollection As Collection
        Dim FieldCount As Integer
        Dim Rows As Integer
        Dim i As Integer
        Dim Image As clsLineupImage

        ' Default return value (Error)
        Retrieve_Lineup_Images = TABLE_ERROR

        'Create object collection object
        objPMObjColl = New PMObjCollDB.clsPMObjCollDB
        ' Initialize CDB settings
        With objPMObjColl
            .DSN = DSN
            .DBUserName = DBUserName
            .DBPassword = DBPassword
            .Site = Site
            .UserName = UserName
        End With

        'Retrieve the Object Collection Instance values
        PMRetVal = objPMObjColl.RetrieveObjCollInstEx(PanelInfo.OC_ID, _
                                                     ColumnNames, Data, Rows)

        If PMRetVal Then
            ErrorMsg = objPMObjColl.LastError
            Exit Function
        End If

        'Find the Column numbers if not in order
        For ColumnIndex = 0 To UBound(ColumnNames)
            ValueIndex = ColumnIndex

            Select Case ColumnNames(ValueIndex)
                Case "OCI_ID"
                    OCI_IDIndex = ColumnIndex
                Case "O_ID"
                    O_IDIndex = ColumnIndex
                Case "Id"
                    IdIndex = ColumnIndex
                Case "Position"
                    PositionIndex = ColumnIndex
                Case "Candidate"
                    CandidateIndex = ColumnIndex
                Case "X"
                    XIndex = ColumnIndex
                Case "Y"
                    YIndex = ColumnIndex
                Case "Width"
                    WidthIndex = ColumnIndex
                Case "Height"
                    HeightIndex = ColumnIndex
                Case "Rotation"
                    RotationIndex = ColumnIndex
                Case "Mirror"
                    MirrorIndex = ColumnIndex
                Case "Contrast"
                    ContrastIndex = ColumnIndex
                Case "Brightness"
                    BrightnessIndex = ColumnIndex
                Case "ManipulatedO_ID"
                    ManipulatedO_IDIndex = ColumnIndex
                Case "InsertedO_ID"
                    InsertedO_ID = ColumnIndex
                Case Else
                    ' Do nothing
            End Select
        Next ColumnIndex

        FieldCount = 0

        ImageCollection = New Collection

        For ColumnIndex = 1 To Rows
            'Fill up the information for each record
            Image = New clsLineupImage
            ' Numeric properties are assigned straight from strings, so a value that does not
            ' convert raises into the handler.
            Image.OCI_ID = Data(FieldCount + OCI_IDIndex)
            Image.O_ID = Data(FieldCount + O_IDIndex)

            ' An empty Position leaves the class default, which then becomes the image's key.
            If Data(FieldCount + PositionIndex) <> String.Empty Then
                Image.Position = Data(FieldCount + PositionIndex)
            End If

            ' None marks the image as already stored, so the next Save_Lineup neither inserts nor
            ' deletes it.
            Image.Status = "None"
            If Data(FieldCount + IdIndex) <> String.Empty Then
                Image.Id = Data(FieldCount + IdIndex)
            End If
            If Data(FieldCount + CandidateIndex) <> String.Empty Then
                Image.Candidate = Data(FieldCount + CandidateIndex)
            End If
            If Data(FieldCount + XIndex) <> String.Empty Then
                Image.X = Data(FieldCount + XIndex)
            End If
            If Data(FieldCount + YIndex) <> String.Empty Then
                Image.Y = Data(FieldCount + YIndex)
            End If
            If Data(FieldCount + HeightIndex) <> String.Empty Then
                Image.Height = Data(FieldCount + HeightIndex)
            End If
            If Data(FieldCount + WidthIndex) <> String.Empty Then
                Image.Width = Data(FieldCount + WidthIndex)
            End If
            If Data(FieldCount + RotationIndex) <> String.Empty Then
                Image.Rotation = Data(FieldCount + RotationIndex)
            End If
            If Data(FieldCount + ContrastIndex) <> String.Empty Then
                Image.Contrast = Data(FieldCount + ContrastIndex)
            End If
            If Data(FieldCount + MirrorIndex) <> String.Empty Then
                Image.Mirror = Data(FieldCount + MirrorIndex)
            End If
            If Data(FieldCount + BrightnessIndex) <> String.Empty Then
                Image.Brightness = Data(FieldCount + BrightnessIndex)
            End If
            If Data(FieldCount + ManipulatedO_IDIndex) <> String.Empty Then
                Image.ManipulatedO_ID = Data(FieldCount + ManipulatedO_IDIndex)
            End If
            If Data(FieldCount + InsertedO_ID) <> String.Empty Then
                Image.InsertedO_ID = Data(FieldCount + InsertedO_ID)
            End If

            'Add the image
            ImageCollection.Add(Image, CStr(Image.Position))

            'Increment data position for newline
            FieldCount = FieldCount + UBound(ColumnNames)
        Next ColumnIndex

        ' Set the Image data to the panel information
        PanelInfo.ImageCollection = New Collection
        PanelInfo.ImageCollection = ImageCollection

        'Set success return value
        Retrieve_Lineup_Images = TABLE_SUCCESS
        Exit Function

lRetrieve_Lineup_Images:
        ErrorMsg = "Error retrieving lineup images:  " & CStr(Err.Number) & " " & Err.Description
        Exit Function

    End Function

    ''' <summary>
    ''' Rebuilds the review panel for a saved search. It recreates the search for D_ID, resolves the
    ''' stored search behind OC_ID, restores its criteria and the image category, and then prepares
    ''' the candidates according to SearchMethod. CustomSearch and IndexServer only set up the
    ''' search object in ReviewPanelInfo for later paging through GetCustomSearchPage or
    ''' GetIndexServerPage. The SQL path fills ReviewPanelInfo.ImageCollection at once through
    ''' Fill_Collection.
    ''' </summary>
    Public Function Retrieve_Search_Images(ByVal DSN As String, _
                                           ByVal DBUserName As String, _
                                           ByVal DBPassword As String, _
                                           ByVal Site As String, _
                                           ByVal UserName As String, _
                                           ByVal SI_ID As String, _
                                           ByVal OC_ID As String, _
                                           ByVal D_ID As String, _
                                           ByVal ImageCategoryID As String, _
                                           ByVal SearchMethod As String, _
                                           ByVal CustomSearchID As String, _
                                           ByRef ReviewPanelInfo As clsLineupPanelInfo, _
                                           ByRef SearchID As Integer, _
                                           ByRef ErrorMsg As String) As Integer

        On Error GoTo lRetrieve_Search_Images

        Dim PMRetVal As Integer
        Dim clsRecord As PMRecord.clsPMRecord
        Dim clsRecordDB As PMRecordDB.clsPMRecordDB
        Dim clsSearchDB As PMSearchDB.clsPMSearchDB
        Dim SearchObj As PMSearchCDB.clsPMSearchCDB
        Dim SearchProc As String
        Dim ImageCategoryC_ID As String
        Dim Columns() As String
        Dim Data() As String
        Dim Universe As Integer
        Dim Matches As Integer
        Dim Rows As Integer

        ' Default return value (Error)
        Retrieve_Search_Images = TABLE_ERROR

        ' Perform a search using the D_ID
        PMRetVal = CreateSearch(DSN,
                                DBUserName,
                                DBPassword,
                                Site,
                                SI_ID,
                                UserName,
                                "",
                                clsSearchDB,
                                clsRecordDB,
                                clsRecord,
                                SearchID,
                                D_ID,
                                D_ID,
                                D_ID,
                                ErrorMsg)
        ' Each step below depends on the one before, so the first failure returns with the step's
        ' own ErrorMsg.
        If PMRetVal Then
            Exit Function
        End If

        ' Retrieve criteria from original search or past search
        PMRetVal = SearchCriteriaRetrieve(DSN, DBUserName, DBPassword, Site,
                                          UserName, "", SearchID, OC_ID, ErrorMsg)
        If PMRetVal Then
            Exit Function
        End If

        'Get the search values
        PMRetVal = SetSearchValues(DSN, DBUserName, DBPassword, Site, UserName,
                                   SearchID, D_ID, clsRecordDB, clsRecord,
                                   clsSearchDB, ErrorMsg)

        If PMRetVal Then
            Exit Function
        End If

        ' Retrieve image category to C_ID
        PMRetVal = Retrieve_ImageCategory_Code(DSN, DBUserName, DBPassword, Site, UserName, "",
                                               ImageCategoryID, ImageCategoryC_ID, ErrorMsg)

        If PMRetVal Then
            Exit Function
        End If

        ' Perform a review of the candidates from the old search
        If SearchMethod = "CustomSearch" Then
            ' Retrieve custom search info
            PMRetVal = Retrieve_CustomSearchInfo(DSN, DBUserName, DBPassword, Site,
                                                 D_ID,
                                                 CustomSearchID,
                                                 SearchProc,
                                                 ErrorMsg)
            If PMRetVal Then
                Exit Function
            End If

            ' Retrieve custom search info
            PMRetVal = Retrieve_CustomSearchInfo(DSN, DBUserName, DBPassword, Site,
                                                 D_ID,
                                                 CustomSearchID,
                                                 SearchProc,
                                                 ErrorMsg)
            If PMRetVal Then
                Exit Function
            End If

            ' Create search object
            SearchObj = New PMSearchCDB.clsPMSearchCDB
            'Set connection
            With SearchObj
                .DSN = DSN
                .DBUserName = DBUserName
                .DBPassword = DBPassword
                .Site = Site
                .UserName = UserName
            End With

            'Set the searchmode
            ReviewPanelInfo.SearchType = "CustomSearch"
            ' The search object is kept on the panel so the paging functions can continue the same
            ' search on later requests.
            ReviewPanelInfo.SearchObject = SearchObj
            ReviewPanelInfo.ImageCategoryC_ID = ImageCategoryID
            ReviewPanelInfo.SearchProc = SearchProc
            ReviewPanelInfo.CustomSearchID = CustomSearchID

        ElseIf SearchMethod = "IndexServer" Then
            Dim ISList As PMISGroup.clsPMISGroup
            ISList = New PMISGroup.clsPMISGroup
            'Create and connect the CDB

            'Try to calculate the number of matches
            With ISList
                .DSN = DSN
                .DBUserName = DBUserName
                .DBPassword = DBPassword
                .Site = Site
                .UserName = UserName
                .Password = ""
                .D_ID = D_ID
            End With
            'With the CDB, calculate the images only
            PMRetVal = ISList.Init
            ' A failed Init sends the search down the SQL path. With a category, a failed
            ' CalculateCategory does the same, while without a category the panel is set up right
            ' after CalculateImage.
            If PMRetVal = 0 Then
                If ImageCategoryID.ToString <> String.Empty Then
                    PMRetVal = ISList.CalculateCategory(SearchID,
                                                        ImageCategoryC_ID,
                                                        ImageCategoryID,
                                                        Universe,
                                                        Matches)
                    If PMRetVal = 0 Then
                        GoTo lIS_Calculated
                    End If
                    GoTo lExecuteSQLSearch
                Else
                    PMRetVal = ISList.CalculateImage(CInt(SearchID),
                                            Universe,
                                            Matches)
                End If
' Matches and Universe hold the counts the calculation reported.
lIS_Calculated:
                ' Set the searchmode
                ReviewPanelInfo.SearchType = "IndexServer"
                ReviewPanelInfo.SearchObject = ISList
                ReviewPanelInfo.ImageCategoryC_ID = ImageCategoryID
                ReviewPanelInfo.Matches = Matches
                ReviewPanelInfo.Universe = Universe
            Else
                GoTo lExecuteSQLSearch
            End If
        Else
' Reached directly for any SearchMethod other than CustomSearch or IndexServer, and by GoTo from
' the IndexServer branch. A non-empty ImageCategoryID limits the stored results to that category.
lExecuteSQLSearch:
            ' If no other type of search is common
            ' Default to SQLSearching
            'Retrieve the Object Collection object values 
            ' Search if there is an Image Category code defined
            ' that must be used for image retrieval
            If ImageCategoryID.ToString <> String.Empty Then
                PMRetVal = clsSearchDB.RetrieveObjByCat(SearchID,
                                                        ImageCategoryID,
                                                        Columns,
                                                        Data,
                                                        Rows)
                'Exit the function if the retrieval didn't work 
                If PMRetVal Then
                    ErrorMsg = clsSearchDB.LastError
                    Exit Function
                End If
            Else
                PMRetVal = clsSearchDB.RetrieveObj(SearchID,
                                                   Columns,
                                                   Data,
                                                   Rows)
                'Exit the function if the retrieval didn't work 
                If PMRetVal Then
                    ErrorMsg = clsSearchDB.LastError
                    Exit Function
                End If
            End If
            ' An empty result is an error on this path, whereas the paged search types find that
            ' out only when a page is fetched.
            If Rows < 1 Then
                ErrorMsg = "No matches."
                Exit Function
            End If
            PMRetVal = Fill_Collection(Columns, Data, Rows, ReviewPanelInfo.ImageCollection, ErrorMsg)
            If PMRetVal Then
                Exit Function
            End If

            'Set the searchmode
            ReviewPanelInfo.SearchType = "SQLSearch"
            ' Every SQL match is loaded at once, so Matches is simply the row count.
            ReviewPanelInfo.Matches = Rows
        End If

        'Set success return value
        Retrieve_Search_Images = TABLE_SUCCESS
        Exit Function

lRetrieve_Search_Images:
        ErrorMsg = "Error retrieving search images:  " & CStr(Err.Number) & " " & Err.Description
        Exit Function

    End Function

    ''' <summary>
    ''' Rebuilds the review panel from the images already saved in PanelInfo.OC_ID. Their O_IDs are
    ''' read in the order the instances come back, filtered by FilterOIDs against SearchId, and
    ''' renumbered 1 to N as new images. The panel becomes an ImageReview panel whose Matches is the
    ''' filtered count.
    ''' </summary>
    Public Function Retrieve_Review_Images(ByVal DSN As String,
                                           ByVal DBUserName As String,
                                           ByVal DBPassword As String,
                                           ByVal Site As String,
                                           ByVal UserName As String,
                                           ByVal SearchId As Integer,
                                           ByRef PanelInfo As clsLineupPanelInfo,
                                           ByRef ErrorMsg As String) As Integer

        ' Purpose : This function retrieves the review images.

        Dim Columns() As String
        Dim Data() As String
        Dim Images As Collection
        Dim Image As clsLineupImage
        Dim ColumnIndex As Integer
        Dim DataPosition As Integer
        Dim ColumnAmount As Integer
        Dim ObjectCollectionRows As Integer
        Dim O_IDIndex As Integer
        Dim PositionIndex As Integer
        Dim PMRetVal As Integer
        Dim O_IDs() As String
        Dim NumMatches As Integer
        Dim objPMObjColl As PMObjCollDB.clsPMObjCollDB

        ' Set default return value (Error)
        Retrieve_Review_Images = TABLE_ERROR

        On Error GoTo lRetrieve_Review_Images

        ' Set review panel info
        PanelInfo.ImageCollection = New Collection

        objPMObjColl = New PMObjCollDB.clsPMObjCollDB
        With objPMObjColl
            .DSN = DSN
            .DBUserName = DBUserName
            .DBPassword = DBPassword
            .Site = Site
            .UserName = UserName
        End With

        ' Retrieve the Object Collection Instance values
        PMRetVal = objPMObjColl.RetrieveObjCollInstEx(PanelInfo.OC_ID,
                                                        Columns,
                                                        Data,
                                                        ObjectCollectionRows)

        If PMRetVal Then
            ErrorMsg = objPMObjColl.LastError
            Exit Function
        End If

        ' Find the O_ID Column
        For ColumnIndex = 0 To UBound(Columns)

            Select Case Columns(ColumnIndex)
                Case "O_ID"
                    O_IDIndex = ColumnIndex
                Case "Position"
                    PositionIndex = ColumnIndex
            End Select
        Next

        ' Get Column Amount
        ColumnAmount = UBound(Columns)

        ' Store to array
        ReDim O_IDs(ObjectCollectionRows)

        'Fill up the information for each record
        For ColumnIndex = 0 To ObjectCollectionRows - 1
            ' Each row's O_ID is read at the row's start in Data plus the O_ID column position.
            O_IDs(ColumnIndex) = Data(DataPosition + O_IDIndex)

            ' Increment data position to next line
            DataPosition = DataPosition + ColumnAmount
        Next ColumnIndex


        ' NumMatches goes in as the number of O_IDs and comes back as the number kept. FilterOIDs
        ' also moves the kept ids to the front of O_IDs.
        NumMatches = ObjectCollectionRows
        PMRetVal = FilterOIDs(DSN, DBUserName, DBPassword, Site, UserName, _
                              SearchId, O_IDs, NumMatches, ErrorMsg)

        If PMRetVal Then
            Exit Function
        End If

        Images = New Collection
        For ColumnIndex = 0 To NumMatches - 1
            Image = New clsLineupImage
            Image.O_ID = O_IDs(ColumnIndex)
            ' Positions are renumbered from 1, so the review panel does not keep the positions
            ' stored with the lineup.
            Image.Position = ColumnIndex + 1
            Images.Add(Image, CStr(Image.Position))

            ' Increment data position to next line
            DataPosition = DataPosition + ColumnAmount
        Next ColumnIndex

        ' Set the Image data to the panel information
        PanelInfo.ImageCollection = Images


        ' Set the search type
        PanelInfo.SearchType = "ImageReview"

        PanelInfo.Matches = NumMatches

        Retrieve_Review_Images = TABLE_SUCCESS
        Exit Function

lRetrieve_Review_Images:
        ErrorMsg = "Retrieve_Review_Images failed. " & Err.Description
        Exit Function

    End Function
    ''' <summary>
    ''' Keeps only the O_IDs that are also results of search SearchId, moving them to the front of
    ''' O_IDs in their original order and setting NumMatches to the number kept. Nothing is filtered
    ''' when SearchId is 0 or less, when there are no O_IDs, or when IsEmpty reports the search as
    ''' empty. Example: O_IDs A, B, C with search results A and C gives A, C and NumMatches 2; slots
    ''' after the new count keep their old values.
    ''' </summary>
    Private Function FilterOIDs(ByVal DSN As String,
                               ByVal DBUserName As String,
                               ByVal DBPassword As String,
                               ByVal Site As String,
                               ByVal UserName As String,
                                ByVal SearchId As Integer,
                                ByRef O_IDs() As String,
                                ByRef NumMatches As Integer,
                                ByRef ErrorMsg As String) As Integer

        ' Purpose : This function keeps only the O_IDs that belong to the search
        Dim ColumnNames() As String
        Dim Data() As String
        Dim Inc1 As Integer
        Dim Inc2 As Integer
        Dim NewO_IDs() As String
        Dim Found As Boolean
        Dim ExitLoop As Boolean
        Dim R As Integer
        Dim lPMRetVal As Integer
        Dim Rows As Integer
        Dim SearchEmpty As Boolean
        Dim SearchList As String

        ' Set default return value (Error)
        FilterOIDs = FAILURE
        On Error GoTo lFilterErr

        ' No search id, return
        If SearchId <= 0 Then
            FilterOIDs = SUCCESS
            Exit Function
        End If

        Inc1 = 0
        Inc2 = 0

        ' If there aren't any matches, return
        If NumMatches <= 0 Then
            FilterOIDs = SUCCESS
            Exit Function
        End If

        ' If search is empty, return original lineup
        lPMRetVal = IsEmpty(DSN, DBUserName, DBPassword, Site, UserName, _
                            SearchId, SearchEmpty, ErrorMsg)
        ' A failed emptiness test stops before filtering and returns FAILURE; IsEmpty has already
        ' set ErrorMsg.
        If lPMRetVal <> SUCCESS Then
            Exit Function
        End If
        If SearchEmpty Then
            FilterOIDs = SUCCESS
            Exit Function
        End If

        Dim objPMSearchDB As New PMSearchDB.clsPMSearchDB

        With objPMSearchDB
            .DBPassword = DBPassword
            .DBUserName = DBUserName
            .DSN = DSN
            .Site = Site
            .UserName = UserName
        End With

        ' Parse array of O_IDs into ; delimeted list

        ' Check if there are more than 200 search members
        Inc1 = NumMatches
        ' At most the first 200 ids are sent, so with more than 200 the result never exceeds 200.
        If Inc1 > 200 Then
            Inc1 = 200
        End If
        Found = True
        ' Found here only marks that the list is still empty, so the first non-blank id is written
        ' without a leading ';'. Blank ids are left out of the list but still take part in the
        ' matching loop below.
        For Inc2 = 0 To Inc1 - 1
            ' If a valid O_ID (non-blank)
            If Len(Trim(O_IDs(Inc2))) > 0 Then
                ' If a new string value (the first O_ID)
                If Found Then
                    SearchList = O_IDs(Inc2)
                    Found = False
                    ' otherwise appending new O_ID to the list with a ;
                Else
                    SearchList = SearchList & ";" & O_IDs(Inc2)
                End If
            End If
        Next Inc2

        ' Filter list based on search id
        lPMRetVal = objPMSearchDB.RetrieveOIDs(SearchId, _
                                               SearchList, ColumnNames, _
                                               Data, Rows)

        If lPMRetVal Then
            ErrorMsg = objPMSearchDB.LastError
            Exit Function
        End If

        ReDim NewO_IDs(Inc1)

        ExitLoop = False
        ' Look for matches between the O_IDs and the data results
        ' Any O_IDs which match, put into an array to be passed back
        Inc2 = 0
        ' VB evaluates a For loop's end value once, before Inc1 is reset to 0, so this loop runs
        ' over the capped count computed above.
        For Inc1 = 0 To Inc1 - 1
            R = 0
            ' Each O_ID is compared with the first field of every result row, Data(R * 2), so
            ' result rows are taken as two fields wide. The comparison ignores case and stops at
            ' the first hit, and the id written back is the spelling returned by the database.
            While R < Rows And Not ExitLoop
                ' Loop through O_IDs, one at a time, and
                ' loop through returned data records one at a time
                ' Compare data instances in order -- if data instance (row,
                ' of two or more pieces of data) is present, it is a match
                If StrComp(O_IDs(Inc1), Data(R * 2), CompareMethod.Text) = 0 Then
                    NewO_IDs(Inc2) = Data(R * 2)
                    Inc2 = Inc2 + 1
                    ExitLoop = True
                End If
                R = R + 1
            End While
            ' Reset for next loop
            ExitLoop = False
        Next Inc1

        'Copy the filtered O_IDs to the original array
        For Inc1 = 0 To Inc2 - 1
            ' Only the first Inc2 slots are overwritten.
            O_IDs(Inc1) = NewO_IDs(Inc1)
        Next Inc1

        NumMatches = Inc2

        FilterOIDs = SUCCESS

        ' Exit 
        Exit Function
lFilterErr:
        ErrorMsg = "FilterOIDs failed. " & Err.Description
        Exit Function

    End Function
    ''' <summary>
    ''' Reports through SearchEmpty whether search SearchId counts as empty; it is True exactly when
    ''' the count from PMSearchDB.IsEmpty is 1. SearchEmpty starts True, so a failed call leaves it
    ''' True and returns FAILURE with the class's LastError. There is no error handler here, so
    ''' exceptions reach the handler in FilterOIDs.
    ''' </summary>
    Private Function IsEmpty(ByVal DSN As String,
                            ByVal DBUserName As String,
                            ByVal DBPassword As String,
                            ByVal Site As String,
                            ByVal UserName As String,
                            ByVal SearchId As Integer,
                            ByRef SearchEmpty As Boolean,
                            ByRef ErrorMsg As String) As Integer

        Dim lPMRetVal As Integer
        Dim objPMSearchDB As New PMSearchDB.clsPMSearchDB

        IsEmpty = FAILURE
        SearchEmpty = True
        With objPMSearchDB
            .DBPassword = DBPassword
            .DBUserName = DBUserName
            .DSN = DSN
            .Site = Site
            .UserName = UserName
        End With

        Dim NumMatches As Integer
        ' Check for validity of ID
        lPMRetVal = objPMSearchDB.IsEmpty(SearchId, NumMatches)
        If lPMRetVal Then
            ErrorMsg = objPMSearchDB.LastError
            Exit Function
        End If

        ' Set flag
        If NumMatches = 1 Then
            SearchEmpty = True
        Else
            SearchEmpty = False
        End If

        IsEmpty = SUCCESS

    End Function
    ''' <summary>
    ''' Fetches the image of O_ID and writes it to FileName through WriteFile, passing the array's
    ''' upper bound as the length argument. Returns SUCCESS only when both steps return 0.
    ''' Exceptions from WriteFile reach the caller because there is no handler here.
    ''' </summary>
    Public Function SaveProbe(ByVal DSN As String,
                              ByVal DBUserName As String,
                              ByVal DBPassword As String,
                              ByVal Site As String,
                              ByVal UserName As String,
                              ByVal FileName As String,
                              ByVal O_ID As String,
                              ByRef ErrorMsg As String) As Integer

        ' Purpose : This function saves the probe into a local file

        Dim ProbeImageData() As Byte
        Dim PMRetVal As Integer
        Dim Size As Integer

        ' Default return value (Error)
        SaveProbe = FAILURE

        ' Retrieve probe
        PMRetVal = Retrieve_Image(DSN,
                                  DBUserName,
                                  DBPassword,
                                  Site,
                                  UserName,
                                  O_ID,
                                  ProbeImageData,
                                  ErrorMsg)

        If PMRetVal = 0 Then
            ' Save probe to file
            PMRetVal = WriteFile(FileName,
                                 ProbeImageData,
                                 UBound(ProbeImageData),
                                 ErrorMsg)
            ' If function passed, return Success
            If PMRetVal = 0 Then
                SaveProbe = SUCCESS
            End If

        End If

    End Function

    ''' <summary>
    ''' Reads object O_ID and returns the first element of its variant data as the image bytes. A
    ''' missing row sets ErrorMsg to exactly 'Image not found.', which is the text
    ''' GenerateImageTable checks before showing the blocked-image placeholder, so changing it
    ''' changes that behaviour.
    ''' </summary>
    Private Function Retrieve_Image(ByVal DSN As String, _
                                    ByVal DBUserName As String, _
                                    ByVal DBPassword As String, _
                                    ByVal Site As String, _
                                    ByVal UserName As String, _
                                    ByVal O_ID As String, _
                                    ByRef ImageData() As Byte, _
                                    ByRef ErrorMsg As String) As Integer

        ' Purpose : This function retrieves an image.

        Dim objPMObject As PMObjectDB.clsPMObjectDB
        Dim Columns() As String
        Dim Data() As String
        Dim DataVar() As Object
        Dim Rows As Integer
        Dim ArraySize As Integer
        Dim PMRetVal As Integer

        ' Default return value (Error)
        Retrieve_Image = TABLE_ERROR

        On Error GoTo lRetrieve_Image

        objPMObject = New PMObjectDB.clsPMObjectDB

        ' Initialize CDB settings
        With objPMObject
            .DSN = DSN
            .DBUserName = DBUserName
            .DBPassword = DBPassword
            .Site = Site
            .UserName = UserName
        End With

        PMRetVal = objPMObject.Retrieve(O_ID, Columns, Data, DataVar, Rows)

        If PMRetVal Then
            ErrorMsg = objPMObject.LastError
            Exit Function
        End If

        ' No row is the only case that produces the 'Image not found.' text; database errors carry
        ' the class's own message instead.
        If Rows < 1 Then
            ErrorMsg = "Image not found."
            Exit Function
        End If

        ' Retrieve image
        ArraySize = UBound(DataVar(0)) + 1
        ReDim ImageData(ArraySize)
        ImageData = DataVar(0)

        ' Success
        Retrieve_Image = TABLE_SUCCESS

        Exit Function

lRetrieve_Image:
        ErrorMsg = "Unable to retrieve image:  " & CStr(Err.Number) & " " & Err.Description
        Exit Function
    End Function

    ''' <summary>
    ''' Creates an empty object collection sized from search mode SM_ID and returns its id in OC_ID.
    ''' Rows and Cols start at 1 and are replaced only by numeric values from the first search mode
    ''' row, so an empty SM_ID keeps a 1 x 1 grid. The identifier and narrative are sent empty, and
    ''' the description as an unassigned string. Errors caught by the handler return FAILURE without
    ''' setting ErrorStr.
    ''' </summary>
    Public Function CreateObjectCollection(ByVal DSN As String, _
                                           ByVal DBUserName As String, _
                                           ByVal DBPassword As String, _
                                           ByVal Site As String, _
                                           ByVal UserName As String, _
                                           ByRef SM_ID As String, _
                                           ByRef OC_ID As String, _
                                           ByRef ErrorStr As String) As Integer


        On Error GoTo lCreateObjectCollection

        Dim Columns() As String
        Dim Data() As String
        Dim Rows As Integer
        Dim LastRow As Short
        Dim LastCol As Short
        Dim PMRetVal As Integer

        Dim Ident As String
        Dim Desc As String
        Dim Narr As String

        Dim Value As String

        ' Initialize return value (Error)
        CreateObjectCollection = FAILURE

        ' Define LastRow and LastCol to 1 in case search mode is empty
        LastRow = 1
        LastCol = 1

        ' Check if the search mode is not empty
        If Len(SM_ID) > 0 Then

            Dim cDB As New PMSearchModesDB.clsPMSearchModesDB

            With cDB
                .DSN = DSN
                .DBUserName = DBUserName
                .DBPassword = DBPassword
                .Site = Site
                .UserName = UserName
            End With

            ' Retrieve the Search mode in use at this time
            PMRetVal = cDB.RetrieveById(SM_ID, Columns, Data, Rows)
            'Exit the function if the retrieval didn't work correctly
            If PMRetVal Then
                ErrorStr = cDB.LastError
                Exit Function
            End If

            If Rows > 0 Then
                ' Assign the rows and columns of the search mode
                Dim RowsIndex As Integer
                Dim ColsIndex As Integer

                RowsIndex = FindIndex(Columns, "Rows")
                If RowsIndex > 0 Then
                    Value = Data(RowsIndex - 1)
                    If IsNumeric(Value) Then
                        ' CShort raises for numbers outside the Short range, such as 70000, and
                        ' that ends in the handler.
                        LastRow = CShort(Value)
                    End If
                End If

                ColsIndex = FindIndex(Columns, "Cols")
                If ColsIndex > 0 Then
                    Value = Data(ColsIndex - 1)
                    If IsNumeric(Value) Then
                        LastCol = CShort(Value)
                    End If
                End If
            End If
        End If

        ' No Narrative information is being sent from the web client
        Narr = ""

        ' No Identifier sent to the server, will be set on the server as the OC_ID
        Ident = ""

        Dim clsPMObjColl As New PMObjCollDB.clsPMObjCollDB
        With clsPMObjColl
            .DSN = DSN
            .DBUserName = DBUserName
            .DBPassword = DBPassword
            .Site = Site
            .UserName = UserName
        End With

        ' OC_ID, which is ByRef in this function, is handed to InsertCollEX as its last argument.
        PMRetVal = clsPMObjColl.InsertCollEX(Ident,
                                             Desc,
                                             Narr,
                                             LastRow,
                                             LastCol,
                                             SM_ID,
                                             OC_ID)

        If PMRetVal Then
            ErrorStr = clsPMObjColl.LastError
            Exit Function
        End If

        ' Return code for successful execution
        CreateObjectCollection = SUCCESS

        Exit Function

lCreateObjectCollection:
        ' Set error return value
        CreateObjectCollection = FAILURE
        Exit Function

    End Function

    ''' <summary>
    ''' Attaches a search to an existing object collection. The optional ImageCategory code is first
    ''' turned into its C_ID, and then AddSearch stores the search id, counts, category, search type
    ''' and custom search against OC_ID.
    ''' </summary>
    Public Function AddSearch(ByVal DSN As String,
                              ByVal DBUserName As String,
                              ByVal DBPassword As String,
                              ByVal Site As String,
                              ByVal UserName As String,
                              ByVal OC_ID As String,
                              ByVal SearchID As Integer,
                              ByVal SearchType As String,
                              ByVal Matches As Integer,
                              ByVal Universe As Integer,
                              ByVal ImageCategory As String,
                              ByVal CustomSearch As String,
                              ByRef ErrorMsg As String) As Integer

        'Purpose : This function adds a search to the object collection object.

        On Error GoTo lAddSearch
        Dim PMRetVal As Integer
        Dim objPMObjColl As PMObjCollDB.clsPMObjCollDB
        Dim C_ID As String = String.Empty

        ' Default return value (Error)
        AddSearch = TABLE_ERROR

        ' Len treats Nothing as 0, so an unset category also skips the lookup and stores an empty
        ' C_ID.
        If Len(ImageCategory) > 0 Then
            ' Retrieve Image Category
            PMRetVal = Retrieve_ImageCategory(DSN,
                                             DBUserName,
                                             DBPassword,
                                             Site,
                                             UserName,
                                             "",
                                             ImageCategory,
                                             C_ID,
                                             ErrorMsg)
            If PMRetVal Then
                Exit Function
            End If
        End If

        ' Create object collection object
        objPMObjColl = New PMObjCollDB.clsPMObjCollDB

        ' Set object collection DB info
        With objPMObjColl
            .DSN = DSN
            .DBUserName = DBUserName
            .DBPassword = DBPassword
            .Site = Site
            .UserName = UserName
        End With

        ' Add object collection info
        PMRetVal = objPMObjColl.AddSearch(OC_ID,
                                          SearchID,
                                          Matches,
                                          Universe,
                                          C_ID,
                                          SearchType,
                                          CustomSearch)
        If PMRetVal Then
            ErrorMsg = objPMObjColl.LastError
            Exit Function
        End If

        ' Success
        AddSearch = TABLE_SUCCESS

        Exit Function

lAddSearch:
        ErrorMsg = "Error adding search: " & CStr(Err.Number) & " " & Err.Description
        Exit Function

    End Function

    ''' <summary>
    ''' Decides whether D_ID takes part in the lineup. The session flag Lineup must be ON. If both
    ''' configured D_ID lists are empty, every non-empty D_ID qualifies; otherwise D_ID must appear
    ''' in either list. The test is a case-insensitive substring search, so D_ID also matches when
    ''' it is part of a longer entry. An empty D_ID always gives False.
    ''' </summary>
    Public Function IsLineup(ByRef D_ID As String) As Boolean

        Dim LineupWithSimilarD_IDs As String
        Dim LineupWithNoSimilarD_IDs As String
        Dim clsPage As System.Web.HttpContext

        IsLineup = False

        ' Check if the parameter is not empty
        If Len(D_ID) > 0 Then
            ' Check if the application is in lineup mode
            clsPage = System.Web.HttpContext.Current
            ' A session value that was never set compares as an empty string, so a missing flag
            ' counts as off.
            If clsPage.Session("Lineup") <> "ON" Then Exit Function

            ' Retrieve lineup D_IDs with similar D_ID
            LineupWithSimilarD_IDs = CStr(clsPage.Session("LineupWithSimilarD_IDs"))
            ' CStr of a missing session entry gives Nothing, hence the reset to an empty string
            ' before Len and InStr use it.
            If LineupWithSimilarD_IDs Is Nothing Then
                LineupWithSimilarD_IDs = ""
            End If
            ' Retrieve lineup D_IDs with no similar D_IDs
            LineupWithNoSimilarD_IDs = CStr(clsPage.Session("LineupWithNoSimilarD_IDs"))
            If LineupWithNoSimilarD_IDs Is Nothing Then
                LineupWithNoSimilarD_IDs = ""
            End If

            ' If the lineups lists are nothing return true
            If Len(LineupWithSimilarD_IDs) <= 0 And Len(LineupWithNoSimilarD_IDs) <= 0 Then
                IsLineup = True
            Else
                ' Check if the D_ID is in the lineups lists. If so return true
                If InStr(LineupWithSimilarD_IDs, D_ID, CompareMethod.Text) > 0 Then
                    IsLineup = True
                ElseIf InStr(LineupWithNoSimilarD_IDs, D_ID, CompareMethod.Text) > 0 Then
                    IsLineup = True
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Makes the same checks as IsLineup, but searches only the similar list. A D_ID found only in
    ''' the no-similar list gives False, while two empty lists still give True.
    ''' </summary>
    Public Function IsLineupSimilar(ByRef D_ID As String) As Boolean

        Dim LineupWithSimilarD_IDs As String
        Dim LineupWithNoSimilarD_IDs As String
        Dim clsPage As System.Web.HttpContext

        IsLineupSimilar = False

        ' Check if the parameter is not empty
        If Len(D_ID) > 0 Then
            ' Check if the application is in lineup mode
            clsPage = System.Web.HttpContext.Current
            If clsPage.Session("Lineup") <> "ON" Then Exit Function

            ' Retrieve lineup D_IDs with similar D_ID
            LineupWithSimilarD_IDs = CStr(clsPage.Session("LineupWithSimilarD_IDs"))
            If LineupWithSimilarD_IDs Is Nothing Then
                LineupWithSimilarD_IDs = ""
            End If
            ' Retrieve lineup D_IDs with no similar D_IDs
            LineupWithNoSimilarD_IDs = CStr(clsPage.Session("LineupWithNoSimilarD_IDs"))
            If LineupWithNoSimilarD_IDs Is Nothing Then
                LineupWithNoSimilarD_IDs = ""
            End If

            ' If the lineups lists are nothing return true
            If Len(LineupWithSimilarD_IDs) <= 0 And Len(LineupWithNoSimilarD_IDs) <= 0 Then
                IsLineupSimilar = True
            Else
                ' Check if the D_ID is in the similar lineups list. If so return true
                If InStr(LineupWithSimilarD_IDs, D_ID, CompareMethod.Text) > 0 Then
                    IsLineupSimilar = True
                End If
            End If
        End If

    End Function
End Module
