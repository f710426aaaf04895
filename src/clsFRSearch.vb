' Holds the in-memory records that a search, print and display workflow passes around, and three
' growable lists that keep some of them in order. clsResultList, clsProbeList and
' clsLinkedImagesList share one pattern: a 1-based array whose items sit in slots 1 to Count, a
' count of used slots, and growth by five slots whenever the count reaches the capacity. Lookups
' by identifier scan upward from slot 1 and return the first match or Nothing. Deletions shift
' later items down one place so indices stay dense. The other classes are plain property bags over
' private fields with no validation; clsReportData links to a clsPrintRec, and clsObjectRec
' converts some stored values to and from strings at the property boundary.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
''' <summary>
''' One search result: identifiers and a score, all kept as strings exactly as assigned, plus a
''' numeric hide level.
''' </summary>
Public Class clsResult
    Private m_O_ID As String
    Private m_Score As String
    Private m_R_ID As String
    Private m_D_ID As String
    Private m_Hide As Integer = 0 'm_Hide is used to hide a result (deleted, used for duplicate, attached to another probe) 0 = no hide (show), 1 = temporary hide 2 = permanent hide

    ''' <summary>
    ''' No range check is made, so values outside the levels listed on the field are stored as
    ''' given.
    ''' </summary>
    Public Property Hide As Integer
        Get
            Return m_Hide
        End Get
        Set(value As Integer)
            m_Hide = value
        End Set
    End Property

    ''' <summary>
    ''' Key that clsResultList.ItemByO_ID and RemoveByOID match against to find this result.
    ''' </summary>
    Public Property O_ID() As String
        Get
            'Get the O_ID
            O_ID = m_O_ID
        End Get
        Set(ByVal vData As String)
            'Set the ID
            m_O_ID = vData
        End Set
    End Property
    ''' <summary>
    ''' Score is kept as text, so this class does no numeric parsing or range checking of it.
    ''' </summary>
    Public Property Score() As String
        Get
            'Get the Score
            Score = m_Score
        End Get
        Set(ByVal vData As String)
            'Set the Score
            m_Score = vData
        End Set
    End Property
    Public Property R_ID() As String
        Get
            'Get the R_ID
            R_ID = m_R_ID
        End Get
        Set(ByVal vData As String)
            'Set the R_ID
            m_R_ID = vData
        End Set
    End Property
    Public Property D_ID() As String
        Get
            'Get the D_ID
            D_ID = m_D_ID
        End Get
        Set(ByVal vData As String)
            'Set the D_ID
            m_D_ID = vData
        End Set
    End Property
