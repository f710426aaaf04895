' Holds the state of one lineup panel. It records the search that filled it (type, procedure,
' custom search ID and a late-bound search object), the match and universe counts, paging,
' descriptive text, the grid layout with its image Collection, and three flags. It has no logic,
' and each property returns what was last set. Defaults are 0, Nothing or False, except
' SaveNeeded.
Option Strict Off
Option Explicit On

Public Class clsLineupPanelInfo
	
	Private g_SearchType As String = Nothing
	Private g_Matches As Integer = 0 ' # of matches for the query
	Private g_Universe As Integer = 0
	''' <summary>
	''' CurrentPage and LastPage are stored independently; nothing keeps the current page within the
	''' last page or above zero.
	''' </summary>
	Private g_CurrentPage As Integer = 0
	Private g_LastPage As Integer = 0
	''' <summary>
	''' Typed Object, so with Option Strict Off any member calls on it are resolved at run time.
	''' </summary>
	Private g_SearchObject As Object = Nothing
	
	Private g_OC_ID As String = Nothing
	Private g_Narrative As String = Nothing
	Private g_Identifier As String = Nothing
	Private g_Description As String = Nothing
	Private g_ImageCategoryC_ID As String = Nothing
	Private g_SearchProc As String = Nothing
	Private g_CustomSearchID As String = Nothing
	
	''' <summary>
	''' Both indexes start at 0, and nothing here bounds them against any list.
	''' </summary>
	Private g_CSO_IDIndex As Integer = 0
	Private g_CSImageCategoryIndex As Integer = 0
	
	''' <summary>
	''' clsImageTableDef has its own ImageCollection, and this class does not keep the two
	''' collections in step.
	''' </summary>
	Private g_TableDef As clsImageTableDef = Nothing
	Private g_ImageCollection As Collection = Nothing
	
	Private g_ReturnStatus As Boolean = False
	
	Private g_FullView As Boolean = False
	''' <summary>
	''' True by default, unlike the other flags, so a new panel counts as needing a save until a
	''' caller clears it.
	''' </summary>
	Private g_SaveNeeded As Boolean = True
	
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
	
	Public Property LastPage() As Integer
		Get
			LastPage = g_LastPage
		End Get
		Set(ByVal Value As Integer)
			g_LastPage = Value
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
	
	Public Property OC_ID() As String
		Get
			OC_ID = g_OC_ID
		End Get
		Set(ByVal Value As String)
			g_OC_ID = Value
		End Set
	End Property
	
	Public Property Narrative() As String
		Get
			Narrative = g_Narrative
		End Get
		Set(ByVal Value As String)
			g_Narrative = Value
		End Set
	End Property
	
	Public Property Identifier() As String
		Get
			Identifier = g_Identifier
		End Get
		Set(ByVal Value As String)
			g_Identifier = Value
		End Set
	End Property
	
	Public Property Description() As String
		Get
			Description = g_Description
		End Get
		Set(ByVal Value As String)
			g_Description = Value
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
	
	Public Property ReturnStatus() As Boolean
		Get
			ReturnStatus = g_ReturnStatus
		End Get
		Set(ByVal Value As Boolean)
			g_ReturnStatus = Value
		End Set
	End Property
	
	Public Property FullView() As Boolean
		Get
			FullView = g_FullView
		End Get
		Set(ByVal Value As Boolean)
			g_FullView = Value
		End Set
	End Property
	
	Public Property SaveNeeded() As Boolean
		Get
			SaveNeeded = g_SaveNeeded
		End Get
		Set(ByVal Value As Boolean)
			g_SaveNeeded = Value
		End Set
	End Property
End Class
