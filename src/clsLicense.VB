Option Strict Off
Option Explicit On

Imports System.Web
Imports System.Configuration
Imports PMSessionDB

Public Class clsLicense
	Private m_LastError As String
	Private m_DSN As String
	Private m_DBUserName As String
	Private m_DBPassword As String
	
	Private m_Inited As Boolean = False
	
	Private m_ServerIP As String
	Private m_ServerName As String
	Private m_ServerPath As String
    
    Public ReadOnly Property LastError() As String
        Get
            LastError = m_LastError
        End Get
    End Property

	Public Property DSN() As String
		Get
			DSN = m_DSN
		End Get
		Set(ByVal Value As String)
			m_DSN = Value
		End Set
	End Property


	Public Property DBUserName() As String
		Get
			DBUserName = m_DBUserName
		End Get
		Set(ByVal Value As String)
			m_DBUserName = Value
		End Set
	End Property


	Public Property DBPassword() As String
		Get
			DBPassword = m_DBPassword
		End Get
		Set(ByVal Value As String)
			m_DBPassword = Value
		End Set
	End Property
	
	Public Function CheckLicense(ByRef App As String) As Integer
		
		Dim l_Value As String
		Dim l_Limit As Integer
		
		Dim lrc As Integer
		
		Dim l_SessionRS As clsPMSessionDB
		
		Dim l_Sessions() As String
		Dim l_Connections() As String
		Dim l_UserNames() As String
		Dim l_IPs() As String
		Dim l_Count As Integer
		
		CheckLicense = 1
		
		lrc = Initialize
		If lrc <> 0 Then Exit Function
		
		l_Value = System.Configuration.ConfigurationManager.AppSettings.Item("LicenseFR")
		'Retrieve License information
		If Not IsNumeric(l_Value) Then
			'Parameters not found.  Don't enforce.
			CheckLicense = 0
			Exit Function
		End If
		
		l_Limit = CInt(l_Value)
		If l_Limit <= 0 Then
			'Don't enforce license
			CheckLicense = 0
			Exit Function
		End If

        l_SessionRS = New clsPMSessionDB
        With l_SessionRS
            .DBPassword = m_DBPassword
            .DBUserName = m_DBUserName
            .DSN = m_DSN

            .ServerIP = m_ServerIP
            .ServerName = m_ServerName
            .ServerPath = m_ServerPath
        End With

        'If we are already logged in we won't do any further processing.
        lrc = l_SessionRS.RetrieveById(HttpContext.Current.Session.SessionID, App, l_Sessions, l_Connections, l_Count)
        If lrc <> 0 Then
            m_LastError = l_SessionRS.LastError
            Exit Function
        ElseIf l_Count > 0 Then
            'This is a returning connection.  Don't enforce.
            CheckLicense = 0
            Exit Function
        End If

        'License needs to be checked
        lrc = l_SessionRS.Retrieve(App, l_UserNames, l_IPs, l_Count)
        If lrc <> 0 Then
            m_LastError = l_SessionRS.LastError
            Exit Function
        End If

        If l_Count >= l_Limit Then
            m_LastError = App & " license has been exceeded.  Please try again later."
            Exit Function
        End If

        'Everything has succeeded so far.
        CheckLicense = 0
	End Function
	
	Public Function AddConnection(ByRef App As String, ByRef U_ID As String) As Integer
        'Adds a connection Session entry to the database for the current user's session, application and user_id combination.
		
		Dim l_SessionRS As clsPMSessionDB
        Dim c As HttpContext

		Dim lrc As Integer
		Dim l_SessionId As String
        Dim l_IP As String
        Dim l_Host As String
		
		AddConnection = 1

		lrc = Initialize
		If lrc <> 0 Then Exit Function
		
        l_SessionRS = New clsPMSessionDB
        With l_SessionRS
            .DBPassword = m_DBPassword
            .DBUserName = m_DBUserName
            .DSN = m_DSN

            .ServerIP = m_ServerIP
            .ServerName = m_ServerName
            .ServerPath = m_ServerPath
        End With

        c = HttpContext.Current
        l_SessionId = c.Session.SessionID

        l_IP = c.Request.ServerVariables("REMOTE_ADDR")
        l_Host = c.Request.ServerVariables("REMOTE_HOST")

        lrc = l_SessionRS.Insert(l_SessionId, App, U_ID, l_IP, l_Host)
        If lrc <> 0 Then
            m_LastError = l_SessionRS.LastError
        Else
            AddConnection = 0
        End If
	End Function
	
	Public Function RemoveConnection(ByRef App As String) As Integer
		'Removes the connection Session entry from the database for the current user's session, application and user_id combination.
		
		Dim l_SessionRS As clsPMSessionDB
        Dim c As HttpContext

		Dim lrc As Integer
		Dim l_SessionId As String
		
		RemoveConnection = 1

		lrc = Initialize
		If lrc <> 0 Then Exit Function
		
        l_SessionRS = New clsPMSessionDB
        With l_SessionRS
            .DBPassword = m_DBPassword
            .DBUserName = m_DBUserName
            .DSN = m_DSN

            .ServerIP = m_ServerIP
            .ServerName = m_ServerName
            .ServerPath = m_ServerPath
        End With

        c = HttpContext.Current
        l_SessionId = c.Session.SessionID

		lrc = l_SessionRS.Delete(l_SessionId, App)

		If lrc <> 0 Then
			m_LastError = l_SessionRS.LastError
		Else
			RemoveConnection = 0
		End If
	End Function
	
	Public Function RemoveConnectionAll(ByVal SessionId As String) As Integer
		'Removes all connection Session entries from the database for all applications for the current user's session.
		
		Dim l_SessionRS As PMSessionDB.clsPMSessionDB
		
		Dim lrc As Integer
		
		RemoveConnectionAll = 1
		
		lrc = Initialize
		If lrc <> 0 Then Exit Function
		
        l_SessionRS = New clsPMSessionDB
        With l_SessionRS
            .DBPassword = m_DBPassword
            .DBUserName = m_DBUserName
            .DSN = m_DSN

            .ServerIP = m_ServerIP
            .ServerName = m_ServerName
            .ServerPath = m_ServerPath
        End With
		
        lrc = l_SessionRS.DeleteAll(SessionId)
		If lrc <> 0 Then
			m_LastError = l_SessionRS.LastError
		Else
			RemoveConnectionAll = 0
		End If
		
	End Function
	
	Public Function RetrieveConnectionInfo(ByRef App As String, ByRef Count As Integer, ByRef UserNames() As String, ByRef IPs() As String, ByRef DT() As String) As Integer
		
		Dim l_SessionRS As clsPMSessionDB
		
		Dim lrc As Integer
		Dim l_Columns() As String
		Dim l_Data() As String
		Dim l_Count As Integer
		Dim l_Index As Integer
		Dim i As Integer
		
		Dim l_UserIndex As Integer
		Dim l_IPIndex As Integer
		Dim l_DTIndex As Integer
		
		RetrieveConnectionInfo = 1
		
		lrc = Initialize
		If lrc <> 0 Then Exit Function
		
		l_SessionRS = New clsPMSessionDB
		With l_SessionRS
        .DBPassword = m_DBPassword
        .DBUserName = m_DBUserName
        .DSN = m_DSN

            .ServerIP = m_ServerIP
            .ServerName = m_ServerName
            .ServerPath = m_ServerPath
		End With
		
        lrc = l_SessionRS.Retrieve(App, l_Columns, l_Data, l_Count)
		If lrc <> 0 Then
			m_LastError = l_SessionRS.LastError
			Exit Function
		End If
		
		Count = l_Count
		ReDim UserNames(Count)
		ReDim IPs(Count)
		ReDim DT(Count)
		
		If Count <= 0 Then
			RetrieveConnectionInfo = 0
			Exit Function
		End If
		
		l_UserIndex = -1
		l_IPIndex = -1
		l_DTIndex = -1
		
		For i = 0 To UBound(l_Columns) Step 1
			If l_Columns(i) = "UserName" Then
				l_UserIndex = i
			ElseIf l_Columns(i) = "IP" Then 
				l_IPIndex = i
			ElseIf l_Columns(i) = "DT_Created" Then 
				l_DTIndex = i
			End If
		Next i
		
		If l_UserIndex = -1 Then
			m_LastError = "UserName Column not found in result set."
			Exit Function
		End If
		
		If l_IPIndex = -1 Then
			m_LastError = "IP Column not found in result set."
			Exit Function
		End If
		
		If l_DTIndex = -1 Then
			m_LastError = "DT_Created Column not found in result set."
			Exit Function
		End If
		
		ReDim UserNames(Count)
		ReDim IPs(Count)
		ReDim DT(Count)
		
		l_Index = 0
		l_Count = UBound(l_Columns)
		For i = 0 To Count - 1 Step 1
			UserNames(i) = l_Data(l_Index + l_UserIndex)
			IPs(i) = l_Data(l_Index + l_IPIndex)
			DT(i) = l_Data(l_Index + l_DTIndex)
			l_Index = l_Index + l_Count
		Next i
		
		RetrieveConnectionInfo = 0
		
	End Function

	Private Function Initialize() As Integer
        'If this is our first connection we want to reformat our database.
        'We should also do a general ClearOld here.

        Dim c As HttpContext
        Dim lrc As Integer

        Dim l_SessionRS As PMSessionDB.clsPMSessionDB

        Initialize = 1
        If m_Inited Then
            Initialize = 0
            Exit Function
        End If

        c = System.Web.HttpContext.Current
        If c Is Nothing Then
            m_LastError = "Unable to read context."
            Initialize = 1
            Exit Function
        End If
        m_ServerIP = c.Request.ServerVariables("LOCAL_ADDR")
        m_ServerName = c.Request.ServerVariables("SERVER_NAME")
        m_ServerPath = c.Server.MapPath("")

        l_SessionRS = New clsPMSessionDB
        With l_SessionRS
            .DBPassword = m_DBPassword
            .DBUserName = m_DBUserName
            .DSN = m_DSN

            .ServerIP = m_ServerIP
            .ServerName = m_ServerName
            .ServerPath = m_ServerPath
        End With

        c.Application.Lock()
        lrc = l_SessionRS.CleanByApp("FR")
        If lrc <> 0 Then
            c.Application.UnLock()
            m_LastError = l_SessionRS.LastError
            Exit Function
        End If
        c.Application.UnLock()
        m_Inited = True
        Initialize = 0
    End Function

End Class