End Class
''' <summary>
''' Ordered, 1-based list of clsResult objects, together with a display position and flags that
''' RemoveByOID keeps in step with deletions.
''' </summary>
Public Class clsResultList
    ''' <summary>
    ''' Backing array. Items occupy indices 1 to m_Count, index 0 is never written, and the upper
    ''' bound equals m_ArraySize.
    ''' </summary>
    Private m_Results() As clsResult
    ''' <summary>
    ''' Number of items in use, which is also the index of the last item.
    ''' </summary>
    Private m_Count As Integer
    ''' <summary>
    ''' Highest usable index; Add grows the array when m_Count reaches it.
    ''' </summary>
    Private m_ArraySize As Integer
    ''' <summary>
    ''' Number of slots added at each growth step.
    ''' </summary>
    Private m_ArrayIncrement As Integer = 5
    ''' <summary>
    ''' Defaults to True; while it is True, RemoveByOID also sets m_ContainsHidden.
    ''' </summary>
    Private m_ReQueryNeeded As Boolean = True
    ''' <summary>
    ''' 1-based position into the list. It starts at 1 and is pulled back by RemoveByOID when it
    ''' would point past the end.
    ''' </summary>
    Private m_DisplayPosition As Integer = 1
    ''' <summary>
    ''' Set to True by RemoveByOID (when a requery is pending) to record that an item was removed;
    ''' nothing in this class sets it back to False, so callers reset it through the property.
    ''' </summary>
    Private m_ContainsHidden As Boolean = False

    Public Property ContainsHidden As Boolean
        Get
            Return m_ContainsHidden
        End Get
        Set(value As Boolean)
            m_ContainsHidden = value
        End Set
    End Property
    ''' <summary>
    ''' The setter does not check the range; only RemoveByOID brings the value back inside 1 to
    ''' Count.
    ''' </summary>
    Public Property DisplayPosition() As Integer
        Get
            DisplayPosition = m_DisplayPosition
        End Get
        Set(ByVal vData As Integer)
            m_DisplayPosition = vData
        End Set
    End Property
    ''' <summary>
    ''' Read by RemoveByOID to decide whether removing a result also sets ContainsHidden.
    ''' </summary>
    Public Property ReQueryNeeded() As Boolean
        Get
            ReQueryNeeded = m_ReQueryNeeded
        End Get
        Set(ByVal vData As Boolean)
            m_ReQueryNeeded = vData
        End Set
    End Property
    ''' <summary>
    ''' Appends the item at index m_Count + 1. The reference is stored as is, so later changes to
    ''' the object show through the list.
    ''' </summary>
    Public Sub Add(ByRef Result As clsResult)
        ' Example: a new list has capacity 5, so the sixth Add finds m_Count = 5 = m_ArraySize,
        ' raises the bound to 10 with ReDim Preserve (keeping items 1 to 5), then stores the item
        ' at index 6.
        If m_Count = m_ArraySize Then
            m_ArraySize = m_ArraySize + m_ArrayIncrement
            ReDim Preserve Me.m_Results(m_ArraySize)
        End If
        ' Index 0 is skipped, so the first item lands at 1.
        m_Results(m_Count + 1) = Result
        m_Count = m_Count + 1
    End Sub
    ''' <summary>
    ''' Returns Nothing for any index outside 1 to Count instead of raising, so callers must check
    ''' for Nothing; slots past Count are never returned.
    ''' </summary>
    Public Function Item(ByVal Index As Integer) As clsResult
        If Index < 1 Then
            Item = Nothing
        ElseIf Index > m_Count Then
            Item = Nothing
        Else
            Item = m_Results(Index)
        End If
    End Function
    ''' <summary>
    ''' Linear scan from 1 to Count. With duplicate O_ID values the lowest index wins, and an
    ''' unmatched or empty list gives Nothing.
    ''' </summary>
    Public Function ItemByO_ID(ByVal O_ID As String) As clsResult
        Dim Idx As Integer
        Dim tResult As clsResult

        For Idx = 1 To m_Count
            ' Each slot from 1 to m_Count is expected to hold an object given to Add, since O_ID
            ' is read from it without a Nothing check.
            tResult = m_Results(Idx)
            ' Under the VB = operator a Nothing string and an empty string compare equal, so
            ' either one matches the other here.
            If tResult.O_ID = O_ID Then
                ItemByO_ID = tResult
                Exit Function
            End If
        Next
        ItemByO_ID = Nothing
    End Function
    ''' <summary>
    ''' Removes only the first item whose O_ID matches, then adjusts the display state. If nothing
    ''' matches, the list and its flags are left unchanged.
    ''' </summary>
    Public Sub RemoveByOID(ByVal O_ID As String)
        Dim Idx As Integer
        Dim tResult As clsResult

        For Idx = 1 To m_Count
            tResult = m_Results(Idx)
            If tResult.O_ID = O_ID Then
                ' Delete shifts later items down and shrinks m_Count, so the loop must stop after
                ' this: Idx would now point at the next item.
                Call Delete(Idx)
                ' Hidden content is flagged only while a requery is pending.
                If m_ReQueryNeeded = True Then
                    m_ContainsHidden = True
                End If
                ' Keeps DisplayPosition inside 1 to Count. Example: with 3 items and position 3,
                ' removing one leaves Count 2, so the position becomes 2; removing the only
                ' remaining item gives Count 0, which is raised back to 1.
                If m_DisplayPosition > m_Count Then
                    m_DisplayPosition = m_Count
                    If m_DisplayPosition = 0 Then
                        m_DisplayPosition = 1
                    End If
                End If
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Removes the item at Index by copying each later item down one slot. Indices outside 1 to
    ''' Count are ignored silently. Example: deleting 2 from A, B, C, D copies C to 2 and D to 3,
    ''' giving A, C, D with Count 3.
    ''' </summary>
    Public Sub Delete(ByVal Index As Integer)
        Dim Idx As Integer

        If Index < 1 Then Exit Sub
        If Index > m_Count Then Exit Sub

        'offset from delete point
        If Index = m_Count Then
            ' Deleting the last item needs no shifting; lowering the count alone drops it.
            m_Count = m_Count - 1
            Exit Sub
        End If
        For Idx = Index To m_Count - 1
            m_Results(Idx) = m_Results(Idx + 1)
        Next Idx
        m_Count = m_Count - 1
    End Sub
    ''' <summary>
    ''' Resets only the count. The array keeps its grown capacity, and the old references stay in
    ''' their slots until Add overwrites them.
    ''' </summary>
    Public Sub Clear()
        m_Count = 0
    End Sub
    ''' <summary>
    ''' Also the highest index that Item accepts.
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            Count = m_Count
        End Get
    End Property
    ''' <summary>
    ''' Allocates indices 0 to 5, giving five usable slots at 1 to 5 before the first growth.
    ''' </summary>
    Public Sub New()
        m_ArrayIncrement = 5
        m_ArraySize = 5
        ReDim m_Results(m_ArraySize)
        m_Count = 0
    End Sub

End Class
''' <summary>
''' One probe entry: identifiers, eye coordinates, status and message text, selection and hide
''' flags, and a data filter list that is created with it.
''' </summary>
Public Class clsProbe
    Private m_FP_ID As String
    Private m_O_ID As String
    Private m_Original_O_ID As String

    ''' <summary>
    ''' Eye coordinates start at 0 and are stored without range checks.
    ''' </summary>
    Private m_LeftEyeX As Integer = 0
    Private m_LeftEyeY As Integer = 0
    Private m_RightEyeX As Integer = 0
    Private m_RightEyeY As Integer = 0

    Private m_Status As String

    ''' <summary>
    ''' Starts True for a new probe.
    ''' </summary>
    Private m_ReQueryNeeded As Boolean = True

    ''' <summary>
    ''' Each new probe gets its own filter list. The DataFilterList setter replaces it with whatever
    ''' is passed, including Nothing.
    ''' </summary>
    Private m_DataFilterList As New clsDataFilterList

    ''' <summary>
    ''' Managed through clsProbeList.SelectByFP_ID, which sets this flag on every probe in the list
    ''' at once.
    ''' </summary>
    Private m_Selected As Boolean = False
    ''' <summary>
    ''' Starts as an empty string rather than Nothing.
    ''' </summary>
    Private m_Message As String = ""

    Private m_BMP_O_ID As String
    Private m_BMP_Original_O_ID As String
    Private m_Comment As String

    ''' <summary>
    ''' Defaults to False. Unlike clsResult.Hide, this is a plain on/off flag.
    ''' </summary>
    Private m_Hide As Boolean = False

    Public Property Hide As Boolean
        Get
            Dim correctReturn As Boolean = m_Hide
            Return correctReturn
        End Get
        Set(value As Boolean)
            m_Hide = value
        End Set
    End Property

    Public Property Comment As String
        Get
            Dim correctReturn As String = m_Comment
            Return correctReturn
        End Get
        Set(value As String)
            m_Comment = value
        End Set
    End Property

    Public Property BMP_O_ID As String
        Get
            Return m_BMP_O_ID
        End Get
        Set(value As String)
            m_BMP_O_ID = value
        End Set
    End Property

    Public Property BMP_Original_O_ID As String
        Get
            Return m_BMP_Original_O_ID
        End Get
        Set(value As String)
            m_BMP_Original_O_ID = value
        End Set
    End Property
    Public Property Message() As String
        Get
            Dim correctReturn As String = m_Message
            Return correctReturn
        End Get
        Set(ByVal vData As String)
            m_Message = vData
        End Set
    End Property
    Public Property Selected() As Boolean
        Get
            Dim correctReturn As Boolean = m_Selected
            Return correctReturn
        End Get
        Set(ByVal vData As Boolean)
            m_Selected = vData
        End Set
    End Property
    Public Property DataFilterList() As clsDataFilterList
        Get
            Dim correctReturn As clsDataFilterList = m_DataFilterList
            Return correctReturn
        End Get
        Set(ByVal vData As clsDataFilterList)
            m_DataFilterList = vData
        End Set
    End Property
    Public Property ReQueryNeeded() As Boolean
        Get
            Dim correctReturn As Boolean = m_ReQueryNeeded
            Return correctReturn
        End Get
        Set(ByVal vData As Boolean)
            m_ReQueryNeeded = vData
        End Set
    End Property
    Public Property Status() As String
        Get
            Dim correctReturn As String = m_Status
            Return correctReturn
        End Get
        Set(ByVal value As String)
            m_Status = value
        End Set
    End Property

    ''' <summary>
    ''' Key that clsProbeList uses for lookup, selection and reordering.
    ''' </summary>
    Public Property FP_ID() As String
        Get
            Return m_FP_ID
        End Get
        Set(ByVal value As String)
            m_FP_ID = value
        End Set
    End Property
    Public Property O_ID() As String
        Get
            Return m_O_ID
        End Get
        Set(ByVal value As String)
            m_O_ID = value
        End Set
    End Property
    Public Property Original_O_ID() As String
        Get
            Return m_Original_O_ID
        End Get
        Set(ByVal value As String)
            m_Original_O_ID = value
        End Set
    End Property
    Public Property LeftEyeX() As Integer
        Get
            Return m_LeftEyeX
        End Get
        Set(ByVal value As Integer)
            m_LeftEyeX = value
        End Set
    End Property
    Public Property LeftEyeY() As Integer
        Get
            Return m_LeftEyeY
        End Get
        Set(ByVal value As Integer)
            m_LeftEyeY = value
        End Set
    End Property
    Public Property RightEyeX() As Integer
        Get
            Return m_RightEyeX
        End Get
        Set(ByVal value As Integer)
            m_RightEyeX = value
        End Set
    End Property
    Public Property RightEyeY() As Integer
        Get
            Return m_RightEyeY
        End Get
        Set(ByVal value As Integer)
            m_RightEyeY = value
        End Set
    End Property

