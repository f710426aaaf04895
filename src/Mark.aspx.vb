Public Class Mark
    Inherits clsBasePage

    Private m_Session As clsSession
    Private m_ResultList As clsResultList

    Private Sub GetSessionState()
        '----------------------------------------------------------------------------------------------
        '   PURPOSE:    This ensures that we have a session state to work with.
        '----------------------------------------------------------------------------------------------
        If Session("SessionState") Is Nothing Then
            m_Session = New clsSession
            Session("SessionState") = m_Session
        End If
        m_Session = CType(Session("SessionState"), clsSession)

    End Sub

    Private Sub GetResultList(ByVal SS_ID As String, ByVal Type As Integer)
        '----------------------------------------------------------------------------------------------
        '   PURPOSE:    This ensures that we have a valid result list object to work with.  It 
        '                   either creates a new one or reuses the one currently in the session state.
        '                   It also sets the combined flag to the passed value and checks if we can
        '                   can use the results in the session state.  If we can then it reuses them, 
        '                   if not then it creates a new result list.
        '----------------------------------------------------------------------------------------------
        Call GetSessionState()
        If StripBrackets(m_Session.SS_ID) <> StripBrackets(SS_ID) Then
            m_ResultList = New clsResultList
        Else
            m_Session.CombinedCurrentType = Type
            '   try to get the results from the session state
            m_ResultList = m_Session.GetCombinedResults(Type)
            If m_ResultList Is Nothing Then
                '   we need a new result list
                m_ResultList = New clsResultList
            End If
        End If

    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        '--------------------------------------------------------------------------------------------------------
        '   PURPOSE:    This is called when the page is loaded.  It gets the passed session and 
        '           record and multi page id, then updates the multi_page record and redisplays the session form.
        '--------------------------------------------------------------------------------------------------------
        If Session("Started") IsNot Nothing Then
        Else
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If

        Dim SS_ID As String
        Dim R_ID As String
        Dim D_ID As String
        Dim O_ID As String
        Dim Score As String
        Dim Type As String
        Dim db As PMFRDB.clsPMFRDB
        Dim lStatus As Integer
        Dim Address As String

        SS_ID = Request.QueryString("SS_ID")
        If Len(SS_ID) <= 0 Then
            Response.Redirect("Session.aspx", True)
            Exit Sub
        End If

        O_ID = Request.QueryString("O_ID")
        If Len(O_ID) <= 0 Then
            Response.Redirect("Session.aspx", True)
            Exit Sub
        End If

        Score = Request.QueryString("Score")
        If Len(Score) <= 0 Then
            Response.Redirect("Session.aspx", True)
            Exit Sub
        End If

        R_ID = Request.QueryString("R_ID")
        If Len(R_ID) <= 0 Then
            Response.Redirect("Session.aspx", True)
            Exit Sub
        End If

        D_ID = Request.QueryString("D_ID")
        If Len(D_ID) <= 0 Then
            Response.Redirect("Session.aspx", True)
            Exit Sub
        End If

        Type = Request.QueryString("Type")

        db = New PMFRDB.clsPMFRDB
        With db
            .DSN = CStr(Session("DSN"))
            .DBUserName = CStr(Session("DBUserName"))
            .DBPassword = CStr(Session("DBPassword"))
            .Site = CStr(Session("Site"))
            .UserName = CStr(Session("UserName"))
        End With
        If Type = "UnMark" Then
            lStatus = db.MarkedDelete(SS_ID, O_ID)
        Else
            lStatus = db.MarkedInsert(SS_ID, O_ID, Score, R_ID, D_ID, Address)
        End If

        Call GetSessionState()
        Call GetResultList(SS_ID, 5)
        m_ResultList.ReQueryNeeded = True

        Response.Redirect("Session.aspx", True)

    End Sub

End Class
