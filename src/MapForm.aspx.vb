''' <summary>
''' Displays an address from session state on a map by setting hidden zoom and label fields, and
''' lets the user map a typed address or return to the calling page. On the first request, Page_Load
''' copies ReturnPage, R_ID and D_ID from the query string into hidden fields. ReturnToCaller later
''' rebuilds the return URL from those fields, after IsLocalPage has screened the page name.
''' Requests without a Started session value are redirected to FacialRecognition.aspx.
''' </summary>
Public Class MapForm
    Inherits clsBasePage

    '---------------------------------------------------------------
    '   MODULE NOTES:
    '           Pass Address from Search Page to a Map for Display
    '---------------------------------------------------------------
    Private m_LastError As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        '-------------------------------------------------------------------------------------------------------------------------------------------
        '   PURPOSE: This is called when the web form is loaded.  It retrieves the Address passed from the search page, fills in the txtAddress 
        '          and calls DisplayAddress to map that address.
        '-------------------------------------------------------------------------------------------------------------------------------------------
        On Error GoTo ERROR_HANDLER

        ' Passing True to Response.Redirect ends the response, so nothing below runs for a request
        ' that lacks the Started session value.
        If Session("Started") IsNot Nothing Then
        Else
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If

        Dim Address As String
        Dim ReturnPage As String
        Dim R_ID As String
        Dim D_ID As String

        lblError.Text = ""
        lblError.Visible = False

        ' The query-string values are copied into hidden fields only on the first request, and
        ' later postbacks read them back from those fields.
        If Page.IsPostBack = False Then

            '   retrieve passed arguments
            ReturnPage = Request.QueryString("ReturnPage")
            txtReturnPage.Value = ReturnPage

            R_ID = ""
            R_ID = Request.QueryString("R_ID")
            txtR_ID.Value = R_ID

            D_ID = ""
            D_ID = Request.QueryString("D_ID")
            txtD_ID.Value = D_ID

            ' The address comes from session state, not the query string. A missing value gives
            ' Nothing, which DisplayAddress treats as empty.
            Address = CType(Me.Session("Address"), String)
            '   display address
            txtAddress.Text = Address
            DisplayAddress(Address)
        End If

        Exit Sub
ERROR_HANDLER:
        Throw New Exception("MapForm.aspx Page_Load error:  " & Err.Number & " : " & Err.Description)
    End Sub

    ''' <summary>
    ''' The address is handed to the map at a fixed zoom of 15. Len returns 0 for both Nothing and
    ''' "", so either one shows the error message instead.
    ''' </summary>
    Private Sub DisplayAddress(ByRef Address As String)
        If Len(Address) > 0 Then
            MapZoom.Value = "15"
            MapLabel.Value = Address
        Else
            SetErrorMessage("No address is defined.", False)
        End If

    End Sub

    Private Sub btnFind_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFind.Click
        '   dispaly address found
        DisplayAddress(txtAddress.Text)
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        '   close map display
        ReturnToCaller()
    End Sub

    Private Sub ReturnToCaller()
        If Not IsLocalPage(txtReturnPage.Value) Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If
        ' For example, ReturnPage Search, R_ID 12 and D_ID 3 redirect to
        ' Search.aspx?R_ID=12&D_ID=3.
        Response.Redirect(txtReturnPage.Value & ".aspx?R_ID=" & txtR_ID.Value & "&D_ID=" & txtD_ID.Value, True)
    End Sub

    Private Function IsLocalPage(ByVal Page As String) As Boolean
        If String.IsNullOrEmpty(Page) Then
            Return True
        End If
        For Each c As Char In Page
            If Char.IsControl(c) Then
                Return False
            End If
        Next
        If Page.Contains(":") OrElse Page.Contains("\") Then
            Return False
        End If
        If Page.TrimStart().StartsWith("//") Then
            Return False
        End If
        Return True
    End Function

End Class
