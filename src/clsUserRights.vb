''' <summary>
''' Holds one user's permission switches as independent Boolean properties, each a plain get and set
''' over its own private field. Every switch starts True, so a newly created instance permits every
''' feature until a caller turns individual flags off. No property reads or adjusts another, so
''' related switches, such as the several delete, lineup or capture rights, must each be set on
''' their own.
''' </summary>
Public Class clsUserRights

    ''' <summary>
    ''' Every field in this block defaults to True, so code that fills rights from stored settings
    ''' must assign False to each flag it wants off; any flag it skips stays True.
    ''' </summary>
    Private g_ObjectView As Boolean = True
    Private g_Lineup As Boolean = True
    Private g_ObjectExport As Boolean = True
    Private g_FacialRecognition As Boolean = True
    Private g_LoadFacialRecognitionImage As Boolean = True
    Private g_Print As Boolean = True
    Private g_Update As Boolean = True
    Private g_LineupViewAll As Boolean = True
    ''' <summary>
    ''' Capture, WebCapture and CaptureWebFull are separate fields, so granting or removing one
    ''' leaves the other two at whatever value they already hold.
    ''' </summary>
    Private g_Capture As Boolean = True
    Private g_WebCapture As Boolean = True
    Private g_ObjectDelete As Boolean = True
    Private g_DeleteCapture As Boolean = True
    Private g_DataCancelUpdate As Boolean = True
    Private g_DataCancelInsert As Boolean = True
    ''' <summary>
    ''' DataDelete, DataDeleteUpdate and DataDeleteCapture are stored apart, so clearing DataDelete
    ''' does not clear the other two; a caller that wants all of them off must set each one.
    ''' </summary>
    Private g_DataDelete As Boolean = True
    Private g_DataDeleteUpdate As Boolean = True
    Private g_DataDeleteCapture As Boolean = True
    Private g_IndexServerChoice As Boolean = True
    Private g_PasswordChange As Boolean = True
    ''' <summary>
    ''' LineupDelete is independent of Lineup and LineupViewAll; a user can have LineupDelete True
    ''' while Lineup is False if the caller sets them that way.
    ''' </summary>
    Private g_LineupDelete As Boolean = True
    Private g_ActivityView As Boolean = True
    Private g_RecordPrint As Boolean = True
    Private g_ExpungeCode As Boolean = True
    Private g_LogViewing As Boolean = True
    Private g_ImageModify As Boolean = True
    Private g_ExtDocAdd As Boolean = True
    Private g_ExtDocDelete As Boolean = True
    Private g_ManualLineup As Boolean = True
    Private g_WitnessEnhanced As Boolean = True
    Private g_WebInterface As Boolean = True
    Private g_LineupImageInsert As Boolean = True
    Private g_LineupImageInsertOne As Boolean = True
    Private g_CaptureWebFull As Boolean = True
    Private g_RetrieveWebFull As Boolean = True
    Private g_SearchReason As Boolean = True
    Private g_Email As Boolean = True
    Private g_WebMainInterface As Boolean = True
    ''' <summary>
    ''' Stored like any other flag; this class applies no override itself, and reading the property
    ''' returns only the last value assigned or the default True.
    ''' </summary>
    Private g_OverrideDataCheckRights As Boolean = True
    Private g_FaceCompare As Boolean = True
    Private g_PoseCorrection As Boolean = True
    Private g_VideoFrameUpload As Boolean = True
    Private g_WitnessAnnotation As Boolean = True

    ''' <summary>
    ''' The getter returns its value by assigning to the property name, the pattern each property
    ''' here follows; the setter accepts any Boolean and has no side effects on other fields.
    ''' </summary>
    Public Property VideoFrameUpload() As Boolean
        Get
            VideoFrameUpload = g_VideoFrameUpload
        End Get
        Set(ByVal Value As Boolean)
            g_VideoFrameUpload = Value
        End Set
    End Property
    ''' <summary>
    ''' FaceCompare and PoseCorrection are separate switches, so turning one off leaves the other as
    ''' it was.
    ''' </summary>
    Public Property FaceCompare() As Boolean
        Get
            FaceCompare = g_FaceCompare
        End Get
        Set(ByVal Value As Boolean)
            g_FaceCompare = Value
        End Set
    End Property

    Public Property PoseCorrection() As Boolean
        Get
            PoseCorrection = g_PoseCorrection
        End Get
        Set(ByVal Value As Boolean)
            g_PoseCorrection = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns only this field; callers that honour an override must read it themselves, because no
    ''' other property here consults it.
    ''' </summary>
    Public Property OverrideDataCheckRights() As Boolean
        Get
            OverrideDataCheckRights = g_OverrideDataCheckRights
        End Get
        Set(ByVal Value As Boolean)
            g_OverrideDataCheckRights = Value
        End Set
    End Property

    ''' <summary>
    ''' WebMainInterface and WebInterface are distinct fields, so each must be set on its own.
    ''' </summary>
    Public Property WebMainInterface() As Boolean
        Get
            WebMainInterface = g_WebMainInterface
        End Get
        Set(ByVal Value As Boolean)
            g_WebMainInterface = Value
        End Set
    End Property


    Public Property Email() As Boolean
        Get
            Email = g_Email
        End Get
        Set(ByVal Value As Boolean)
            g_Email = Value
        End Set
    End Property


    ''' <summary>
    ''' LineupImageInsert and LineupImageInsertOne do not depend on each other; setting one leaves
    ''' the other unchanged.
    ''' </summary>
    Public Property LineupImageInsert() As Boolean
        Get
            LineupImageInsert = g_LineupImageInsert
        End Get
        Set(ByVal Value As Boolean)
            g_LineupImageInsert = Value
        End Set
    End Property


    Public Property LineupImageInsertOne() As Boolean
        Get
            LineupImageInsertOne = g_LineupImageInsertOne
        End Get
        Set(ByVal Value As Boolean)
            g_LineupImageInsertOne = Value
        End Set
    End Property

    Public Property WebInterface() As Boolean
        Get
            WebInterface = g_WebInterface
        End Get
        Set(ByVal Value As Boolean)
            g_WebInterface = Value
        End Set
    End Property

    ''' <summary>
    ''' ObjectView, ObjectExport and ObjectDelete each have their own field, so a user can be
    ''' allowed to delete without being allowed to view unless the caller sets both.
    ''' </summary>
    Public Property ObjectView() As Boolean
        Get
            ObjectView = g_ObjectView
        End Get
        Set(ByVal Value As Boolean)
            g_ObjectView = Value
        End Set
    End Property

    Public Property Lineup() As Boolean
        Get
            Lineup = g_Lineup
        End Get
        Set(ByVal Value As Boolean)
            g_Lineup = Value
        End Set
    End Property

    Public Property ObjectExport() As Boolean
        Get
            ObjectExport = g_ObjectExport
        End Get
        Set(ByVal Value As Boolean)
            g_ObjectExport = Value
        End Set
    End Property

    ''' <summary>
    ''' FacialRecognition and LoadFacialRecognitionImage are independent; clearing the first does
    ''' not clear the second.
    ''' </summary>
    Public Property FacialRecognition() As Boolean
        Get
            FacialRecognition = g_FacialRecognition
        End Get
        Set(ByVal Value As Boolean)
            g_FacialRecognition = Value
        End Set
    End Property

    Public Property LoadFacialRecognitionImage() As Boolean
        Get
            LoadFacialRecognitionImage = g_LoadFacialRecognitionImage
        End Get
        Set(ByVal Value As Boolean)
            g_LoadFacialRecognitionImage = Value
        End Set
    End Property

    ''' <summary>
    ''' Inside the getter, assigning to Print sets this property's return value rather than calling
    ''' any printing routine.
    ''' </summary>
    Public Property Print() As Boolean
        Get
            Print = g_Print
        End Get
        Set(ByVal Value As Boolean)
            g_Print = Value
        End Set
    End Property

    ''' <summary>
    ''' As with Print, the assignment in the getter sets the return value of this property.
    ''' </summary>
    Public Property Update() As Boolean
        Get
            Update = g_Update
        End Get
        Set(ByVal Value As Boolean)
            g_Update = Value
        End Set
    End Property

    Public Property LineupViewAll() As Boolean
        Get
            LineupViewAll = g_LineupViewAll
        End Get
        Set(ByVal Value As Boolean)
            g_LineupViewAll = Value
        End Set
    End Property

    Public Property Capture() As Boolean
        Get
            Capture = g_Capture
        End Get
        Set(ByVal Value As Boolean)
            g_Capture = Value
        End Set
    End Property

    Public Property WebCapture() As Boolean
        Get
            WebCapture = g_WebCapture
        End Get
        Set(ByVal Value As Boolean)
            g_WebCapture = Value
        End Set
    End Property

    Public Property ObjectDelete() As Boolean
        Get
            ObjectDelete = g_ObjectDelete
        End Get
        Set(ByVal Value As Boolean)
            g_ObjectDelete = Value
        End Set
    End Property

    ''' <summary>
    ''' DeleteCapture is a different field from DataDeleteCapture, so the two can hold different
    ''' values.
    ''' </summary>
    Public Property DeleteCapture() As Boolean
        Get
            DeleteCapture = g_DeleteCapture
        End Get
        Set(ByVal Value As Boolean)
            g_DeleteCapture = Value
        End Set
    End Property

    Public Property DataDeleteUpdate() As Boolean
        Get
            DataDeleteUpdate = g_DataDeleteUpdate
        End Get
        Set(ByVal Value As Boolean)
            g_DataDeleteUpdate = Value
        End Set
    End Property

    Public Property DataDeleteCapture() As Boolean
        Get
            DataDeleteCapture = g_DataDeleteCapture
        End Get
        Set(ByVal Value As Boolean)
            g_DataDeleteCapture = Value
        End Set
    End Property

    ''' <summary>
    ''' DataCancelUpdate and DataCancelInsert are tracked separately, so cancelling edits and
    ''' cancelling new records can be granted apart.
    ''' </summary>
    Public Property DataCancelUpdate() As Boolean
        Get
            DataCancelUpdate = g_DataCancelUpdate
        End Get
        Set(ByVal Value As Boolean)
            g_DataCancelUpdate = Value
        End Set
    End Property

    Public Property DataCancelInsert() As Boolean
        Get
            DataCancelInsert = g_DataCancelInsert
        End Get
        Set(ByVal Value As Boolean)
            g_DataCancelInsert = Value
        End Set
    End Property

    Public Property DataDelete() As Boolean
        Get
            DataDelete = g_DataDelete
        End Get
        Set(ByVal Value As Boolean)
            g_DataDelete = Value
        End Set
    End Property

    Public Property IndexServerChoice() As Boolean
        Get
            IndexServerChoice = g_IndexServerChoice
        End Get
        Set(ByVal Value As Boolean)
            g_IndexServerChoice = Value
        End Set
    End Property

    Public Property PasswordChange() As Boolean
        Get
            PasswordChange = g_PasswordChange
        End Get
        Set(ByVal Value As Boolean)
            g_PasswordChange = Value
        End Set
    End Property

    Public Property LineupDelete() As Boolean
        Get
            LineupDelete = g_LineupDelete
        End Get
        Set(ByVal Value As Boolean)
            g_LineupDelete = Value
        End Set
    End Property

    Public Property ActivityView() As Boolean
        Get
            ActivityView = g_ActivityView
        End Get
        Set(ByVal Value As Boolean)
            g_ActivityView = Value
        End Set
    End Property

    ''' <summary>
    ''' RecordPrint is kept apart from Print, so each must be set on its own.
    ''' </summary>
    Public Property RecordPrint() As Boolean
        Get
            RecordPrint = g_RecordPrint
        End Get
        Set(ByVal Value As Boolean)
            g_RecordPrint = Value
        End Set
    End Property

    Public Property ExpungeCode() As Boolean
        Get
            ExpungeCode = g_ExpungeCode
        End Get
        Set(ByVal Value As Boolean)
            g_ExpungeCode = Value
        End Set
    End Property

    Public Property LogViewing() As Boolean
        Get
            LogViewing = g_LogViewing
        End Get
        Set(ByVal Value As Boolean)
            g_LogViewing = Value
        End Set
    End Property

    Public Property ImageModify() As Boolean
        Get
            ImageModify = g_ImageModify
        End Get
        Set(ByVal Value As Boolean)
            g_ImageModify = Value
        End Set
    End Property

    ''' <summary>
    ''' ExtDocAdd and ExtDocDelete are separate, so a user may add without deleting or the reverse.
    ''' </summary>
    Public Property ExtDocAdd() As Boolean
        Get
            ExtDocAdd = g_ExtDocAdd
        End Get
        Set(ByVal Value As Boolean)
            g_ExtDocAdd = Value
        End Set
    End Property

    Public Property ExtDocDelete() As Boolean
        Get
            ExtDocDelete = g_ExtDocDelete
        End Get
        Set(ByVal Value As Boolean)
            g_ExtDocDelete = Value
        End Set
    End Property

    Public Property ManualLineup() As Boolean
        Get
            ManualLineup = g_ManualLineup
        End Get
        Set(ByVal Value As Boolean)
            g_ManualLineup = Value
        End Set
    End Property

    Public Property WitnessEnhanced() As Boolean
        Get
            WitnessEnhanced = g_WitnessEnhanced
        End Get
        Set(ByVal Value As Boolean)
            g_WitnessEnhanced = Value
        End Set
    End Property

    ''' <summary>
    ''' CaptureWebFull and RetrieveWebFull each have their own field and default to True like every
    ''' other flag.
    ''' </summary>
    Public Property CaptureWebFull() As Boolean
        Get
            CaptureWebFull = g_CaptureWebFull
        End Get
        Set(ByVal Value As Boolean)
            g_CaptureWebFull = Value
        End Set
    End Property

    Public Property RetrieveWebFull() As Boolean
        Get
            RetrieveWebFull = g_RetrieveWebFull
        End Get
        Set(ByVal Value As Boolean)
            g_RetrieveWebFull = Value
        End Set
    End Property

    Public Property SearchReason() As Boolean
        Get
            SearchReason = g_SearchReason
        End Get
        Set(ByVal Value As Boolean)
            g_SearchReason = Value
        End Set
    End Property


    ''' <summary>
    ''' Last switch; like the rest, it stays True unless a caller sets it to False.
    ''' </summary>
    Public Property WitnessAnnotation() As Boolean
        Get
            WitnessAnnotation = g_WitnessAnnotation
        End Get
        Set(ByVal Value As Boolean)
            g_WitnessAnnotation = Value
        End Set
    End Property

End Class
