' Translates the visible text of an ASP.NET page into a chosen language through the PMTranslate
' translator, whose TranslateByEnglish maps an English string to its translation. TranslatePage
' sets up one translator from the connection and user settings. It then hands each top-level
' control that has children to TranslateControls, which walks the control tree depth first and
' rewrites text according to each control's type. TranslateString applies the same translator to a
' single string. Each function returns 0 on success, or 1 with the message in the ByRef LastError,
' and the language value "English" skips translation entirely.
Option Explicit On

Module modTranslate

	''' <summary>
	''' Only top-level controls that have children are passed on, so a top-level control with no
	''' children is never translated itself; the page's content is reached through the recursion
	''' below.
	''' </summary>
	Function TranslatePage(ByVal DSN As String, ByVal DBUserName As String, ByVal DBPassword As String, ByVal Site As String, ByVal UserName As String, ByVal LanguageCode As String, ByRef Page As System.Web.UI.Page, ByRef LastError As String) As Integer

		'**************************************************************************
		' Name:
		'   TranslatePage
		'
		' Action:
		'   Translate the given page
		'
		' Inputs:
		'   DSN - Data source name
		'   DBUserName - Database login
		'	Page - The page to be translated
		'
		' Returns:
		'   LastError - Error message generated when function is unsuccessful
		'
		' Dependencies:
		'   PMTranslate DLL
		'**************************************************************************
		On Error GoTo ErrorHandler

		Const FUNCTION_NAME = "TranslatePage"

		Dim Translate As PMTranslate.clsPMTranslate

		Dim Ret As Integer

		Dim i As Integer

		TranslatePage = 0

		' Returns 0 with the page unchanged when the language is "English"; no translator is
		' created in that case.
		If LanguageCode = "English" Then Exit Function

		' The connection and user settings are copied onto one translator instance, which every
		' recursive call below then shares.
		Translate = New PMTranslate.clsPMTranslate
		Translate.DSN = DSN
		Translate.DBUserName = DBUserName
		Translate.DBPassword = DBPassword
		Translate.Site = Site
		Translate.UserName = UserName
		Translate.LanguageCode = LanguageCode

		For i = 0 To Page.Controls.Count - 1
			If Page.Controls(i).HasControls Then
				Ret = TranslateControls(Translate, Page.Controls(i), LanguageCode, LastError)

				' The first failing subtree stops the loop; LastError already holds the message
				' set by TranslateControls, and any later controls stay untranslated.
				If Ret <> 0 Then
					TranslatePage = 1
					Exit Function
				End If
			End If
		Next

		GoTo EventExit

' Reached for errors raised in this function itself, such as from the translator's property
' setters; the error number and description are put into LastError.
ErrorHandler:
        LastError = "Error translating page:  " & Err.Number & " " & Err.Description
        TranslatePage = 1

        GoTo EventExit
EventExit:

    End Function

    ''' <summary>
    ''' Children are translated before their parent: a control with children is recursed into first,
    ''' and then its own type is checked. HTMLForm is typed Object, so its Controls collection is
    ''' reached by late binding at run time.
    ''' </summary>
    Private Function TranslateControls(ByVal Translate As PMTranslate.clsPMTranslate, ByRef HTMLForm As Object, ByVal LanguageCode As String, ByRef LastError As String) As Integer

        '**************************************************************************
        ' Name:
        '   TranslateControls
        '
        ' Action:
        '   Loop through controls and translate html text
        '
        ' Inputs:
        '	Translate - The translation dll
        '
        ' Returns:
        '   LastError - Error message generated when function is unsuccessful
        '
        ' Dependencies:
        '   PMTranslate DLL
        '**************************************************************************
        On Error GoTo ErrorHandler

        Const FUNCTION_NAME = "TranslateControls"

        Dim tmpControl As System.Web.UI.Control
        Dim Starter As Integer
        Dim HasPrefix As Boolean
        Dim HasSuffix As Boolean
        Dim Postfix As Integer
        Dim i As Integer
        Dim j As Integer
        Dim EnglishText As String
        Dim NewText As String
        Dim ControlType As String
        Dim Ret As Integer

        TranslateControls = 0

        For i = 0 To HTMLForm.Controls.Count - 1

            tmpControl = HTMLForm.Controls(i)

            If tmpControl.HasControls Then

                ' A failure anywhere below returns 1 up through every level of the recursion,
                ' leaving LastError as set by the deepest failing call.
                Ret = TranslateControls(Translate, HTMLForm.Controls(i), LanguageCode, LastError)

                If Ret <> 0 Then
                    TranslateControls = 1
                    Exit Function
                End If
            End If

            ' Matching is on the full runtime type name, so a class derived from one of these
            ' controls has a different name and falls through untranslated.
            ControlType = tmpControl.GetType.ToString

            Select Case ControlType

                Case "System.Web.UI.WebControls.Label"
                    ' For labels, only the text before the last colon is translated and the colon
                    ' is put back; anything after that colon is dropped. For example, "Name: " has
                    ' its last colon at position 5, so "Name" is translated and the label becomes
                    ' the translation followed by ":".
                    Postfix = InStrRev(CType(tmpControl, System.Web.UI.WebControls.Label).Text.ToString, ":", , CompareMethod.Text)

                    If Postfix > 0 Then
                        EnglishText = Mid(CType(tmpControl, System.Web.UI.WebControls.Label).Text.ToString, 1, Postfix - 1)
                    Else
                        EnglishText = CType(tmpControl, System.Web.UI.WebControls.Label).Text.ToString
                    End If

                    ' A label that is empty, or whose text before the last colon is empty (such as
                    ' ":"), is left unchanged.
                    If EnglishText <> "" Then
                        NewText = Translate.TranslateByEnglish(EnglishText)

                        If Postfix > 0 Then
                            CType(tmpControl, System.Web.UI.WebControls.Label).Text = NewText & ":"
                        Else
                            CType(tmpControl, System.Web.UI.WebControls.Label).Text = NewText
                        End If

                    End If

                Case "System.Web.UI.WebControls.Button"

                    ' Buttons may carry a leading "<--" or a trailing "-->" arrow that must
                    ' survive translation. The first "<--" wins and the text after it is
                    ' translated, so "<--Back" becomes "<--" plus the translation of "Back";
                    ' anything before the arrow is dropped.
                    Postfix = InStr(CType(tmpControl, System.Web.UI.WebControls.Button).Text.ToString, "<--", CompareMethod.Text)

                    If Postfix > 0 Then
                        EnglishText = Mid(CType(tmpControl, System.Web.UI.WebControls.Button).Text.ToString, Postfix + 3)
                        HasPrefix = True
                        HasSuffix = False
                    Else
                        EnglishText = CType(tmpControl, System.Web.UI.WebControls.Button).Text.ToString
                        HasPrefix = False

                        ' The last "-->" is looked for only when there is no "<--". For "Next-->"
                        ' it sits at position 5, so "Next" is translated and "-->" is appended
                        ' again.
                        Postfix = InStrRev(CType(tmpControl, System.Web.UI.WebControls.Button).Text.ToString, "-->", , CompareMethod.Text)

                        If Postfix > 0 Then
                            EnglishText = Mid(CType(tmpControl, System.Web.UI.WebControls.Button).Text.ToString, 1, Postfix - 1)
                            HasSuffix = True
                        Else
                            EnglishText = CType(tmpControl, System.Web.UI.WebControls.Button).Text.ToString
                            HasSuffix = False
                        End If

                    End If

                    ' Unlike label text, button text is passed to the translator even when it is
                    ' empty.
                    NewText = Translate.TranslateByEnglish(EnglishText)
                    If HasPrefix Then NewText = "<--" & NewText
                    If HasSuffix Then NewText = NewText & "-->"

                    CType(tmpControl, System.Web.UI.WebControls.Button).Text = NewText

                    ' The tooltip is translated as a whole, with no arrow handling.
                    NewText = Translate.TranslateByEnglish(CType(tmpControl, System.Web.UI.WebControls.Button).ToolTip)
                    CType(tmpControl, System.Web.UI.WebControls.Button).ToolTip = NewText

                Case "System.Web.UI.WebControls.ImageButton"

                    NewText = Translate.TranslateByEnglish(CType(tmpControl, System.Web.UI.WebControls.ImageButton).AlternateText)
                    CType(tmpControl, System.Web.UI.WebControls.ImageButton).AlternateText = NewText

                Case "System.Web.UI.HtmlControls.HtmlInputButton"

                    NewText = Translate.TranslateByEnglish(CType(tmpControl, System.Web.UI.HtmlControls.HtmlInputButton).Value)
                    CType(tmpControl, System.Web.UI.HtmlControls.HtmlInputButton).Value = NewText

                ' For list controls, each item's display text is translated in place; item values
                ' are not changed.
                Case "System.Web.UI.WebControls.RadioButtonList"

                    For j = 0 To CType(tmpControl, System.Web.UI.WebControls.RadioButtonList).Items.Count - 1
                        NewText = Translate.TranslateByEnglish(CType(tmpControl, System.Web.UI.WebControls.RadioButtonList).Items.Item(j).Text)
                        CType(tmpControl, System.Web.UI.WebControls.RadioButtonList).Items.Item(j).Text = NewText
                    Next j

                Case "System.Web.UI.WebControls.CheckBox"

                    NewText = Translate.TranslateByEnglish(CType(tmpControl, System.Web.UI.WebControls.CheckBox).Text)
                    CType(tmpControl, System.Web.UI.WebControls.CheckBox).Text = NewText

                Case "System.Web.UI.WebControls.DropDownList"

                    For j = 0 To CType(tmpControl, System.Web.UI.WebControls.DropDownList).Items.Count - 1
                        NewText = Translate.TranslateByEnglish(CType(tmpControl, System.Web.UI.WebControls.DropDownList).Items.Item(j).Text)
                        CType(tmpControl, System.Web.UI.WebControls.DropDownList).Items.Item(j).Text = NewText
                    Next j

                Case "System.Web.UI.HtmlControls.HtmlSelect"

                    For j = 0 To CType(tmpControl, System.Web.UI.HtmlControls.HtmlSelect).Items.Count - 1

                        NewText = Translate.TranslateByEnglish(CType(tmpControl, System.Web.UI.HtmlControls.HtmlSelect).Items.Item(j).Text)
                        CType(tmpControl, System.Web.UI.HtmlControls.HtmlSelect).Items.Item(j).Text = NewText
                    Next j

                Case "System.Web.UI.HtmlControls.HtmlGenericControl"

                    ' Only span elements are translated, with the tag name compared
                    ' case-insensitively; any other generic HTML element is left as it is.
                    If UCase(CType(tmpControl, System.Web.UI.HtmlControls.HtmlGenericControl).TagName) = "SPAN" Then
                        NewText = Translate.TranslateByEnglish(CType(tmpControl, System.Web.UI.HtmlControls.HtmlGenericControl).InnerText)
                        CType(tmpControl, System.Web.UI.HtmlControls.HtmlGenericControl).InnerText = NewText
                    End If
                Case "System.Web.UI.HtmlControls.HtmlInputHidden"

                    ' Hidden fields are translated only when their ID contains "ScriptMsg",
                    ' ignoring case; their whole Value is sent to the translator.
                    Starter = InStr(CType(tmpControl, System.Web.UI.HtmlControls.HtmlInputHidden).ID, "ScriptMsg", CompareMethod.Text)

                    If Starter > 0 Then
                        NewText = Translate.TranslateByEnglish(CType(tmpControl, System.Web.UI.HtmlControls.HtmlInputHidden).Value)
                        CType(tmpControl, System.Web.UI.HtmlControls.HtmlInputHidden).Value = NewText
                    End If

            End Select

        Next i

        GoTo EventExit

