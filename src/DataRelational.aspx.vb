' Shows one level of a stack of database views kept in session under "DB_Display_Level". On first
' load it picks the level named by the D_ID query value, points the embedded frame at the tabbed
' display form for that D_ID and R_ID, and shows the database description fetched through the
' databases component. Closing pops the top level and redirects to the level beneath it. Errors
' are reported through SetErrorMessage and hide the frame.
Option Strict Off
Public Class DataRelational
  Inherits clsBasePage

  Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    On Error GoTo PageError

    If Session("Started") Is Nothing Then
      'redirect to Logon if new session (session variable is missing)
      Response.Redirect("FacialRecognition.aspx", True)
      Exit Sub
    End If

    lblError.Text = ""
    lblError.Visible = False
    If Not Page.IsPostBack Then
      Dim lngIndex As Integer
      Dim objDbInfo As clsDBLevel
			Dim colDBDisplayList As Collection

      'Get Database description
      objDbInfo = New clsDBLevel
			colDBDisplayList = New Collection
			If Not Session("DB_Display_Level") Is Nothing Then
				colDBDisplayList = Session("DB_Display_Level")
			Else
				SetErrorMessage("Unable to retrieve database information for session.", True, Nothing)
				frameForm.Visible = False
				Exit Sub
			End If

			Dim D_ID As String = Request.QueryString("D_ID")
			Dim R_ID As String = Request.QueryString("R_ID")

			' If D_ID is not a key in the collection, Item raises an error and the handler falls
			' back to the last, most recently added level; Resume clears that error before
			' handling returns to PageError.
			On Error GoTo UseLastLevel
			objDbInfo = colDBDisplayList.Item(D_ID)
			GoTo LevelFound

UseLastLevel:
			objDbInfo = colDBDisplayList.Item(colDBDisplayList.Count)
			Resume LevelFound

LevelFound:
			On Error GoTo PageError

			' The frame gets the raw query values, while the hidden field and the description
			' lookup use the chosen level's D_ID, so the two can differ after the fallback.
			frameForm.Attributes.Add("src", "./TabbedForm.aspx?Type=UniversalDisplay&D_ID=" & Server.UrlEncode(D_ID) & "&R_ID=" & Server.UrlEncode(R_ID))
			txttempD_ID.Value = objDbInfo.D_ID

			' Retrieve_DBInfo returns 0 on success and 1 after it has already set the error
			' message.
			lngIndex = Retrieve_DBInfo(objDbInfo.D_ID)
			If (lngIndex = 0) Then

			Else
				'Return form an error occurred
				Exit Sub
			End If
		End If
    Exit Sub
PageError:
    SetErrorMessage(Err.Description, True, Nothing)
    frameForm.Visible = False
    Exit Sub

  End Sub
  Private Function Retrieve_DBInfo(ByVal D_ID As String) As Integer
		On Error GoTo RetrieveDBInfoErr
		Dim lngSuccess, lngLBound, lngUBound, lngIndex, lngDescIndex As Long
		Dim vntFieldData As String()
		Dim vntFieldNames As String()
        Dim objDatabase As New PMDatabasesDB.clsPMDatabasesDB
		With objDatabase
			.DSN = Session("DSN")
			.DBUserName = Session("DBUserName")
            .DBPassword = Session("DBPassword")
            .Site = Session("Site")
			.UserName = Session("UserName")
		End With

		' lngUBound receives the number of matching records, and exactly one is required below.
		lngSuccess = objDatabase.Retrieve(D_ID, vntFieldNames, vntFieldData, lngUBound)
		If (lngSuccess <> 0) Then
			SetErrorMessage(objDatabase.LastError.ToString, True, Nothing)
			Return 1
		End If

		If (lngUBound < 1) Then
			SetErrorMessage("No database found for D_ID:  " & D_ID & ".", True, Nothing)
			Return 1
		End If

		If (lngUBound > 1) Then
			SetErrorMessage("More than one database found for D_ID:  " & D_ID & ".", True, Nothing)
			Return 1
		End If

		' If no field is named "Description", lngDescIndex stays 0 and the first field's value is
		' shown instead.
		For lngIndex = 0 To UBound(vntFieldNames)
			If (vntFieldNames(lngIndex) = "Description") Then
				lngDescIndex = lngIndex
				Exit For
			End If
		Next
		If (vntFieldData(lngDescIndex) = "") Then
			lblDBDesc.Visible = False
		Else
			lblDBDesc.Text = vntFieldData(lngDescIndex)
		End If
		Return 0

RetrieveDBInfoErr:
		' The runtime error becomes an exception, which Page_Load's PageError handler then
		' reports.
		Throw New Exception("Error retrieving database information:  " & Err.Number & " " & Err.Description)

  End Function

  Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
		Dim colDBDisplayList As Collection

		Dim objDbInfo As New clsDBLevel
		colDBDisplayList = New Collection
		If Not Session("DB_Display_Level") Is Nothing Then
			colDBDisplayList = Session("DB_Display_Level")
		Else
			SetErrorMessage("Unable to retrieve database information for session.", True, Nothing)
			frameForm.Visible = False
			Exit Sub
		End If

		' Collection indexes start at 1. With 3 levels, level 3 is removed, level 2 becomes
		' current and the redirect returns here. With 2 levels, only level 1 remains and the
		' redirect goes to DataImage.aspx. A single level is treated as an error.
		If colDBDisplayList.Count > 1 Then
			colDBDisplayList.Remove(colDBDisplayList.Count)
			objDbInfo = colDBDisplayList.Item(colDBDisplayList.Count)
			If colDBDisplayList.Count > 1 Then
				Response.Redirect("DataRelational.aspx?R_ID=" & StripBrackets(objDbInfo.R_ID) & "&D_ID=" & StripBrackets(objDbInfo.D_ID), True)
			Else
				Response.Redirect("DataImage.aspx?R_ID=" & StripBrackets(objDbInfo.R_ID) & "&D_ID=" & StripBrackets(objDbInfo.D_ID), True)
			End If
		Else
			SetErrorMessage("Database Search Level status incorrect.", True, Nothing)
			Exit Sub
		End If
	End Sub

End Class
