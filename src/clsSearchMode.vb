''' <summary>
''' Holds one search mode's settings as 47 fields: four strings (SM_ID, ModeDesc, LineupBGColor,
''' SearchProc) and 43 integer flags, most named for a Review or Lineup action. Each field has
''' exactly one read/write property that stores or returns it with no range check, so the class
''' never derives one setting from another. The defaults given where the fields are declared are
''' therefore what a caller gets from any property it has not set.
''' </summary>
Public Class clsSearchMode
    ''' <summary>
    ''' A new object is used as-is until setters run. The 12 Review flags, 18 of the Lineup flags,
    ''' WitnessRow, WitnessCol and SaveSearch start at 1. LineupRandomDrag, LineupSize, LineupRows,
    ''' LineupCols, LineupRequireFull, LineupRandomizeFinal, LineupSaveAs, Disabled, AllowOneUpdate
    ''' and AllowOnlyOneCandidate start at 0. SM_ID, ModeDesc, LineupBGColor and SearchProc start as
    ''' Nothing.
    ''' </summary>
    Private g_SM_ID As String = Nothing, g_ModeDesc As String = Nothing, g_ReviewDrag As Integer = 1, g_ReviewDataImg As Integer = 1, g_ReviewData As Integer = 1, g_ReviewZoom As Integer = 1, g_ReviewOther As Integer = 1, g_ReviewLinked As Integer = 1, g_ReviewSimilar As Integer = 1, g_ReviewInsertRandom As Integer = 1, g_ReviewInsertPosition As Integer = 1, g_ReviewInsertCandRandom As Integer = 1, g_ReviewInsertCandSimilar As Integer = 1, g_ReviewPrint As Integer = 1, g_LineupDrag As Integer = 1, g_LineupDataImg As Integer = 1, g_LineupData As Integer = 1, g_LineupZoom As Integer = 1, g_LineupOther As Integer = 1, g_LineupLinked As Integer = 1, g_LineupSimilar As Integer = 1, g_LineupCrop As Integer = 1, g_LineupRemove As Integer = 1, g_LineupMark As Integer = 1, g_LineupPrint As Integer = 1, g_LineupAllowDups As Integer = 1, g_LineupRandomDrag As Integer = 0, g_LineupUpdate As Integer = 1, g_LineupSize As Integer = 0, g_LineupRows As Integer = 0, g_LineupCols As Integer = 0, g_LineupRequireFull As Integer = 0, g_LineupRandomizeFinal As Integer = 0, g_LineupBGColor As String = Nothing, g_LineupIdentifier As Integer = 1, g_LineupDescription As Integer = 1, g_LineupDelete As Integer = 1, g_LineupNarrative As Integer = 1, g_LineupSave As Integer = 1, g_LineupSaveAs As Integer = 0, g_Disabled As Integer = 0, g_WitnessRow As Integer = 1, g_WitnessCol As Integer = 1, g_SearchProc As String = Nothing, g_SaveSearch As Integer = 1, g_AllowOneUpdate As Integer = 0, g_AllowOnlyOneCandidate As Integer = 0

    ''' <summary>
    ''' Starts at 0, unlike most flags here; the setter stores any integer unchecked, so values
    ''' other than 0 and 1 pass through unchanged.
    ''' </summary>
    Public Property AllowOnlyOneCandidate() As Integer
        Get
            AllowOnlyOneCandidate = g_AllowOnlyOneCandidate
        End Get
        Set(ByVal value As Integer)
            g_AllowOnlyOneCandidate = value
        End Set
    End Property

    ''' <summary>
    ''' Also starts at 0, and stays 0 in a new mode until the setter is called.
    ''' </summary>
    Public Property AllowOneUpdate() As Integer
        Get
            AllowOneUpdate = g_AllowOneUpdate
        End Get
        Set(ByVal value As Integer)
            g_AllowOneUpdate = value
        End Set
    End Property


    ''' <summary>
    ''' Starts at 1 while LineupRows and LineupCols start at 0; nothing ties WitnessRow to
    ''' LineupRows, so a row beyond the lineup's row count is stored as given.
    ''' </summary>
    Public Property WitnessRow() As Integer
        Get
            WitnessRow = g_WitnessRow
        End Get
        Set(ByVal value As Integer)
            g_WitnessRow = value
        End Set
    End Property

    ''' <summary>
    ''' Starts at 1 and, like WitnessRow, is not checked against LineupCols.
    ''' </summary>
    Public Property WitnessCol() As Integer
        Get
            WitnessCol = g_WitnessCol
        End Get
        Set(ByVal value As Integer)
            g_WitnessCol = value
        End Set
    End Property

    ''' <summary>
    ''' Starts at 1, one of the few flags outside the Review and Lineup groups that does.
    ''' </summary>
    Public Property SaveSearch() As Integer
        Get
            SaveSearch = g_SaveSearch
        End Get
        Set(ByVal value As Integer)
            g_SaveSearch = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing on a new object, so String instance methods called on it throw a
    ''' NullReferenceException until a value is set.
    ''' </summary>
    Public Property SearchProc() As String
        Get
            SearchProc = g_SearchProc
        End Get
        Set(ByVal value As String)
            g_SearchProc = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing on a new object; no property derives it from the other settings.
    ''' </summary>
    Public Property SM_ID() As String
        Get
            SM_ID = g_SM_ID
        End Get
        Set(ByVal value As String)
            g_SM_ID = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing on a new object, like SM_ID.
    ''' </summary>
    Public Property ModeDesc() As String
        Get
            ModeDesc = g_ModeDesc
        End Get
        Set(ByVal value As String)
            g_ModeDesc = value
        End Set
    End Property

    ''' <summary>
    ''' First of the 12 Review flags. Eight of them share a suffix with a Lineup flag (Drag,
    ''' DataImg, Data, Zoom, Other, Linked, Similar, Print), but the two sets are stored separately,
    ''' so changing one never changes its partner.
    ''' </summary>
    Public Property ReviewDrag() As Integer
        Get
            ReviewDrag = g_ReviewDrag
        End Get
        Set(ByVal value As Integer)
            g_ReviewDrag = value
        End Set
    End Property

    Public Property ReviewDataImg() As Integer
        Get
            ReviewDataImg = g_ReviewDataImg
        End Get
        Set(ByVal value As Integer)
            g_ReviewDataImg = value
        End Set
    End Property

    Public Property ReviewData() As Integer
        Get
            ReviewData = g_ReviewData
        End Get
        Set(ByVal value As Integer)
            g_ReviewData = value
        End Set
    End Property

    Public Property ReviewZoom() As Integer
        Get
            ReviewZoom = g_ReviewZoom
        End Get
        Set(ByVal value As Integer)
            g_ReviewZoom = value
        End Set
    End Property

    Public Property ReviewOther() As Integer
        Get
            ReviewOther = g_ReviewOther
        End Get
        Set(ByVal value As Integer)
            g_ReviewOther = value
        End Set
    End Property

    Public Property ReviewLinked() As Integer
        Get
            ReviewLinked = g_ReviewLinked
        End Get
        Set(ByVal value As Integer)
            g_ReviewLinked = value
        End Set
    End Property
    ''' <summary>
    ''' The four ReviewInsert flags have no Lineup counterpart, and all start at 1.
    ''' </summary>
    Public Property ReviewInsertRandom() As Integer
        Get
            ReviewInsertRandom = g_ReviewInsertRandom
        End Get
        Set(ByVal value As Integer)
            g_ReviewInsertRandom = value
        End Set
    End Property
    Public Property ReviewInsertPosition() As Integer
        Get
            ReviewInsertPosition = g_ReviewInsertPosition
        End Get
        Set(ByVal value As Integer)
            g_ReviewInsertPosition = value
        End Set
    End Property
    Public Property ReviewInsertCandRandom() As Integer
        Get
            ReviewInsertCandRandom = g_ReviewInsertCandRandom
        End Get
        Set(ByVal value As Integer)
            g_ReviewInsertCandRandom = value
        End Set
    End Property
    Public Property ReviewInsertCandSimilar() As Integer
        Get
            ReviewInsertCandSimilar = g_ReviewInsertCandSimilar
        End Get
        Set(ByVal value As Integer)
            g_ReviewInsertCandSimilar = value
        End Set
    End Property

    Public Property ReviewSimilar() As Integer
        Get
            ReviewSimilar = g_ReviewSimilar
        End Get
        Set(ByVal value As Integer)
            g_ReviewSimilar = value
        End Set
    End Property


    Public Property ReviewPrint() As Integer
        Get
            ReviewPrint = g_ReviewPrint
        End Get
        Set(ByVal value As Integer)
            g_ReviewPrint = value
        End Set
    End Property

    ''' <summary>
    ''' Independent of ReviewDrag: setting ReviewDrag to 0 leaves this at its own value, 1 by
    ''' default.
    ''' </summary>
    Public Property LineupDrag() As Integer
        Get
            LineupDrag = g_LineupDrag
        End Get
        Set(ByVal value As Integer)
            g_LineupDrag = value
        End Set
    End Property

    Public Property LineupDataImg() As Integer
        Get
            LineupDataImg = g_LineupDataImg
        End Get
        Set(ByVal value As Integer)
            g_LineupDataImg = value
        End Set
    End Property

    Public Property LineupData() As Integer
        Get
            LineupData = g_LineupData
        End Get
        Set(ByVal value As Integer)
            g_LineupData = value
        End Set
    End Property

    Public Property LineupZoom() As Integer
        Get
            LineupZoom = g_LineupZoom
        End Get
        Set(ByVal value As Integer)
            g_LineupZoom = value
        End Set
    End Property

    Public Property LineupOther() As Integer
        Get
            LineupOther = g_LineupOther
        End Get
        Set(ByVal value As Integer)
            g_LineupOther = value
        End Set
    End Property

    Public Property LineupLinked() As Integer
        Get
            LineupLinked = g_LineupLinked
        End Get
        Set(ByVal value As Integer)
            g_LineupLinked = value
        End Set
    End Property

    ''' <summary>
    ''' LineupCrop, LineupRemove and LineupMark have no Review counterpart, and each starts at 1.
    ''' </summary>
    Public Property LineupCrop() As Integer
        Get
            LineupCrop = g_LineupCrop
        End Get
        Set(ByVal value As Integer)
            g_LineupCrop = value
        End Set
    End Property

    Public Property LineupRemove() As Integer
        Get
            LineupRemove = g_LineupRemove
        End Get
        Set(ByVal value As Integer)
            g_LineupRemove = value
        End Set
    End Property

    Public Property LineupMark() As Integer
        Get
            LineupMark = g_LineupMark
        End Get
        Set(ByVal value As Integer)
            g_LineupMark = value
        End Set
    End Property

    Public Property LineupSimilar() As Integer
        Get
            LineupSimilar = g_LineupSimilar
        End Get
        Set(ByVal value As Integer)
            g_LineupSimilar = value
        End Set
    End Property

    Public Property LineupPrint() As Integer
        Get
            LineupPrint = g_LineupPrint
        End Get
        Set(ByVal value As Integer)
            g_LineupPrint = value
        End Set
    End Property

    ''' <summary>
    ''' Starts at 1 and is only stored; nothing in this class inspects it.
    ''' </summary>
    Public Property LineupAllowDups() As Integer
        Get
            LineupAllowDups = g_LineupAllowDups
        End Get
        Set(ByVal value As Integer)
            g_LineupAllowDups = value
        End Set
    End Property

    ''' <summary>
    ''' Starts at 0 while LineupDrag starts at 1; the two are separate fields with no link between
    ''' them.
    ''' </summary>
    Public Property LineupRandomDrag() As Integer
        Get
            LineupRandomDrag = g_LineupRandomDrag
        End Get
        Set(ByVal value As Integer)
            g_LineupRandomDrag = value
        End Set
    End Property

    Public Property LineupUpdate() As Integer
        Get
            LineupUpdate = g_LineupUpdate
        End Get
        Set(ByVal value As Integer)
            g_LineupUpdate = value
        End Set
    End Property

    ''' <summary>
    ''' LineupSize, LineupRows and LineupCols all start at 0 and are not derived from one another.
    ''' Setting rows to 2 and cols to 3 leaves LineupSize at its previous value, not 6.
    ''' </summary>
    Public Property LineupSize() As Integer
        Get
            LineupSize = g_LineupSize
        End Get
        Set(ByVal value As Integer)
            g_LineupSize = value
        End Set
    End Property

    Public Property LineupRows() As Integer
        Get
            LineupRows = g_LineupRows
        End Get
        Set(ByVal value As Integer)
            g_LineupRows = value
        End Set
    End Property

    Public Property LineupCols() As Integer
        Get
            LineupCols = g_LineupCols
        End Get
        Set(ByVal value As Integer)
            g_LineupCols = value
        End Set
    End Property

    ''' <summary>
    ''' Starts at 0, so a new mode reports 0 here until set.
    ''' </summary>
    Public Property LineupRequireFull() As Integer
        Get
            LineupRequireFull = g_LineupRequireFull
        End Get
        Set(ByVal value As Integer)
            g_LineupRequireFull = value
        End Set
    End Property

    ''' <summary>
    ''' Starts at 0, like LineupRequireFull.
    ''' </summary>
    Public Property LineupRandomizeFinal() As Integer
        Get
            LineupRandomizeFinal = g_LineupRandomizeFinal
        End Get
        Set(ByVal value As Integer)
            g_LineupRandomizeFinal = value
        End Set
    End Property

    ''' <summary>
    ''' Kept as a String rather than a color type, so whatever text the caller sets comes back
    ''' unparsed; it is Nothing on a new object.
    ''' </summary>
    Public Property LineupBGColor() As String
        Get
            LineupBGColor = g_LineupBGColor
        End Get
        Set(ByVal value As String)
            g_LineupBGColor = value
        End Set
    End Property

    ''' <summary>
    ''' LineupIdentifier, LineupDescription, LineupDelete, LineupNarrative and LineupSave all start
    ''' at 1.
    ''' </summary>
    Public Property LineupIdentifier() As Integer
        Get
            LineupIdentifier = g_LineupIdentifier
        End Get
        Set(ByVal value As Integer)
            g_LineupIdentifier = value
        End Set
    End Property

    Public Property LineupDescription() As Integer
        Get
            LineupDescription = g_LineupDescription
        End Get
        Set(ByVal value As Integer)
            g_LineupDescription = value
        End Set
    End Property

    Public Property LineupDelete() As Integer
        Get
            LineupDelete = g_LineupDelete
        End Get
        Set(ByVal value As Integer)
            g_LineupDelete = value
        End Set
    End Property

    Public Property LineupNarrative() As Integer
        Get
            LineupNarrative = g_LineupNarrative
        End Get
        Set(ByVal value As Integer)
            g_LineupNarrative = value
        End Set
    End Property

    Public Property LineupSave() As Integer
        Get
            LineupSave = g_LineupSave
        End Get
        Set(ByVal value As Integer)
            g_LineupSave = value
        End Set
    End Property

    ''' <summary>
    ''' Starts at 0 while LineupSave starts at 1; setting one does not affect the other.
    ''' </summary>
    Public Property LineupSaveAs() As Integer
        Get
            LineupSaveAs = g_LineupSaveAs
        End Get
        Set(ByVal value As Integer)
            g_LineupSaveAs = value
        End Set
    End Property

    ''' <summary>
    ''' Starts at 0; no other property here consults it, so every other setting is still returned as
    ''' stored whatever this holds.
    ''' </summary>
    Public Property Disabled() As Integer
        Get
            Disabled = g_Disabled
        End Get
        Set(ByVal value As Integer)
            g_Disabled = value
        End Set
    End Property

End Class