' Errors raised while translating this level land here; the function returns 1, which each caller
' above passes on.
ErrorHandler:
        LastError = "Error translating controls:  " & Err.Number & " " & Err.Description
        TranslateControls = 1

        GoTo EventExit
EventExit:

    End Function

    ''' <summary>
    ''' ErrorCode is the English text itself and is passed unchanged to TranslateByEnglish; the
    ''' result is returned through the ByRef Translation.
    ''' </summary>
    Public Function TranslateString(ByVal DSN As String, ByVal DBUserName As String, ByVal DBPassword As String, ByVal Site As String, ByVal UserName As String, ByVal LanguageCode As String, ByVal ErrorCode As String, ByRef Translation As String, ByRef LastError As String) As Integer

        '**************************************************************************
        ' Name:
        '   TranslateString
        '
        ' Action:
        '   Translates the given English string for the given languagecode
        '
        ' Inputs:
        '   DSN - Data source name
        '   DBUserName - Database login
        '	ErrorCode - Text to be translated
        '
        ' Returns:
        '   LastError - Error message generated when function is unsuccessful
        '
        ' Dependencies:
        '   PMTranslate DLL
        '**************************************************************************
        On Error GoTo ErrorHandler

        Const FUNCTION_NAME = "TranslateString"

        Dim Translate As PMTranslate.clsPMTranslate

        TranslateString = 0

        ' For "English", the input is copied straight to Translation and 0 is returned without
        ' creating a translator.
        If LanguageCode = "English" Then
            Translation = ErrorCode
            Exit Function
        End If

        Translate = New PMTranslate.clsPMTranslate
        Translate.DSN = DSN
        Translate.DBUserName = DBUserName
        Translate.DBPassword = DBPassword
        Translate.Site = Site
        Translate.UserName = UserName
        Translate.LanguageCode = LanguageCode

        Translation = Translate.TranslateByEnglish(ErrorCode)

        Exit Function
' On error, Translation is not assigned, so it keeps the value the caller passed in; 1 is returned
' with LastError set.
ErrorHandler:
        LastError = "Error translating error code:  " & Err.Number & " " & Err.Description
        TranslateString = 1

        GoTo EventExit
EventExit:

    End Function

End Module