End Class
''' <summary>
''' Ordered, 1-based list of clsProbe objects that also tracks which probe is selected and can move
''' one probe to the front. Unlike the other lists, slot 0 serves briefly as scratch space in
''' MoveProbeToTop.
''' </summary>
Public Class clsProbeList
    Private m_Probes() As clsProbe
    Private m_Count As Integer
    Private m_ArraySize As Integer
    Private m_ArrayIncrement As Integer = 5

    ''' <summary>
    ''' Same growth as clsResultList.Add: the bound rises by five when the count reaches it, and the
    ''' new probe goes at m_Count + 1.
    ''' </summary>
    Public Sub Add(ByRef Probe As clsProbe)
        If m_Count = m_ArraySize Then
            m_ArraySize = m_ArraySize + m_ArrayIncrement
            ReDim Preserve Me.m_Probes(m_ArraySize)
        End If
        m_Probes(m_Count + 1) = Probe
        m_Count = m_Count + 1
    End Sub
    ''' <summary>
    ''' Nothing for indices outside 1 to Count.
    ''' </summary>
    Public Function Item(ByVal Index As Integer) As clsProbe
        If Index < 1 Then
            Item = Nothing
        ElseIf Index > m_Count Then
            Item = Nothing
        Else
            Item = m_Probes(Index)
        End If
    End Function
    ''' <summary>
    ''' Returns the first probe whose FP_ID matches, or Nothing when none does.
    ''' </summary>
    Public Function ItemByFP_ID(ByVal FP_ID As String) As clsProbe
        Dim Idx As Integer
        Dim tProbe As clsProbe

        For Idx = 1 To m_Count
            tProbe = m_Probes(Idx)
            If tProbe.FP_ID = FP_ID Then
                ItemByFP_ID = tProbe
                Exit Function
            End If
        Next
        ItemByFP_ID = Nothing
    End Function

    ''' <summary>
    ''' Makes the selection exclusive by visiting every probe and setting Selected to whether its
    ''' FP_ID matches. An unknown FP_ID therefore deselects all probes. If two probes share the
    ''' FP_ID, both end up selected, though ItemBySelected reports only the earlier one.
    ''' </summary>
    Public Sub SelectByFP_ID(ByVal FP_ID As String)
        Dim Idx As Integer
        Dim tProbe As clsProbe

        For Idx = 1 To m_Count
            tProbe = m_Probes(Idx)
            If tProbe.FP_ID = FP_ID Then
                tProbe.Selected = True
            Else
                tProbe.Selected = False
            End If

        Next
    End Sub

    ''' <summary>
    ''' Returns the first selected probe by index, or Nothing when no probe is selected or the list
    ''' is empty.
    ''' </summary>
    Public Function ItemBySelected() As clsProbe
        Dim Idx As Integer
        Dim tProbe As clsProbe

        For Idx = 1 To m_Count
            tProbe = m_Probes(Idx)
            If tProbe.Selected Then
                ItemBySelected = tProbe
                Exit Function
            End If
        Next
        ItemBySelected = Nothing
    End Function
    ''' <summary>
    ''' Same shifting removal as clsResultList.Delete. It does not touch Selected flags, so deleting
    ''' the selected probe leaves no probe selected.
    ''' </summary>
    Public Sub Delete(ByVal Index As Integer)
        Dim Idx As Integer

        If Index < 1 Then Exit Sub
        If Index > m_Count Then Exit Sub

        'offset from delete point
        If Index = m_Count Then
            m_Count = m_Count - 1
            Exit Sub
        End If
        For Idx = Index To m_Count - 1
            m_Probes(Idx) = m_Probes(Idx + 1)
        Next Idx
        m_Count = m_Count - 1
    End Sub
    Public ReadOnly Property Count() As Integer
        Get
            Count = m_Count
        End Get
    End Property

    ''' <summary>
    ''' Moves the first probe with the given FP_ID to index 1 and shifts the probes that were ahead
    ''' of it down one place; probes after it keep their indices. Nothing changes when the list is
    ''' empty, the FP_ID is absent, or the probe is already first.
    ''' </summary>
    Public Sub MoveProbeToTop(ByVal FP_ID As String)
        Dim Idx As Integer = 0
        Dim IDxCur As Integer
        Dim tProbe As clsProbe
        Dim bFound As Boolean = False

        If m_Count <= 0 Then Exit Sub

        IDxCur = 1
        ' Linear search. On exit IDxCur is the match index, or m_Count + 1 when no probe matched.
        Do While IDxCur <= m_Count And bFound = False
            tProbe = m_Probes(IDxCur)
            If tProbe.FP_ID = FP_ID Then
                bFound = True
            Else
                IDxCur = IDxCur + 1
            End If
        Loop
        If bFound = False Then Exit Sub

        ' The probe is already first, so the rotation below is skipped.
        If IDxCur = 1 Then Exit Sub

        'on the first click, the idxcur would be 5 (or the probe setup)
        'so you get idxcur is 5, idx is 0
        'first transfer the probe at 5 to 0 temp storage
        'then move 4 to 5, then 3 to 4, then 2 to 3, then 1 to 2....
        'then move the probe at 0 to 1
        'this gives you probe at 5 (or other # of probes) to 1, everything else is moved 
        'down one place in the list

        m_Probes(Idx) = m_Probes(IDxCur)
        ' Example with five probes and the match at 4: slot 0 gets P4, then P3 moves to 4, P2 to 3
        ' and P1 to 2, giving P4, P1, P2, P3, P5 once slot 1 is filled; P5 is never touched.
        Do While IDxCur > 1
            m_Probes(IDxCur) = m_Probes(IDxCur - 1)
            IDxCur = IDxCur - 1
        Loop
        ' Slot 0 keeps a reference to the moved probe afterwards, but it lies outside 1 to Count,
        ' so Item never returns it.
        m_Probes(1) = m_Probes(Idx)


    End Sub
    ''' <summary>
    ''' Returns True as soon as any probe's filter list reports a CountByFilter above zero; an empty
    ''' list returns False without calling anything.
    ''' </summary>
    Public Function DoFiltersExist() As Boolean
        Dim Idx As Integer
        Dim tProbe As clsProbe
        DoFiltersExist = False
        If m_Count > 0 Then
            For Idx = 1 To m_Count
                tProbe = m_Probes(Idx)
                ' CountByFilter is called on each probe's list, so every probe must still have a
                ' list here; one set to Nothing would raise.
                If tProbe.DataFilterList.CountByFilter() > 0 Then
                    DoFiltersExist = True
                    Exit For
                End If
            Next
        End If
    End Function
    Public Sub New()
        m_ArrayIncrement = 5
        m_ArraySize = 5
        ReDim m_Probes(m_ArraySize)
        m_Count = 0
    End Sub
End Class

''' <summary>
''' Settings for producing a report: identifiers, paging figures for printing, an input array, a
''' format string and a linked clsPrintRec.
''' </summary>
Public Class clsReportData
    ''' <summary>
    ''' ReportId and Print_Format start as empty strings while ActivityPrintId starts as Nothing;
    ''' with the VB = operator both compare equal to "".
    ''' </summary>
    Private m_ReportId As String = ""
    Private m_ActivityPrintId As String
    ''' <summary>
    ''' Print_Offset and Print_NumPerPage start at 0, and no setter here requires a positive value.
    ''' </summary>
    Private m_Print_Offset As Integer = 0
    Private m_Print_NumPerPage As Integer = 0
    Private m_Print_ReportCount As Integer
    ''' <summary>
    ''' The Input array is stored and returned by reference, so element changes a caller makes after
    ''' setting or reading it show through this object.
    ''' </summary>
    Private m_Input As String()
    Private m_PrintRec As clsPrintRec
    Private m_Print_Format As String = ""
    Public Property Print_Format() As String
        Get
            Dim correctReturn As String = m_Print_Format
            Return correctReturn
        End Get
        Set(ByVal vData As String)
            m_Print_Format = vData
        End Set
    End Property
    ''' <summary>
    ''' Starts as Nothing; no clsPrintRec is created here, so callers must assign one before reading
    ''' fields through it.
    ''' </summary>
    Public Property PrintRec() As clsPrintRec
        Get
            Dim correctReturn As clsPrintRec = m_PrintRec
            Return correctReturn
        End Get
        Set(ByVal vData As clsPrintRec)
            m_PrintRec = vData
        End Set
    End Property
    'Used to store the Report Code
    Public Property ReportId() As String
        Get
            Dim correctReturn As String = m_ReportId
            Return correctReturn
        End Get
        Set(ByVal vData As String)
            m_ReportId = vData
        End Set
    End Property

    Public Property ActivityPrintId() As String
        Get
            Dim correctReturn As String = m_ActivityPrintId
            Return correctReturn
        End Get
        Set(ByVal vData As String)
            m_ActivityPrintId = vData
        End Set
    End Property
    Public Property Print_Offset() As Integer
        Get
            Dim correctReturn As Integer = m_Print_Offset
            Return correctReturn
        End Get
        Set(ByVal vData As Integer)
            m_Print_Offset = vData
        End Set
    End Property
    Public Property Print_NumPerPage() As Integer
        Get
            Dim correctReturn As Integer = m_Print_NumPerPage
            Return correctReturn
        End Get
        Set(ByVal vData As Integer)
            m_Print_NumPerPage = vData
        End Set
    End Property
    Public Property Print_ReportCount() As Integer
        Get
            Dim correctReturn As Integer = m_Print_ReportCount
            Return correctReturn
        End Get
        Set(ByVal vData As Integer)
            m_Print_ReportCount = vData
        End Set
    End Property
    Public Property Input() As String()
        Get
            Dim correctReturn As String() = m_Input
            Return correctReturn
        End Get
        Set(ByVal vData As String())
            m_Input = vData
        End Set
    End Property
