Option Strict On
Option Explicit On

Imports PMFRDB.clsPMFRDB

Public Class MoveToTop
    Inherits clsBasePage

    Private m_LastError As String

    Private m_Session As clsSession

    ''' <summary>
    ''' m_Session is always read back from Session("SessionState"), and a new clsSession is created
    ''' and stored first when none exists.
    ''' </summary>
    Private Sub GetSessionState()
        '**************************************************************************
        ' Name:
        '   GetSessionState
        '
        ' Action:
        '   Retrieves private session object variables
        '
        ' Dependencies:
        '	None
        '**************************************************************************

        '**************************************
        'Check for a session object,
        'if it is not there then
        'create it
        '**************************************
        If Session("SessionState") Is Nothing Then
            m_Session = New clsSession
            Session("SessionState") = m_Session
        End If

        '**************************************
        'Assign "m_Session" object to be form the
        'session copy of socketstate
        '**************************************
        m_Session = CType(Session("SessionState"), clsSession)



    End Sub

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '**************************************************************************
        ' Name:
        '   Page_Load
        '
        ' Action:
        '   Set controls when the page is loaded
        '
        ' Dependencies:
        '	None
        '**************************************************************************

        Dim ret As Integer
        Dim FP_ID As String

        '**************************************
        ' Check that we're calling this asp
        ' from an active Facialrecognition
        ' session
        '**************************************
        If Session("Started") Is Nothing Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If

        'Do the rest
        FP_ID = Request.QueryString.Item("FP_ID")
        ' A missing FP_ID gives Nothing, and Len(Nothing) is 0, so that case redirects too.
        If Len(FP_ID) <= 0 Then
            'No FP_ID, just redirect back to session
            Response.Redirect("Session.aspx")
            Exit Sub
        End If

        ret = MoveProbeToTop(FP_ID)

        ' On failure the page stays and shows the error instead of returning to Session.aspx.
        If ret <> 0 Then
            SetErrorMessage(m_LastError, True)
            Exit Sub
        End If

        Response.Redirect("Session.aspx")

    End Sub

    ''' <summary>
    ''' Returns 0 on success or 1 with m_LastError set.
    ''' </summary>
    Private Function MoveProbeToTop(ByRef FP_ID As String) As Integer

        '**************************************************************************
        ' Name:
        '   MoveProbeToTop
        '
        ' Action:
        '   MoveProbeToTop
        '
        ' Inputs:
        '   FP_ID
        '
        ' Returns:
        '   m_LastError
        '
        ' Dependencies:
        '	PMFRDB
        '**************************************************************************
        Dim ret As Integer
        Dim FRSearchDB As PMFRDB.clsPMFRDB

        On Error GoTo ErrorHandler

        MoveProbeToTop = 0

        GetSessionState()

        ' The probe list takes the ID in braces, while the search below takes it bare, so "ABC"
        ' becomes "{ABC}". The list is reordered before the search runs, so a failed search leaves
        ' it reordered.
        m_Session.Probes.MoveProbeToTop("{" & FP_ID & "}")

        '**************************************
        'Set the top record
        '**************************************
        FRSearchDB = New PMFRDB.clsPMFRDB
        ' Connection and user details come from session state, and a missing entry is passed as
        ' Nothing.
        With FRSearchDB
            .DSN = CType(Session("DSN"), String)
            .DBUserName = CType(Session("DBUserName"), String)
            .DBPassword = CType(Session("DBPassword"), String)
            .Site = CType(Session("Site"), String)
            .UserName = CType(Session("UserName"), String)
        End With

        ret = FRSearchDB.SearchTopFP_ID(FP_ID)

        If ret <> 0 Then
            m_LastError = FRSearchDB.LastError
            MoveProbeToTop = 1
            Exit Function
        End If

        Exit Function
ErrorHandler:
        m_LastError = "MoveProbeToTop failed. " & Err.Description
        MoveProbeToTop = 1
    End Function

End Class
