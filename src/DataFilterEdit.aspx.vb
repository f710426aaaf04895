Option Strict Off
Option Explicit On 

Public Class DataFilterEdit
    Inherits clsBasePage

    Private m_LastError As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Put user code to initialize the page here
        Dim SS_ID As String
        Dim DF_ID As String
        Dim lErrorNumber As Integer
        If Session("Started") Is Nothing Then
            Response.Redirect("FacialRecognition.aspx", True)
            Return 'prevents further execution of this page even though it has been redirected
        End If

        SS_ID = CStr(Request.QueryString("SS_ID"))
        If Len(SS_ID) <= 0 Then
            ReturnToCaller()
            Return
        End If

        DF_ID = CStr(Request.QueryString("DF_ID"))
        If Len(DF_ID) <= 0 Then
            ReturnToCaller()
            Return
        End If

        lErrorNumber = FillSearch(DF_ID)
        If lErrorNumber <> 0 Then
            SetErrorMessage(m_LastError)
            Return
        End If

        'all went well so just redirect to the DataFilters page
        Response.Redirect("DataFilter.aspx")
    End Sub

    Private Function FillSearch(ByRef DF_ID As String) As Integer
        Dim sDbase As String
        Dim lErrorNumber As Integer = 1
        Dim lcnt As Integer
        Dim oDB As New PMFRDB.clsPMFRDB
        Dim lSearchID As Integer


        'Fill the search variables with the values from the data filter db
        With oDB
            .DSN = CStr(Session("DSN"))
            .DBUserName = CStr(Session("DBUserName"))
            .DBPassword = CStr(Session("DBPassword"))
            .Site = CStr(Session("Site"))
            .UserName = CStr(Session("UserName"))
        End With

        lcnt = oDB.DataFilterFillSearch(DF_ID, lSearchID, sDbase)
        If lcnt <> 0 Then
            m_LastError = oDB.LastError
        ElseIf lSearchID = 0 Then
            m_LastError = "No search criteria was found for this data filter."
        Else
            Session("SearchDF_ID") = DF_ID
            Session("SearchID") = lSearchID
            Session("SearchD_ID") = sDbase
            lErrorNumber = 0
        End If
        Return lErrorNumber

    End Function

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Response.Write("<script>window.top.close();</script>")
    End Sub

    Private Sub ReturnToCaller()
        'Search was not performed so return to the calling page
        Response.Redirect("Session.aspx", True)
    End Sub
End Class
