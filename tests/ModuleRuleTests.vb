''' <summary>The rules of the shared modules and classes that the jobs rest on, called directly.</summary>
Public Class ModuleRuleTests

    ''' <summary>
    ''' Only O_ID is set, since the list tests find and remove results by that field alone.
    ''' </summary>
    Private Shared Function NewResult(ByVal O_ID As String) As clsResult
        Return New clsResult With {.O_ID = O_ID}
    End Function

    ''' <summary>
    ''' Each probe gets one "Face Match" filter; with the default empty DF_ID it does not count in
    ''' DoFiltersExist.
    ''' </summary>
    Private Shared Function NewProbe(ByVal FP_ID As String, Optional ByVal DF_ID As String = "") As clsProbe
        Dim oProbe As New clsProbe With {.FP_ID = FP_ID}
        oProbe.DataFilterList.Add(New clsDataFilter With {.DF_ID = DF_ID, .Description = "Face Match"})
        Return oProbe
    End Function

    <Fact>
    Public Sub ResultListGrowsShiftsAndKeepsItsDisplayPositionInRange()
        ' Items are numbered from 1; Item returns Nothing for 0 or for one past the end instead of
        ' throwing.
        Dim oList As New clsResultList With {.ReQueryNeeded = True}
        For i As Integer = 1 To 7
            oList.Add(NewResult("O" & i))
        Next
        Assert.Equal(7, oList.Count)
        Assert.Null(oList.Item(0))
        Assert.Null(oList.Item(8))

        ' With DisplayPosition 7 on 7 items, removing O3 leaves 6 items with O4 moved to 3, and
        ' the position is pulled back to 6, the new last item.
        oList.DisplayPosition = 7
        oList.RemoveByOID("O3")
        Assert.Equal(6, oList.Count)
        Assert.Equal("O4", oList.Item(3).O_ID)
        Assert.Equal(6, oList.DisplayPosition)
        ' The hidden mark follows from ReQueryNeeded being True when the removal happened.
        Assert.True(oList.ContainsHidden)

        ' An unknown O_ID leaves the list as it was and raises nothing.
        oList.RemoveByOID("missing")
        Assert.Equal(6, oList.Count)
    End Sub

    <Fact>
    Public Sub ResultRemovedWithoutRequeryLeavesNoHiddenMark()
        Dim oList As New clsResultList With {.ReQueryNeeded = False}
        oList.Add(NewResult("O1"))
        oList.RemoveByOID("O1")
        Assert.Equal(0, oList.Count)
        ' After the only item is removed, DisplayPosition stays 1 on the empty list.
        Assert.Equal(1, oList.DisplayPosition)
        Assert.False(oList.ContainsHidden)
    End Sub

    <Fact>
    Public Sub ProbeMovedToTopKeepsTheOthersInOrder()
        Dim oList As New clsProbeList
        For i As Integer = 1 To 5
            oList.Add(NewProbe("P" & i))
        Next
        ' After the move the order is P5, P1, P2, P3, P4; Delete(2) then removes P1 by position,
        ' so P2 becomes item 2.
        oList.MoveProbeToTop("P5")
        Assert.Equal({"P5", "P1", "P2", "P3", "P4"}, Enumerable.Range(1, 5).Select(Function(i) oList.Item(i).FP_ID).ToArray())

        oList.Delete(2)
        Assert.Equal(4, oList.Count)
        Assert.Equal("P2", oList.Item(2).FP_ID)
    End Sub

    <Fact>
    Public Sub SelectingAProbeClearsTheEarlierSelection()
        Dim oList As New clsProbeList
        oList.Add(NewProbe("P1"))
        oList.Add(NewProbe("P2"))
        ' Only one probe is selected at a time, and selecting an unknown FP_ID clears the
        ' selection.
        oList.SelectByFP_ID("P1")
        oList.SelectByFP_ID("P2")
        Assert.Equal("P2", oList.ItemBySelected().FP_ID)
        Assert.False(oList.Item(1).Selected)
        oList.SelectByFP_ID("none")
        Assert.Null(oList.ItemBySelected())
    End Sub

    <Fact>
    Public Sub OnlyRealDataFiltersCountAsFilters()
        Dim oList As New clsProbeList
        oList.Add(NewProbe("P1"))
        Assert.False(oList.DoFiltersExist())
        oList.Add(NewProbe("P2", "{DF1}"))
        Assert.True(oList.DoFiltersExist())
    End Sub

    <Fact>
    Public Sub ColumnAndTextHelpers()
        Dim sColumns() As String = {"SI_ID", "Code", Nothing}
        ' FindIndex is 1-based and case-sensitive, and returns 0 when no column matches.
        Assert.Equal(2, FindIndex(sColumns, "Code"))
        Assert.Equal(0, FindIndex(sColumns, "code"))
        Assert.Equal("AB", StripBrackets("{A}{B}"))
        Assert.Equal("Bad value", StripODBCPrefix("ERROR: -2147217900 [Microsoft][ODBC SQL Server Driver][SQL Server]Bad value"))
        ' Text without the recognised ODBC prefix comes back unchanged.
        Assert.Equal("[Other] Bad value", StripODBCPrefix("[Other] Bad value"))
    End Sub

    <Fact>
    Public Sub ImageBytesSurviveTheHexConversion()
        Dim sHex As String = Nothing
        Dim abytBack() As Byte = Nothing
        ' Each byte becomes two upper-case hex digits (10 is 0A, 255 is FF, 0 is 00); both helpers
        ' return their result through the ByRef argument.
        ConvertImageDataToString(New Byte() {10, 255, 0}, sHex)
        Assert.Equal("0AFF00", sHex)
        ConvertImageDataToByte(sHex, abytBack)
        Assert.Equal(New Byte() {10, 255, 0}, abytBack)
    End Sub

    <Fact>
    Public Sub LastPageOfTheReviewPanel()
        Dim iLastPage As Integer
        Dim sError As String = ""
        ' Arguments 2 and 3 give six images a page: 12 images make 2 pages, 13 round up to 3, and
        ' 0 still give 1.
        Assert.Equal(TABLE_SUCCESS, Calculate_LastPage(12, 2, 3, iLastPage, sError))
        Assert.Equal(2, iLastPage)
        Calculate_LastPage(13, 2, 3, iLastPage, sError)
        Assert.Equal(3, iLastPage)
        Calculate_LastPage(0, 2, 3, iLastPage, sError)
        Assert.Equal(1, iLastPage)
    End Sub

    ''' <summary>One ";" entry a slot: offset, O_ID, candidate, selected, ManipulatedO_ID, X, Y, W, H, rotation, brightness, contrast, mirror, InsertedO_ID.</summary>
    Private Shared Function Slot(ByVal Offset As Integer, ByVal O_ID As String) As String
        ' Only the offset and O_ID vary; every other field is zero or empty, and selected is
        ' False.
        Return Offset & "," & O_ID & ",0,False,,0,0,0,0,0,0,0,0,"
    End Function

    <Fact>
    Public Sub LineupSlotsArePlacedByPageAndEmptiedSlotsMarkedForDeletion()
        Dim oPanel As clsLineupPanelInfo = Nothing
        ' One row by two columns gives two slots a page, so page p, offset o lands at position
        ' (p-1)*2+o+1; page 2, offset 1 gives 4.
        Dim oPref As New clsUserPref With {.Lineup_Rows = 1, .Lineup_Cols = 2}
        Dim sError As String = ""
        ' oPanel starts as Nothing and is created by the call; only slot 0 holds an image, so one
        ' entry is added, keyed "1".
        Assert.Equal(SUCCESS, UpdateLineupImages(Slot(0, "A") & ";" & Slot(1, ""), oPref, Nothing, oPanel, sError))
        Assert.Equal(1, oPanel.ImageCollection.Count)
        Assert.Equal("Insert", CType(oPanel.ImageCollection("1"), clsLineupImage).Status)

        oPanel.CurrentPage = 2
        UpdateLineupImages(Slot(0, "") & ";" & Slot(1, "B"), oPref, Nothing, oPanel, sError)
        Assert.Equal(4, CType(oPanel.ImageCollection("4"), clsLineupImage).Position)

        oPanel.CurrentPage = 1
        UpdateLineupImages(Slot(0, "") & ";" & Slot(1, ""), oPref, Nothing, oPanel, sError)
        ' Emptying a filled slot keeps the image in the collection, marked Delete.
        Assert.Equal("Delete", CType(oPanel.ImageCollection("1"), clsLineupImage).Status)

        ' One entry for a two-slot page returns FAILURE.
        Assert.Equal(FAILURE, UpdateLineupImages(Slot(0, "A"), oPref, Nothing, oPanel, sError))
    End Sub

    <Fact>
    Public Sub ResultRowsFillTheImageCollectionByPosition()
        Dim oImages As Collection = Nothing
        Dim sError As String = ""
        Dim sColumns() As String = {"R_ID", "O_ID", "ObjectCategoryCode", Nothing}
        Dim sData() As String = {"R1", "O1", "FaceFront", "R2", "O2", "FaceProfile"}
        ' The data runs row by row, three values a row; each row becomes an image keyed by its
        ' 1-based position, with ObjectCategoryCode stored as ImageCategory.
        Assert.Equal(TABLE_SUCCESS, Fill_Collection(sColumns, sData, 2, oImages, sError))
        Assert.Equal("O2", CType(oImages("2"), clsLineupImage).O_ID)
        Assert.Equal("FaceProfile", CType(oImages("2"), clsLineupImage).ImageCategory)
    End Sub
End Class