End Class
''' <summary>
''' A print definition record plus the printer choice and format code that go with it. Every field
''' is text and starts as Nothing.
''' </summary>
Public Class clsPrintRec
    'Field Definitions for Print Table
    Private m_R_ID As String = Nothing
    Private m_Identifier As String = Nothing
    Private m_Description As String = Nothing
    Private m_FileName As String = Nothing
    Private m_FullPathFileName As String = Nothing
    Private m_CodeType As String = Nothing
    Private m_Growth As String = Nothing
    Private m_Width_Heighth_Ratio As String = Nothing
    Private m_T_ID As String = Nothing
    ''' <summary>
    ''' The per-page count is kept as text here, while clsReportData.Print_NumPerPage is an Integer,
    ''' so moving a value between them needs a conversion.
    ''' </summary>
    Private m_NumObjPerPage As String = Nothing

    'The following field(s) are not in the table, but just used to hold the Printer selected by the user.
    Private m_Printer As String = Nothing

    'Field definitions for Format_CD Table
    Private m_FormatCode_ID As String = Nothing
    Private m_FormatCode As String = Nothing

    Private m_SM_ID As String = Nothing

    Public Property R_ID() As String
        Get
            Dim correctReturn As String = m_R_ID
            Return correctReturn
        End Get
        Set(ByVal vData As String)
            m_R_ID = vData
        End Set
    End Property
    Public Property Identifier() As String
        Get
            Dim correctReturn As String = m_Identifier
            Return correctReturn
        End Get
        Set(ByVal vData As String)
            m_Identifier = vData
        End Set
    End Property
    Public Property Description() As String
        Get
            Dim correctReturn As String = m_Description
            Return correctReturn
        End Get
        Set(ByVal vData As String)
            m_Description = vData
        End Set
    End Property
    Public Property FileName() As String
        Get
            Dim correctReturn As String = m_FileName
            Return correctReturn
        End Get
        Set(ByVal vData As String)
            m_FileName = vData
        End Set
    End Property
    Public Property FullPathFileName() As String
        Get
            Dim correctReturn As String = m_FullPathFileName
            Return correctReturn
        End Get
        Set(ByVal vData As String)
            m_FullPathFileName = vData
        End Set
    End Property
    Public Property CodeType() As String
        Get
            Dim correctReturn As String = m_CodeType
            Return correctReturn
        End Get
        Set(ByVal vData As String)
            m_CodeType = vData
        End Set
    End Property
    Public Property Growth() As String
        Get
            Dim correctReturn As String = m_Growth
            Return correctReturn
        End Get
        Set(ByVal vData As String)
            m_Growth = vData
        End Set
    End Property
    Public Property Width_Heighth_Ratio() As String
        Get
            Dim correctReturn As String = m_Width_Heighth_Ratio
            Return correctReturn
        End Get
        Set(ByVal vData As String)
            m_Width_Heighth_Ratio = vData
        End Set
    End Property
    Public Property T_ID() As String
        Get
            Dim correctReturn As String = m_T_ID
            Return correctReturn
        End Get
        Set(ByVal vData As String)
            m_T_ID = vData
        End Set
    End Property
    Public Property NumObjPerPage() As String
        Get
            Dim correctReturn As String = m_NumObjPerPage
            Return correctReturn
        End Get
        Set(ByVal vData As String)
            m_NumObjPerPage = vData
        End Set
    End Property
    Public Property Printer() As String
        Get
            Dim correctReturn As String = m_Printer
            Return correctReturn
        End Get
        Set(ByVal vData As String)
            m_Printer = vData
        End Set
    End Property
    Public Property FormatCode_ID() As String
        Get
            Dim correctReturn As String = m_FormatCode_ID
            Return correctReturn
        End Get
        Set(ByVal vData As String)
            m_FormatCode_ID = vData
        End Set
    End Property
    Public Property FormatCode() As String
        Get
            Dim correctReturn As String = m_FormatCode
            Return correctReturn
        End Get
        Set(ByVal vData As String)
            m_FormatCode = vData
        End Set
    End Property
    Public Property SM_ID() As String
        Get
            Dim correctReturn As String = m_SM_ID
            Return correctReturn
        End Get
        Set(ByVal vData As String)
            m_SM_ID = vData
        End Set
    End Property
