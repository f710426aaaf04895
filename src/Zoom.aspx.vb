' Shows one stored image at a height picked from the session screen width, and lets the user zoom
' it in or out by a percentage, reset it, or close back to the lineup. Page_Load first requires a
' live session with both Site and UserName set. It then reads the last entry of the session's
' display-level collection to choose which object's image to stream. Zoom and reset run on
' postback and change only the image height, leaving the container class set on first load.
Imports PhotoManager

Public Class Zoom
    Inherits clsBasePage

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim collImages As Collection
        Dim DBLevel As clsDBLevel
        Dim sOID As String

        If Me.Session.IsNewSession Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If

        If Len(Session("Site")) <= 0 Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If

        If Len(Session("UserName")) <= 0 Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If


        lblError.Text = ""
        lblError.Visible = False

        If Not Page.IsPostBack Then


            Dim imageRec As clsObjectRec
            If Session("DB_Display_Level") IsNot Nothing Then
                collImages = CType(Session("DB_Display_Level"), Collection)
                ' VB Collection indexes start at 1, so Count addresses the last, most recent
                ' level.
                DBLevel = CType(collImages.Item(collImages.Count), clsDBLevel)
            Else
                SetErrorMessage("Unable to retrieve Database Information.", True)
                Exit Sub
            End If

            ' When returning to a lineup and not viewing a data image, the level's own O_ID is
            ' shown; otherwise the image is found by the level's offset into Record_Images.
            If DBLevel.ReturnPage = "Lineup" And Request.QueryString("PageType") <> "DataImage" Then
                sOID = DBLevel.O_ID
            Else

                'determine which image to display.
                If DBLevel.ImageOffset = 0 Then
                    ' An offset of 0 can't index the 1-based Record_Images collection, so it is
                    ' treated as no selection.
                    SetErrorMessage("Image offset not found.", True)
                    Exit Sub
                Else
                    If Session("Record_Images") IsNot Nothing Then
                        collImages = CType(Session("Record_Images"), Collection)
                    Else
                        SetErrorMessage("No image found.", True)
                        Exit Sub
                    End If

                    imageRec = CType(collImages.Item(DBLevel.ImageOffset), clsObjectRec)
                    sOID = imageRec.O_ID
                End If
            End If

            Add_Attributes()

            ' Width buckets set both the container class and the starting height, e.g. a width of
            ' 1600 passes 1500 but not 1890, giving divImgContainer1024 and height 599;
            ' btnReset_Click repeats these heights and must stay in step.
            If Session("ScreenWidth") > 1890 Then
                imgcontainer.Attributes.Add("class", "divImgContainer1080")
                fullimg.Height = "635"
            ElseIf Session("ScreenWidth") > 1500 Then
                imgcontainer.Attributes.Add("class", "divImgContainer1024")
                fullimg.Height = "599"
            ElseIf Session("ScreenWidth") > 1100 Then
                imgcontainer.Attributes.Add("class", "divImgContainer900")
                fullimg.Height = "527"
            Else
                imgcontainer.Attributes.Add("class", "divImgContainer")
                fullimg.Height = "450"
            End If

            fullimg.Src = "ImageStream.aspx?O_ID=" & sOID & "&View=0"
            ' The default step is 5 percent per click.
            txtIncrement.Text = "5"
        End If
    End Sub

    Private Sub Add_Attributes()
        ' The client handlers' return values decide whether the browser goes on to post back to
        ' the matching server Click handler.
        btnZoomIn.Attributes.Add("onclick", "return btnZoomIn_onclick();")
        btnZoomOut.Attributes.Add("onclick", "return btnZoomOut_onclick();")
        btnReset.Attributes.Add("onclick", "return btnReset_onclick();")
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Dim collImages As Collection
        Dim DBLevel As clsDBLevel

        If Session("DB_Display_Level") IsNot Nothing Then
            collImages = CType(Session("DB_Display_Level"), Collection)
            DBLevel = CType(collImages.Item(collImages.Count), clsDBLevel)
        End If

        Dim strPageType As String = Request.QueryString("PageType")
        Dim sSMID As String = "0"

        ' Only the lineup case leaves the page; any other combination leaves the click with no
        ' server-side effect.
        If DBLevel IsNot Nothing AndAlso (DBLevel.ReturnPage = "Lineup" And strPageType <> "DataImage") Then
            ' The display-level collection is dropped before the lineup is opened.
            Session.Remove("DB_Display_Level")
            If Session("SearchMode") IsNot Nothing Then
                Dim sm As clsSearchMode = CType(Session("SearchMode"), clsSearchMode)
                ' An empty search-mode ID falls back to 0 in the lineup URL.
                If sm.SM_ID <> "" Then
                    sSMID = sm.SM_ID
                Else
                    sSMID = "0"
                End If
            End If
            'either lineup or DataImage. if lineup, return to lineup.
            Response.Redirect("Lineup.aspx?Mode=" & sSMID, True)
        End If
    End Sub

    Private Sub btnZoomIn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnZoomIn.Click
        Dim inc As Double

        If IsNumeric(txtIncrement.Text) Then
            ' CInt rounds the entry before it becomes a fraction, so "12.5" becomes 12 and then
            ' 0.12.
            inc = CInt(txtIncrement.Text) / 100
        Else
            SetErrorMessage("This field must be a number", False, "Percentage")
            txtIncrement.Text = String.Empty
            Exit Sub
        End If

        ' Height grows by the percentage of the current height, e.g. 450 at 5% gives 472.5, which
        ' CInt rounds to even as 472.
        fullimg.Height = CInt(fullimg.Height + fullimg.Height * inc)

    End Sub

    Private Sub btnZoomOut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnZoomOut.Click
        Dim inc As Double
        Dim new_height As Integer

        If IsNumeric(txtIncrement.Text) Then
            inc = CInt(txtIncrement.Text) / 100
        Else
            SetErrorMessage("This field must be a number", False, "Percentage")
            txtIncrement.Text = String.Empty
            Exit Sub
        End If

        ' E.g. 450 at 5% gives 427.5, which CInt rounds to 428.
        new_height = CInt(fullimg.Height - fullimg.Height * inc)

        ' A step of 100% or more would give zero or a negative height, so the height is held at 5
        ' pixels.
        If new_height <= 0 Then
            new_height = 5
        End If

        fullimg.Height = new_height
    End Sub

    Private Sub btnReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReset.Click
        ' Same width thresholds and heights as Page_Load.
        If Session("ScreenWidth") > 1890 Then
            fullimg.Height = 635
        ElseIf Session("ScreenWidth") > 1500 Then
            fullimg.Height = 599
        ElseIf Session("ScreenWidth") > 1100 Then
            fullimg.Height = 527
        Else
            fullimg.Height = 450
        End If
    End Sub
End Class

Structure FieldInfo
    Dim iInsUpd As Integer
    Dim sPrompt As String
    Dim sValue As String
End Structure
