' Holds the state of an image list: R_ID and D_ID, connection details, a Collection of images, and
' a count and an index over it. It has no logic, so each property returns what was last set.
Option Strict Off
Option Explicit On

Public Class clsImageState
	
	Private m_R_ID As String
	Private m_D_ID As String
	
	Private m_DSN As String
	Private m_Site As String
	Private m_UserName As String
	
	''' <summary>
	''' The count and index are stored apart from m_Images. Nothing here derives the count from the
	''' collection or keeps the index in range, so callers must update them together.
	''' </summary>
	Private m_ImageCount As Integer
	Private m_ImageIndex As Integer
	Private m_Images As Collection
    
    Public Property D_ID() As String
        Get
            D_ID = m_D_ID
        End Get
        Set(ByVal Value As String)
            m_D_ID = Value
        End Set
    End Property

	Public Property R_ID() As String
		Get
            R_ID = m_R_ID
		End Get
		Set(ByVal Value As String)
			m_R_ID = Value
        End Set
	End Property

	Public Property DSN() As String
		Get
            DSN = m_DSN
		End Get
		Set(ByVal Value As String)
			m_DSN = Value
        End Set
	End Property

	Public Property Site() As String
		Get
            Site = m_Site
		End Get
		Set(ByVal Value As String)
			m_Site = Value
        End Set
	End Property

	Public Property UserName() As String
		Get
            UserName = m_UserName
		End Get
		Set(ByVal Value As String)
			m_UserName = Value
        End Set
	End Property

	Public Property ImageCount() As Integer
		Get
            ImageCount = m_ImageCount
		End Get
		Set(ByVal Value As Integer)
			m_ImageCount = Value
        End Set
	End Property

	Public Property ImageIndex() As Integer
		Get
            ImageIndex = m_ImageIndex
		End Get
		Set(ByVal Value As Integer)
			m_ImageIndex = Value
        End Set
	End Property

	Public Property Images() As Collection
		Get
            Images = m_Images
		End Get
		Set(ByVal Value As Collection)
			m_Images = Value
        End Set
	End Property
End Class