End Class

''' <summary>
''' State carried from page to page during a print run: the print type requested, where to return,
''' the identifiers of the items involved, and the collection of prints with a current position in
''' it.
''' </summary>
Public Class clsPrintState
    ''' <summary>
    ''' PrintCount and PrintIndex start at 0; because PrintIndex counts from 1, its starting value
    ''' lies below the first valid position.
    ''' </summary>
    Private m_PrintCount As Integer
    Private m_PrintIndex As Integer
    ''' <summary>
    ''' Prints is a Microsoft.VisualBasic.Collection, whose items are numbered from 1 to match
    ''' PrintIndex. It stays Nothing until assigned.
    ''' </summary>
    Private m_Prints As Collection
    Private m_PrintType As String
    Private m_PrintReturnPage As String
    Private m_ReturnPageReturn As String
    Private m_R_ID As String
    Private m_D_ID As String
    Private m_SS_ID As String
    Private m_FP_ID As String
    Private m_DF_ID As String
    Private m_ResultType As String
    Private m_CombinedType As String
    Private m_O_ID1 As String
    Private m_O_ID2 As String
    Private m_OC_ID As String

    Public Property OC_ID() As String
        Get
            Dim correctReturn As String = m_OC_ID
            Return correctReturn
        End Get
        Set(ByVal vData As String)
            m_OC_ID = vData
        End Set
    End Property

    Public Property DF_ID() As String
        Get
            Dim correctReturn As String = m_DF_ID
            Return correctReturn
        End Get
        Set(ByVal vData As String)
            m_DF_ID = vData
        End Set
    End Property

    Public Property ResultType() As String
        Get
            Dim correctReturn As String = m_ResultType
            Return correctReturn
        End Get
        Set(ByVal vData As String)
            m_ResultType = vData
        End Set
    End Property

    Public Property FP_ID() As String
        Get
            Dim correctReturn As String = m_FP_ID
            Return correctReturn
        End Get
        Set(ByVal vData As String)
            m_FP_ID = vData
        End Set
    End Property

    Public Property CombinedType() As String
        Get
            Dim correctReturn As String = m_CombinedType
            Return correctReturn
        End Get
        Set(ByVal vData As String)
            m_CombinedType = vData
        End Set
    End Property

    Public Property O_ID1() As String
        Get
            Dim correctReturn As String = m_O_ID1
            Return correctReturn
        End Get
        Set(ByVal vData As String)
            m_O_ID1 = vData
        End Set
    End Property

    Public Property O_ID2() As String
        Get
            Dim correctReturn As String = m_O_ID2
            Return correctReturn
        End Get
        Set(ByVal vData As String)
            m_O_ID2 = vData
        End Set
    End Property

    'To identify the type of print - values are Same As the Button Click Value 
    Public Property PrintType As String
        Get
            Dim correctReturn As String = m_PrintType
            Return correctReturn
        End Get
        Set(ByVal vData As String)
            m_PrintType = vData
        End Set
    End Property

    'save the return page(s) for each print type
    Public Property PrintReturnPage As String
        Get
            Dim correctReturn As String = m_PrintReturnPage
            Return correctReturn
        End Get
        Set(ByVal vData As String)
            m_PrintReturnPage = vData
        End Set
    End Property


    'pass this from page to page so you can return correctly
    Public Property ReturnPageReturn() As String
        Get
            Dim correctReturn As String = m_ReturnPageReturn
            Return correctReturn
        End Get
        Set(ByVal vData As String)
            m_ReturnPageReturn = vData
        End Set
    End Property

    'Used to store the Report Code
    Public Property R_ID() As String
        Get
            Dim correctReturn As String = m_R_ID
            Return correctReturn
        End Get
        Set(ByVal vData As String)
            m_R_ID = vData
        End Set
    End Property
    Public Property D_ID() As String
        Get
            Dim correctReturn As String = m_D_ID
            Return correctReturn
        End Get
        Set(ByVal vData As String)
            m_D_ID = vData
        End Set
    End Property

    'V5
    Public Property SS_ID() As String
        Get
            Dim correctReturn As String = m_SS_ID
            Return correctReturn
        End Get
        Set(ByVal vData As String)
            m_SS_ID = vData
        End Set
    End Property

    'Used to store the number of prints allowed for the current report
    Public Property PrintCount() As Integer
        Get
            Dim correctReturn As Integer = m_PrintCount
            Return correctReturn
        End Get
        Set(ByVal vData As Integer)
            m_PrintCount = vData
        End Set
    End Property

    'Used to store the index starting with 1 in the PrintArray
    'for the current report being printed
    Public Property PrintIndex() As Integer
        Get
            Dim correctReturn As Integer = m_PrintIndex
            Return correctReturn
        End Get
        Set(ByVal vData As Integer)
            m_PrintIndex = vData
        End Set
    End Property

    'Used to store the collection of prints for the current report
    Public Property Prints() As Collection
        Get
            Dim correctReturn As Collection = m_Prints
            Return correctReturn
        End Get
        Set(value As Collection)
            m_Prints = value
        End Set
    End Property

End Class
''' <summary>
''' One object record with its category, field prompt and coded value. Most values are strings that
''' start as Nothing, while display rotation and coordinates are held in other types and converted
''' at the property boundary.
''' </summary>
Public Class clsObjectRec
    'Field Definitions for Object Table
    Private g_O_ID As String = Nothing
    Private g_ID As String = Nothing
    Private g_Identifier As String = Nothing
    Private g_Description As String = Nothing
    Private g_Narrative As String = Nothing
    Private g_ObjectTypeCode As String = Nothing
    Private g_ObjectStatusCode As String = Nothing
    Private g_ImportTypeCode As String = Nothing
    Private g_ImportMethodCode As String = Nothing
    Private g_CompressionCode As String = Nothing
    Private g_ObjectFormatCode As String = Nothing
    ''' <summary>
    ''' Stored as Long, so it starts at 0 and DisplayRotation reads back as "0" before any
    ''' assignment.
    ''' </summary>
    Private g_DisplayRotation As Long = Nothing
    ''' <summary>
    ''' Coordinates are held as Object; the setters store the string they are given, and the getters
    ''' convert back with CStr.
    ''' </summary>
    Private g_Latitude As Object = Nothing
    Private g_Longitude As Object = Nothing
    Private g_CreationUserName As String = Nothing
    Private g_CreationDateTime As String = Nothing
    Private g_LastModifyUserName As String = Nothing
    Private g_LastModifyDateTime As String = Nothing
    Private g_F_ID As String = Nothing
    Private g_D_ID As String = Nothing
    Private g_R_ID As String = Nothing
    Private g_FI_ID As String = Nothing

    'Field Definitions for Object_Ctgy Table
    Private g_ObjectCategoryCode_ID As String = Nothing
    Private g_ObjectCategory_F_ID As String = Nothing

    'Field Definitions for ObjectCtgy_CD Table
    Private g_ObjectCategoryCode As String = Nothing
    Private g_ObjectCategoryDesc As String = Nothing

    'Field Definitions for Field Table
    Private g_Prompt As String = Nothing

    'SR 6538 - Coded Values - Field Definition for the ObjectCodedValues Table
    Private g_CodedValue As String = Nothing

    Public Property O_ID As String
        Get
            Dim correctReturn As String = g_O_ID
            Return correctReturn
        End Get
        Set(value As String)
            g_O_ID = value
        End Set
    End Property
    Public Property ID As String
        Get
            Dim correctReturn As String = g_ID
            Return correctReturn
        End Get
        Set(value As String)
            g_ID = value
        End Set
    End Property
    Public Property Identifier As String
        Get
            Dim correctReturn As String = g_Identifier
            Return correctReturn
        End Get
        Set(value As String)
            g_Identifier = value
        End Set
    End Property
    Public Property Description As String
        Get
            Dim correctReturn As String = g_Description
            Return correctReturn
        End Get
        Set(value As String)
            g_Description = value
        End Set
    End Property
    Public Property Narrative As String
        Get
            Dim correctReturn As String = g_Narrative
            Return correctReturn
        End Get
        Set(value As String)
            g_Narrative = value
        End Set
    End Property
    Public Property ObjectTypeCode As String
        Get
            Dim correctReturn As String = g_ObjectTypeCode
            Return correctReturn
        End Get
        Set(value As String)
            g_ObjectTypeCode = value
        End Set
    End Property
    Public Property ObjectStatusCode As String
        Get
            Dim correctReturn As String = g_ObjectStatusCode
            Return correctReturn
        End Get
        Set(value As String)
            g_ObjectStatusCode = value
        End Set
    End Property
    Public Property ImportTypeCode As String
        Get
            Dim correctReturn As String = g_ImportTypeCode
            Return correctReturn
        End Get
        Set(value As String)
            g_ImportTypeCode = value
        End Set
    End Property
    Public Property ImportMethodCode As String
        Get
            Dim correctReturn As String = g_ImportMethodCode
            Return correctReturn
        End Get
        Set(value As String)
            g_ImportMethodCode = value
        End Set
    End Property
    Public Property CompressionCode As String
        Get
            Dim correctReturn As String = g_CompressionCode
            Return correctReturn
        End Get
        Set(value As String)
            g_CompressionCode = value
        End Set
    End Property
    Public Property ObjectFormatCode As String
        Get
            Dim correctReturn As String = g_ObjectFormatCode
            Return correctReturn
        End Get
        Set(value As String)
            g_ObjectFormatCode = value
        End Set
    End Property
    ''' <summary>
    ''' Setting this property parses the text with CLng. A fractional value is rounded to a whole
    ''' number, and text that is not numeric raises an InvalidCastException.
    ''' </summary>
    Public Property DisplayRotation As String
        Get
            Dim correctReturn As String = CStr(g_DisplayRotation)
            Return correctReturn
        End Get
        Set(value As String)
            g_DisplayRotation = CLng(value)
        End Set
    End Property
    Public Property Latitude As String
        Get
            Dim correctReturn As String = CStr(g_Latitude)
            Return correctReturn
        End Get
        Set(value As String)
            ' The field receives the string itself, so CStr in the getter hands back that text as
            ' it was set.
            g_Latitude = value
        End Set
    End Property
    Public Property Longitude As String
        Get
            Dim correctReturn As String = CStr(g_Longitude)
            Return correctReturn
        End Get
        Set(value As String)
            g_Longitude = value
        End Set
    End Property
    Public Property CreationUserName As String
        Get
            Dim correctReturn As String = g_CreationUserName
            Return correctReturn
        End Get
        Set(value As String)
            g_CreationUserName = value
        End Set
    End Property
    Public Property CreationDateTime As String
        Get
            Dim correctReturn As String = g_CreationDateTime
            Return correctReturn
        End Get
        Set(value As String)
            g_CreationDateTime = value
        End Set
    End Property
    Public Property LastModifyUserName As String
        Get
            Dim correctReturn As String = g_LastModifyUserName
            Return correctReturn
        End Get
        Set(value As String)
            g_LastModifyUserName = value
        End Set
    End Property
    Public Property LastModifyDateTime As String
        Get
            Dim correctReturn As String = g_LastModifyDateTime
            Return correctReturn
        End Get
        Set(value As String)
            g_LastModifyDateTime = value
        End Set
    End Property
    Public Property F_ID As String
        Get
            Dim correctReturn As String = g_F_ID
            Return correctReturn
        End Get
        Set(value As String)
            g_F_ID = value
        End Set
    End Property
    Public Property D_ID As String
        Get
            Dim correctReturn As String = g_D_ID
            Return correctReturn
        End Get
        Set(value As String)
            g_D_ID = value
        End Set
    End Property
    Public Property R_ID As String
        Get
            Dim correctReturn As String = g_R_ID
            Return correctReturn
        End Get
        Set(value As String)
            g_R_ID = value
        End Set
    End Property
    Public Property FI_ID As String
        Get
            Dim correctReturn As String = g_FI_ID
            Return correctReturn
        End Get
        Set(value As String)
            g_FI_ID = value
        End Set
    End Property
    Public Property ObjectCategoryCode_ID As String
        Get
            Dim correctReturn As String = g_ObjectCategoryCode_ID
            Return correctReturn
        End Get
        Set(value As String)
            g_ObjectCategoryCode_ID = value
        End Set
    End Property
    Public Property ObjectCategory_F_ID As String
        Get
            Dim correctReturn As String = g_ObjectCategory_F_ID
            Return correctReturn
        End Get
        Set(value As String)
            g_ObjectCategory_F_ID = value
        End Set
    End Property
    Public Property ObjectCategoryCode As String
        Get
            Dim correctReturn As String = g_ObjectCategoryCode
            Return correctReturn
        End Get
        Set(value As String)
            g_ObjectCategoryCode = value
        End Set
    End Property
    Public Property ObjectCategoryDesc As String
        Get
            Dim correctReturn As String = g_ObjectCategoryDesc
            Return correctReturn
        End Get
        Set(value As String)
            g_ObjectCategoryDesc = value
        End Set
    End Property
    Public Property Prompt As String
        Get
            Dim correctReturn As String = g_Prompt
            Return correctReturn
        End Get
        Set(value As String)
            g_Prompt = value
        End Set
    End Property

    'Coded Values - SR 6538
    Public Property CodedValue As String
        Get
            Dim correctReturn As String = g_CodedValue
            Return correctReturn
        End Get
        Set(value As String)
            g_CodedValue = value
        End Set
    End Property

