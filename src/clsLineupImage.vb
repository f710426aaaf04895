' Holds the data for one image in a lineup: its ID and category, its position and status, a
' candidate number, a selected flag, and the crop, rotation, brightness, contrast and mirror
' values applied to it. Further IDs record a manipulated copy, an inserted copy and WI_ID. Each
' member is a plain stored value that defaults to 0, False or Nothing, and no setter checks or
' converts anything.
Option Strict Off
Option Explicit On

Public Class clsLineupImage
	
	Private g_OCI_ID As String = Nothing
	Private g_O_ID As String = Nothing
	''' <summary>
	''' Position and Candidate start at 0, and nothing here checks them against the lineup's size.
	''' </summary>
	Private g_Position As Integer = 0
	Private g_ImageCategory As String = Nothing
	Private g_Status As String = Nothing
	Private g_Id As Integer = 0
	Private g_Candidate As Integer = 0
	''' <summary>
	''' If these edit values are passed to clsImageDisplay.ImageSource, all zeros, the defaults
	''' here, select the unedited image. Any positive crop, rotation or mirror value, or any
	''' non-zero brightness or contrast, selects an edited copy cached under its own file name.
	''' </summary>
	Private g_X As Integer = 0
	Private g_Y As Integer = 0
	Private g_Height As Integer = 0
	Private g_Width As Integer = 0
	Private g_Rotation As Integer = 0
	Private g_Contrast As Integer = 0
	Private g_Mirror As Integer = 0
	Private g_Brightness As Integer = 0
	''' <summary>
	''' False by default, so a new image starts unselected.
	''' </summary>
	Private g_Selected As Boolean = False
	''' <summary>
	''' ManipulatedO_ID and InsertedO_ID start as Nothing and are kept apart from O_ID; nothing here
	''' fills them from O_ID or the edit values.
	''' </summary>
	Private g_ManipulatedO_ID As String = Nothing
	Private g_InsertedO_ID As String = Nothing
	Private g_WI_ID As String = Nothing
	Private g_Location As String = Nothing
	
	Public Property Location() As String
		Get
			Location = g_Location
		End Get
		Set(ByVal Value As String)
			g_Location = Value
		End Set
	End Property
	
	Public Property OCI_ID() As String
		Get
			OCI_ID = g_OCI_ID
		End Get
		Set(ByVal Value As String)
			g_OCI_ID = Value
		End Set
	End Property
	
	Public Property O_ID() As String
		Get
			O_ID = g_O_ID
		End Get
		Set(ByVal Value As String)
			g_O_ID = Value
		End Set
	End Property
	
	Public Property Position() As Integer
		Get
			Position = g_Position
		End Get
		Set(ByVal Value As Integer)
			g_Position = Value
		End Set
	End Property
	
	Public Property ImageCategory() As String
		Get
			ImageCategory = g_ImageCategory
		End Get
		Set(ByVal Value As String)
			g_ImageCategory = Value
		End Set
	End Property
	
	Public Property Status() As String
		Get
			Status = g_Status
		End Get
		Set(ByVal Value As String)
			g_Status = Value
		End Set
	End Property
	
	Public Property Id() As Integer
		Get
			Id = g_Id
		End Get
		Set(ByVal Value As Integer)
			g_Id = Value
		End Set
	End Property
	
	Public Property Candidate() As Integer
		Get
			Candidate = g_Candidate
		End Get
		Set(ByVal Value As Integer)
			g_Candidate = Value
		End Set
	End Property
	
	Public Property X() As Integer
		Get
			X = g_X
		End Get
		Set(ByVal Value As Integer)
			g_X = Value
		End Set
	End Property
	
	Public Property Y() As Integer
		Get
			Y = g_Y
		End Get
		Set(ByVal Value As Integer)
			g_Y = Value
		End Set
	End Property
	
	Public Property Height() As Integer
		Get
			Height = g_Height
		End Get
		Set(ByVal Value As Integer)
			g_Height = Value
		End Set
	End Property
	
	Public Property Width() As Integer
		Get
			Width = g_Width
		End Get
		Set(ByVal Value As Integer)
			g_Width = Value
		End Set
	End Property
	
	Public Property Rotation() As Integer
		Get
			Rotation = g_Rotation
		End Get
		Set(ByVal Value As Integer)
			g_Rotation = Value
		End Set
	End Property
	
	Public Property Contrast() As Integer
		Get
			Contrast = g_Contrast
		End Get
		Set(ByVal Value As Integer)
			g_Contrast = Value
		End Set
	End Property
	
	Public Property Mirror() As Integer
		Get
			Mirror = g_Mirror
		End Get
		Set(ByVal Value As Integer)
			g_Mirror = Value
		End Set
	End Property
	
	Public Property Brightness() As Integer
		Get
			Brightness = g_Brightness
		End Get
		Set(ByVal Value As Integer)
			g_Brightness = Value
		End Set
	End Property
	
	Public Property Selected() As Boolean
		Get
			Selected = g_Selected
		End Get
		Set(ByVal Value As Boolean)
			g_Selected = Value
		End Set
	End Property
	
	Public Property ManipulatedO_ID() As String
		Get
			ManipulatedO_ID = g_ManipulatedO_ID
		End Get
		Set(ByVal Value As String)
			g_ManipulatedO_ID = Value
		End Set
	End Property
	
	Public Property InsertedO_ID() As String
		Get
			InsertedO_ID = g_InsertedO_ID
		End Get
		Set(ByVal Value As String)
			g_InsertedO_ID = Value
		End Set
	End Property
	
	Public Property WI_ID() As String
		Get
			WI_ID = g_WI_ID
		End Get
		Set(ByVal Value As String)
			g_WI_ID = Value
		End Set
	End Property
End Class
