Imports System.Configuration

Public Class ProbeAdd
    Inherits clsBasePage

    Private m_Session As clsSession

    Private m_LastError As String

    Private Sub GetSessionState()
        If Session("SessionState") Is Nothing Then
            m_Session = New clsSession
            Session("SessionState") = m_Session
        End If
        m_Session = Session("SessionState")
    End Sub

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Session.Item("Started") Is Nothing Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If
        Dim SS_ID As String
        Dim RetVal As Integer
        Dim O_ID As String

        'get the O_ID
        O_ID = Request.QueryString("O_ID")
        If Len(O_ID) <= 0 Then
            Response.Redirect("Session.aspx", True)
            Exit Sub
        End If

        Dim R_ID As String
        R_ID = Request.QueryString("R_ID")
        If Len(R_ID) <= 0 Then
            Response.Redirect("Session.aspx", True)
            Exit Sub
        End If

        Dim D_ID As String
        D_ID = Request.QueryString("D_ID")
        If Len(D_ID) <= 0 Then
            Response.Redirect("Session.aspx", True)
            Exit Sub
        End If

        'get the session id
        SS_ID = Request.QueryString("SS_ID")
        If Len(SS_ID) <= 0 Then
            Response.Redirect("Session.aspx", True)
            Exit Sub
        End If

        'set up the database parameters
        Dim Settings As New PMFRDB.clsPMFRDB
        'set the db connection info
        With Settings
            .DSN = Session("DSN")
            .DBUserName = Session("DBUserName")
            .DBPassword = Session("DBPassword")
            'sets convenience methods for setting the username and site
            .Site = Session("Site")
            .UserName = Session("UserName")
        End With


        'perform the probe adds
        RetVal = AddProbe(SS_ID, O_ID)
        If RetVal <> 0 Then
            'show the failure instead of returning to the parent window
            lblError.Text = Server.HtmlEncode(m_LastError)
            Exit Sub
        End If

        '****************************************************
        'clear any searches
        ClearSearch()

        'save the session state info
        GetSessionState()

        'everything worked so go back to parent window
        Response.Redirect("SessionDisplay.aspx" & "?SS_ID=" & SS_ID, True)

    End Sub

    Private Sub ClearSearch()
        If Not Session.Item("SearchSessionState") Is Nothing Then
            'initialize the x and y coords
            Dim mStateSrchObj As clsSearchSession = Session.Item("SearchSessionState")

            If mStateSrchObj.SearchId > 0 Then
                'create the search object
                Dim SearchDB As New PMSearchDB.clsPMSearchDB
                'set the db connection info
                With SearchDB
                    .DSN = Session("DSN")
                    .DBUserName = Session("DBUserName")
                    .DBPassword = Session("DBPassword")
                    'sets convenience methods for setting the username and site
                    .Site = Session("Site")
                    .UserName = Session("UserName")
                End With

                Dim RetVal As Integer = SearchDB.Delete(mStateSrchObj.SearchId)
                mStateSrchObj.SearchId = 0
                'get rid of search object
                Session.Remove("SearchID")
            End If
        End If
    End Sub

    Private Function AddProbe(ByRef SS_ID As String, ByRef O_ID As String) As Integer
        Dim RetVal As Integer
        Dim ObjectBlob() As Byte
        Dim Image() As Object
        Dim I As Integer
        Dim Count As Integer
        Dim Templates() As String
        Dim Objects() As String
        Dim ImageTotalLength As Integer
        Dim FP_ID As String
        Dim FR_ID As String
        Dim NewO_ID As String
        Dim Search As String

        On Error GoTo PROC_ERR

        AddProbe = 0

        '***************************************************************************************************
        'first Create the Object
        Dim ObjectDB As New PMObjectDB.clsPMObjectDB
        'set the db connection info
        With ObjectDB
            .DSN = Session("DSN")
            .DBUserName = Session("DBUserName")
            .DBPassword = Session("DBPassword")
            'sets convenience methods for setting the username and site
            .Site = Session("Site")
            .UserName = Session("UserName")
        End With

        'we know there is an image in the database so lets get the Image
        RetVal = ObjectDB.Retrieve(O_ID, Templates, Objects, Image, Count)
        If RetVal <> 0 Then
            m_LastError = ObjectDB.LastError
            AddProbe = 1
            Exit Function
        End If

        'check count
        If Count <= 0 Then
            m_LastError = "The image was not found."
            AddProbe = 1
            Exit Function
        End If

        'get the dimensions of the image
        ImageTotalLength = UBound(Image(0)) + 1
        ReDim ObjectBlob(ImageTotalLength)

        ObjectBlob = Image(0)

        RetVal = ObjectDB.InsertLlNoSecurity(ObjectBlob, "Image", "Retrievable", "DigitalCamera", "File", "JPEG", "JFIF", 0, FR_ID, "", "", 0, 0, "", NewO_ID)
        If RetVal <> 0 Then
            m_LastError = ObjectDB.LastError
            AddProbe = 1
            Exit Function
        End If

        Dim ProbeDB As New PMFRDB.clsPMFRDB
        'set the db connection info
        With ProbeDB
            .DSN = Session("DSN")
            .DBUserName = Session("DBUserName")
            .DBPassword = Session("DBPassword")
            'sets convenience methods for setting the username and site
            .Site = Session("Site")
            .UserName = Session("UserName")
        End With

        RetVal = ProbeDB.ProbeAdd(SS_ID, NewO_ID, Search, FP_ID)
        If RetVal <> 0 Then
            m_LastError = ProbeDB.LastError
            AddProbe = 1
            Exit Function
        End If

        Exit Function
PROC_ERR:
        m_LastError = Err.Description
        AddProbe = 1
        Exit Function
    End Function

End Class