End Class

''' <summary>
''' Settings for a collection of objects: identifiers and text, a row and column count, search
''' options and the last D_ID recorded.
''' </summary>
Public Class clsObjColl
    Private g_OC_ID As String = Nothing
    Private g_Identifier As String = Nothing
    Private g_Description As String = Nothing
    Private g_Narrative As String = Nothing
    ''' <summary>
    ''' Rows and Columns default to 2 and 3, so a new instance reports those values until they are
    ''' set.
    ''' </summary>
    Private g_Rows As Integer = 2
    Private g_Columns As Integer = 3

    Private g_SM_ID As String = Nothing
    Private g_SearchModeDesc As String = Nothing
    ''' <summary>
    ''' Search defaults to 0, and its setter accepts any integer.
    ''' </summary>
    Private g_Search As Integer = 0
    Private g_ImageCategoryID As String = Nothing
    Private g_SearchType As String = Nothing
    '   added for version 3.2 (sr 2168)
    Private g_CustomSearchID As String = Nothing
    Private g_LastD_ID As String = Nothing

    Public Property OC_ID As String
        Get
            Dim correctReturn As String = g_OC_ID
            Return correctReturn
        End Get
        Set(value As String)
            g_OC_ID = value
        End Set
    End Property
    Public Property Identifier As String
        Get
            Dim correctReturn As String = g_Identifier
            Return correctReturn
        End Get
        Set(value As String)
            g_Identifier = value
        End Set
    End Property
    Public Property Description As String
        Get
            Dim correctReturn As String = g_Description
            Return correctReturn
        End Get
        Set(value As String)
            g_Description = value
        End Set
    End Property
    Public Property Narrative As String
        Get
            Dim correctReturn As String = g_Narrative
            Return correctReturn
        End Get
        Set(value As String)
            g_Narrative = value
        End Set
    End Property
    Public Property Rows As Integer
        Get
            Dim correctReturn As Integer = g_Rows
            Return correctReturn
        End Get
        Set(value As Integer)
            g_Rows = value
        End Set
    End Property
    Public Property Columns As Integer
        Get
            Dim correctReturn As Integer = g_Columns
            Return correctReturn
        End Get
        Set(value As Integer)
            g_Columns = value
        End Set
    End Property

    Public Property SM_ID As String
        Get
            Dim correctReturn As String = g_SM_ID
            Return correctReturn
        End Get
        Set(value As String)
            g_SM_ID = value
        End Set
    End Property
    Public Property SearchModeDesc As String
        Get
            Dim correctReturn As String = g_SearchModeDesc
            Return correctReturn
        End Get
        Set(value As String)
            g_SearchModeDesc = value
        End Set
    End Property
    Public Property Search As Integer
        Get
            Dim correctReturn As Integer = g_Search
            Return correctReturn
        End Get
        Set(value As Integer)
            g_Search = value
        End Set
    End Property
    Public Property ImageCategoryID As String
        Get
            Dim correctReturn As String = g_ImageCategoryID
            Return correctReturn
        End Get
        Set(value As String)
            g_ImageCategoryID = value
        End Set
    End Property
    Public Property SearchType As String
        Get
            Dim correctReturn As String = g_SearchType
            Return correctReturn
        End Get
        Set(value As String)
            g_SearchType = value
        End Set
    End Property
    Public Property CustomSearchID As String
        Get
            Dim correctReturn As String = g_CustomSearchID
            Return correctReturn
        End Get
        Set(value As String)
            g_CustomSearchID = value
        End Set
    End Property
    Public Property LastD_ID As String
        Get
            Dim correctReturn As String = g_LastD_ID
            Return correctReturn
        End Get
        Set(value As String)
            g_LastD_ID = value
        End Set
    End Property
End Class

''' <summary>
''' 1-based growable list of clsLinkedImages that follows the same pattern as clsResultList, with
''' lookup by O_ID and shifting deletion but no Clear or reordering.
''' </summary>
Public Class clsLinkedImagesList
    Private m_LinkedImages() As clsLinkedImages
    Private m_Count As Integer
    Private m_ArraySize As Integer
    Private m_ArrayIncrement As Integer = 5

    ''' <summary>
    ''' Grows by five slots when the count reaches the capacity, then stores the item after the last
    ''' one.
    ''' </summary>
    Public Sub Add(ByRef LinkedImages As clsLinkedImages)
        If m_Count = m_ArraySize Then
            m_ArraySize = m_ArraySize + m_ArrayIncrement
            ReDim Preserve Me.m_LinkedImages(m_ArraySize)
        End If
        m_LinkedImages(m_Count + 1) = LinkedImages
        m_Count = m_Count + 1
    End Sub
    ''' <summary>
    ''' Nothing for indices outside 1 to Count.
    ''' </summary>
    Public Function Item(ByVal Index As Integer) As clsLinkedImages
        If Index < 1 Then
            Item = Nothing
        ElseIf Index > m_Count Then
            Item = Nothing
        Else
            Item = m_LinkedImages(Index)
        End If
    End Function
    ''' <summary>
    ''' Returns the first item whose O_ID matches, or Nothing when none does or the list is empty.
    ''' </summary>
    Public Function ItemByO_ID(ByVal O_ID As String) As clsLinkedImages
        Dim Idx As Integer
        Dim tImage As clsLinkedImages

        For Idx = 1 To m_Count
            tImage = m_LinkedImages(Idx)
            If tImage.O_ID = O_ID Then
                ItemByO_ID = tImage
                Exit Function
            End If
        Next
        ItemByO_ID = Nothing
    End Function

    ''' <summary>
    ''' Removes by shifting later items down one slot; out-of-range indices are ignored.
    ''' </summary>
    Public Sub Delete(ByVal Index As Integer)
        Dim Idx As Integer

        If Index < 1 Then Exit Sub
        If Index > m_Count Then Exit Sub

        'offset from delete point
        If Index = m_Count Then
            m_Count = m_Count - 1
            Exit Sub
        End If
        For Idx = Index To m_Count - 1
            m_LinkedImages(Idx) = m_LinkedImages(Idx + 1)
        Next Idx
        m_Count = m_Count - 1
    End Sub
    Public ReadOnly Property Count() As Integer
        Get
            Count = m_Count
        End Get
    End Property

    ''' <summary>
    ''' Starts with indices 0 to 5 allocated; slot 0 is left unused.
    ''' </summary>
    Public Sub New()
        m_ArrayIncrement = 5
        m_ArraySize = 5
        ReDim m_LinkedImages(m_ArraySize)
        m_Count = 0
    End Sub
End Class
