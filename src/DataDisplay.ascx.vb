Imports System
Imports System.Web.UI

''' <summary>
''' Hosts a frame, data1, that is sized from the client screen size kept in session and pointed at
''' TabbedForm.aspx with the record and connection values set through the properties below.
''' </summary>
Public Class DataDisplay
    Inherits System.Web.UI.UserControl

    Private m_R_ID As String
    Private m_D_ID As String
    Private m_DSN As String
    Private m_Site As String
    Private m_UserName As String
    Private m_ScreenType As String

    Public Property ScreenType() As String
        Get
            Return m_ScreenType
        End Get
        Set(ByVal Value As String)
            m_ScreenType = Value
        End Set
    End Property

    Public Property R_ID() As String
        Get
            Return m_R_ID
        End Get
        Set(ByVal Value As String)
            m_R_ID = Value
        End Set
    End Property

    Public Property D_ID() As String
        Get
            Return m_D_ID
        End Get
        Set(ByVal Value As String)
            m_D_ID = Value
        End Set
    End Property

    Public Property DSN() As String
        Get
            Return m_DSN
        End Get
        Set(ByVal Value As String)
            m_DSN = Value
        End Set
    End Property

    Public Property PMSite() As String
        Get
            Return m_Site
        End Get
        Set(ByVal Value As String)
            m_Site = Value
        End Set
    End Property

    Public Property UserName() As String
        Get
            Return m_UserName
        End Get
        Set(ByVal Value As String)
            m_UserName = Value
        End Set
    End Property

    ''' <summary>
    ''' All properties should be set before this is called, because their values are read here to
    ''' build the frame URL.
    ''' </summary>
    Public Sub Display()
        Dim myWidth As Integer
        Dim myHeight As Integer
        Dim myScreenWidth As Integer
        Dim myScreenHeight As Integer

        ' Without screen values in session, sizing assumes a 1024x768 screen.
        If Not Session("ScreenHeight") Is Nothing Then
            myScreenHeight = CLng(Session("ScreenHeight"))
        Else
            myScreenHeight = 768
        End If

        If Not Session("ScreenWidth") Is Nothing Then
            myScreenWidth = CLng(Session("ScreenWidth"))
        Else
            myScreenWidth = 1024
        End If


        ' With the 1024 default this is CInt(542.72) = 543, which the next check caps to 400 wide
        ' and 580 high.
        myWidth = CInt(myScreenWidth * 0.53)

        'before the widescreen concept
        If myWidth > 400 And myScreenWidth > 800 Then
            myWidth = 400
            myHeight = 580
        End If

        'with the wide screen concept
        If myScreenWidth > 1100 Then
            myWidth = CInt(myScreenWidth * 0.45)

            'before the wide screen
            If myScreenHeight < 580 Then
                myHeight = 551
            Else
                'with the wide screen
                myHeight = CInt(myScreenHeight * 0.95)
            End If

        End If

        ' The full display type gets a fixed width of 840 and no height attribute.
        If m_ScreenType = "UniversalFullDisplay" Then
            data1.Attributes.Item("Width") = "840"
        Else
            data1.Attributes.Item("Width") = CStr(myWidth)
            data1.Attributes.Item("Height") = CStr(myHeight)
        End If

        ' The top ids repeat this record's ids, and both parent ids are sent with empty values.
        data1.Attributes.Add("src", "TabbedForm.aspx?R_ID=" & Server.UrlEncode(m_R_ID) & "&D_ID=" & Server.UrlEncode(m_D_ID) & "&Top_D_ID=" & Server.UrlEncode(m_D_ID) & "&Top_R_ID=" & Server.UrlEncode(m_R_ID) & _
        "&Parent_D_ID=" & "&Parent_R_ID=" & "&DSN=" & Server.UrlEncode(m_DSN) & "&Site=" & Server.UrlEncode(m_Site) & "&UserName=" & Server.UrlEncode(m_UserName) & "&Type=" & Server.UrlEncode(m_ScreenType))
    End Sub

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

End Class
