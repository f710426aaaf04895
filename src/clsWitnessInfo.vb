''' <summary>
''' Carries the state of one witness viewing or search run: who started it and where, the search
''' kind and procedure, match and universe counts, paging position, grid size and the current image
''' set. Each property reads or writes one private field; only Rows and Columns convert, exposing
''' Integer fields as String. Paging starts on page 1 with LastPage at 0 and the counts at 0 until a
''' caller fills them.
''' </summary>
Public Class clsWitnessInfo
    ''' <summary>
    ''' String fields start as Nothing, so readers must expect Nothing until the matching property
    ''' has been assigned.
    ''' </summary>
    Private g_WitnessType As String = Nothing
    Private g_SearchType As String = Nothing
    Private g_Matches As Integer = 0
    Private g_Universe As Integer = 0
    ''' <summary>
    ''' Both page counters begin at 1, while g_LastPage begins at 0 until a caller sets it.
    ''' </summary>
    Private g_CurrentPage As Integer = 1
    Private g_CurrentSearchPage As Integer = 1
    ''' <summary>
    ''' Typed Object, so any value can be stored here and callers must cast it back to the type they
    ''' expect on read.
    ''' </summary>
    Private g_SearchObject As Object = Nothing
    Private g_W_ID As String = Nothing
    ''' <summary>
    ''' Start and end times are kept as text; nothing here parses them or checks their format or
    ''' order.
    ''' </summary>
    Private g_DT_Started As String = Nothing
    Private g_DT_Ended As String = Nothing
    Private g_UserName As String = Nothing
    Private g_Workstation As String = Nothing
    Private g_WitnessName As String = Nothing
    Private g_Rows As Integer = 0
    Private g_Columns As Integer = 0
    Private g_LastPage As Integer = 0
    Private g_ImageCategoryC_ID As String = Nothing
    Private g_OC_ID As String = Nothing
    Private g_TableDef As clsImageTableDef = Nothing
    ''' <summary>
    ''' Collection is a reference type, so this field shares the caller's instance: items added
    ''' elsewhere appear here too, and its items are indexed from 1.
    ''' </summary>
    Private g_ImageCollection As Collection = Nothing
    Private g_SearchProc As String = Nothing
    Private g_CustomSearchID As String = Nothing
    ''' <summary>
    ''' Both indexes start at 0 and are never range-checked here against any list.
    ''' </summary>
    Private g_CSO_IDIndex As Integer = 0
    Private g_CSImageCategoryIndex As Integer = 0
    Private g_PageType As String = Nothing

    Public Property WitnessType() As String
        Get
            WitnessType = g_WitnessType
        End Get
        Set(ByVal Value As String)
            g_WitnessType = Value
        End Set
    End Property

    Public Property SearchType() As String
        Get
            SearchType = g_SearchType
        End Get
        Set(ByVal Value As String)
            g_SearchType = Value
        End Set
    End Property

    Public Property Matches() As Integer
        Get
            Matches = g_Matches
        End Get
        Set(ByVal Value As Integer)
            g_Matches = Value
        End Set
    End Property

    Public Property Universe() As Integer
        Get
            Universe = g_Universe
        End Get
        Set(ByVal Value As Integer)
            g_Universe = Value
        End Set
    End Property


    Public Property CurrentPage() As Integer
        Get
            CurrentPage = g_CurrentPage
        End Get
        Set(ByVal Value As Integer)
            g_CurrentPage = Value
        End Set
    End Property

    Public Property CurrentSearchPage() As Integer
        Get
            CurrentSearchPage = g_CurrentSearchPage
        End Get
        Set(ByVal Value As Integer)
            g_CurrentSearchPage = Value
        End Set
    End Property


    Public Property SearchObject() As Object
        Get
            SearchObject = g_SearchObject
        End Get
        Set(ByVal Value As Object)
            g_SearchObject = Value
        End Set
    End Property

    Public Property W_ID() As String
        Get
            W_ID = g_W_ID
        End Get
        Set(ByVal Value As String)
            g_W_ID = Value
        End Set
    End Property

    ''' <summary>
    ''' StartDate and EndDate read and write g_DT_Started and g_DT_Ended, whose names differ from
    ''' the properties.
    ''' </summary>
    Public Property StartDate() As String
        Get
            StartDate = g_DT_Started
        End Get
        Set(ByVal Value As String)
            g_DT_Started = Value
        End Set
    End Property

    Public Property EndDate() As String
        Get
            EndDate = g_DT_Ended
        End Get
        Set(ByVal Value As String)
            g_DT_Ended = Value
        End Set
    End Property

    Public Property Username() As String
        Get
            Username = g_UserName
        End Get
        Set(ByVal Value As String)
            g_UserName = Value
        End Set
    End Property

    Public Property Workstation() As String
        Get
            Workstation = g_Workstation
        End Get
        Set(ByVal Value As String)
            g_Workstation = Value
        End Set
    End Property

    Public Property WitnessName() As String
        Get
            WitnessName = g_WitnessName
        End Get
        Set(ByVal Value As String)
            g_WitnessName = Value
        End Set
    End Property


    ''' <summary>
    ''' Exposed as String but stored as Integer: the getter formats with CStr and the setter parses
    ''' with CInt, so setting "3" stores 3 and reads back "3", "2.5" rounds to even and stores 2,
    ''' and text that is not numeric raises InvalidCastException.
    ''' </summary>
    Public Property Rows() As String
        Get
            Rows = CStr(g_Rows)
        End Get
        Set(ByVal Value As String)
            g_Rows = CInt(Value)
        End Set
    End Property

    ''' <summary>
    ''' Columns converts in the same way as Rows, with the same rounding and the same exception on
    ''' non-numeric text.
    ''' </summary>
    Public Property Columns() As String
        Get
            Columns = CStr(g_Columns)
        End Get
        Set(ByVal Value As String)
            g_Columns = CInt(Value)
        End Set
    End Property

    Public Property ImageCategoryC_ID() As String
        Get
            ImageCategoryC_ID = g_ImageCategoryC_ID
        End Get
        Set(ByVal Value As String)
            g_ImageCategoryC_ID = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike Rows and Columns, LastPage is a plain Integer with no conversion.
    ''' </summary>
    Public Property LastPage() As Integer
        Get
            LastPage = g_LastPage
        End Get
        Set(ByVal Value As Integer)
            g_LastPage = Value
        End Set
    End Property

    Public Property OC_ID() As String
        Get
            OC_ID = g_OC_ID
        End Get
        Set(ByVal Value As String)
            g_OC_ID = Value
        End Set
    End Property

    Public Property TableDef() As clsImageTableDef
        Get
            TableDef = g_TableDef
        End Get
        Set(ByVal Value As clsImageTableDef)
            g_TableDef = Value
        End Set
    End Property

    Public Property ImageCollection() As Collection
        Get
            ImageCollection = g_ImageCollection
        End Get
        Set(ByVal Value As Collection)
            g_ImageCollection = Value
        End Set
    End Property

    Public Property SearchProc() As String
        Get
            SearchProc = g_SearchProc
        End Get
        Set(ByVal Value As String)
            g_SearchProc = Value
        End Set
    End Property

    Public Property CustomSearchID() As String
        Get
            CustomSearchID = g_CustomSearchID
        End Get
        Set(ByVal Value As String)
            g_CustomSearchID = Value
        End Set
    End Property

    Public Property CSO_IDIndex() As Integer
        Get
            CSO_IDIndex = g_CSO_IDIndex
        End Get
        Set(ByVal Value As Integer)
            g_CSO_IDIndex = Value
        End Set
    End Property

    Public Property CSImageCategoryIndex() As Integer
        Get
            CSImageCategoryIndex = g_CSImageCategoryIndex
        End Get
        Set(ByVal Value As Integer)
            g_CSImageCategoryIndex = Value
        End Set
    End Property

    ''' <summary>
    ''' Free text with no check against a set of allowed values.
    ''' </summary>
    Public Property PageType() As String
        Get
            PageType = g_PageType
        End Get
        Set(ByVal Value As String)
            g_PageType = Value
        End Set
    End Property


End Class
