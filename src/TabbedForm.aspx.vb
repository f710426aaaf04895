Imports System.Xml

Public Class TabbedForm
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' On the first request only, reads Type, D_ID and R_ID from the query string, builds the
    ''' tabbed form through GetTabbedForm and writes the HTML straight to the response. A brand-new
    ''' session carries none of the connection or user values that later steps read from Session, so
    ''' it stops early with an error page.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Check if session is still valid

        If Session.IsNewSession Then
            Response.Write("<HTML><BODY bgcolor=""black""><SPAN style=""font-family:Arial Narrow; color:red; font-size: 18px;"">Error retrieving Session Information.  Please restart...</SPAN></BODY></HTML>")
            Exit Sub
        End If

        ' Get Tabbed form on page load

        Dim ScreenType As String
        Dim D_ID As String
        Dim R_ID As String

        Dim RetVal As Integer
        Dim HTML As String

        ' Postbacks write nothing, so the form is rendered only on the initial GET.
        If Me.Page.IsPostBack = False Then

            'Grab the requested page type from Querystring
            ScreenType = Request.QueryString("Type")
            ' A missing query string key yields Nothing, which the string comparisons further down
            ' treat like "".
            D_ID = Request.QueryString("D_ID")
            R_ID = Request.QueryString("R_ID")

            RetVal = GetTabbedForm(ScreenType, D_ID, R_ID, HTML)
            ' Failure is a nonzero code or an empty result, and in either case the message comes
            ' from Session("LastError"), which every failing step below stores before returning.
            If RetVal <> 0 Or HTML = "" Then
                Response.Write("<HTML><BODY bgcolor=""black""><SPAN style=""font-family:Arial Narrow; color:red; font-size: 18px;"">" & Session("LastError") & "</SPAN></BODY></HTML>")
                Exit Sub
            End If
            Response.Write(HTML)
        End If

    End Sub

    ''' <summary>
    ''' Chains four lookups, each keyed by the previous result: layout by screen type and D_ID,
    ''' first page of that layout, page format of that page, then the data XML and XSL transform.
    ''' Returns 0 with HTML filled, or 1 with Session("LastError") set.
    ''' </summary>
    Private Function GetTabbedForm(ByVal ScreenType As String, ByVal D_ID As String, ByVal R_ID As String, ByRef HTML As String) As Integer

        ' Any runtime error in the steps below, such as an empty collection or a bad array index,
        ' jumps to LocalError instead of reaching the page.
        On Error GoTo LocalError

        Dim RetVal As Integer = 1

        Dim DBLevel As New clsDBLevel
        Dim DBCol As New Collection

        ' "UniversalRetrieve" is the search screen and reads the search-level stack, while every
        ' other screen type reads the display-level stack.
        If ScreenType = "UniversalRetrieve" Then
            If Not Session("DB_Search_Level") Is Nothing Then
                DBCol = Session("DB_Search_Level")
            Else
                Session.Add("LastError", "Unable to retrieve database information for session.")
                Return RetVal
            End If
        Else
            If Not Session("DB_Display_Level") Is Nothing Then
                DBCol = Session("DB_Display_Level")
            Else
                Session.Add("LastError", "Unable to retrieve database information for session.")
                Return RetVal
            End If
        End If
        ' VB Collections are 1-based, so indexing by Count takes the most recently added level,
        ' e.g. Count 3 picks item 3, and an empty collection raises an error that LocalError
        ' catches.
        DBLevel = DBCol(DBCol.Count)

        ' Retrieve Layout

        Dim oPMLayoutsDB As New PMLayoutsDB.clsPMLayoutsDB
        With oPMLayoutsDB
            ' The same four connection values from the session are given to every data component
            ' in this class.
            .DSN = Session("DSN")
            .DBUserName = Session("DBUserName")
            .DBPassword = Session("DBPassword")
            .Site = Session("Site")
        End With

        Dim names() As String
        Dim values() As String
        Dim BinaryValues() As Object

        Dim ListCount As Integer

        ' Returns parallel arrays in which names(k) labels values(k), plus a row count, and zero
        ' rows is treated as a separate failure below.
        RetVal = oPMLayoutsDB.RetrieveByCode(ScreenType, D_ID, names, values, ListCount)
        If RetVal <> 0 Then
            Session.Add("LastError", "Error retrieving tabbed form:  " & oPMLayoutsDB.LastError)
            oPMLayoutsDB = Nothing
            Return 1
        End If
        If ListCount = 0 Then
            Session.Add("LastError", "Error retrieving tabbed form:  No Layouts Defined.")
            oPMLayoutsDB = Nothing
            Return 1
        End If

        ' Retrieve Page

        Dim ValIdx As Integer
        Dim PageValIdx As Integer

        Dim UpperBound As Integer = UBound(names)
        Dim NameIdx As Integer
        Dim PA_ID As String

        Dim LA_ID As String
        ' Finds the position of the first "LA_ID" name. If no name matches, ValIdx keeps its
        ' default 0 and values(0) is read, e.g. names {"Code","LA_ID"} gives ValIdx 1 and
        ' values(1).
        For NameIdx = 0 To UpperBound
            Select Case names(NameIdx)
                Case "LA_ID"
                    ValIdx = NameIdx
                    Exit For
            End Select
        Next
        LA_ID = values(ValIdx)
        ' Each data component is released as soon as its key has been read, before the next one is
        ' created.
        oPMLayoutsDB = Nothing

        Dim oPMPagesDB As New PMPagesDB.clsPMPagesDB
        With oPMPagesDB
            .DSN = Session("DSN")
            .DBUserName = Session("DBUserName")
            .DBPassword = Session("DBPassword")
            .Site = Session("Site")
        End With

        ' The same names and values variables are reused, so after this call they hold page
        ' columns, not layout columns.
        RetVal = oPMPagesDB.RetrieveAll(LA_ID, names, values, ListCount)
        If RetVal <> 0 Then
            Session.Add("LastError", "Error retrieving tabbed form:  " & oPMPagesDB.LastError)
            oPMPagesDB = Nothing
            Return 1
        End If
        If ListCount = 0 Then
            Session.Add("LastError", "Error retrieving tabbed form:  No Pages Defined.")
            oPMPagesDB = Nothing
            Return 1
        End If

        UpperBound = UBound(names)
        ' Works the same way as the LA_ID scan, and only the first PA_ID match is used, so the
        ' first page returned by RetrieveAll decides which format is loaded.
        For NameIdx = 0 To UpperBound
            Select Case names(NameIdx)
                Case "PA_ID"
                    PageValIdx = NameIdx
                    Exit For
            End Select
        Next
        PA_ID = values(PageValIdx)
        oPMPagesDB = Nothing

        ' Retrieve Page Format
        Dim oPMPageFormatsDB As New PMPageFormatsDB.clsPMPageFormatsDB
        With oPMPageFormatsDB
            .DSN = Session("DSN")
            .DBUserName = Session("DBUserName")
            .DBPassword = Session("DBPassword")
            .Site = Session("Site")
        End With

        ' Besides names and values, this call also fills BinaryValues, whose first element holds
        ' the stored layout XML.
        RetVal = oPMPageFormatsDB.RetrieveAll(PA_ID, names, values, BinaryValues, ListCount)
        If RetVal <> 0 Then
            Session.Add("LastError", "Error retrieving tabbed form:  " & oPMPageFormatsDB.LastError)
            oPMPageFormatsDB = Nothing
            Return 1
        End If
        If ListCount = 0 Then
            Session.Add("LastError", "Error retrieving tabbed form:  No PageFormats Defined.")
            oPMPageFormatsDB = Nothing
            Return 1
        End If

        ' Create XML layout
        Dim Uni As New System.Text.UnicodeEncoding
        ' UnicodeEncoding decodes the stored bytes as UTF-16 little-endian, and only the first
        ' binary value is read.
        Dim XMLLayout As String = Uni.GetString(BinaryValues(0))

        ' TransformXMLLayout returns "" (or Nothing, which VB's "=" treats as equal) on failure
        ' after setting LastError itself, so only the return code is set here.
        HTML = TransformXMLLayout(XMLLayout, DBLevel, ScreenType, D_ID, R_ID)
        If HTML = "" Then
            Return 1
        End If

        oPMPageFormatsDB = Nothing
        Return 0
        Exit Function
LocalError:
        ' Err still holds the number and text of the error that triggered the jump, and both are
        ' appended to the message shown by Page_Load.
        Session.Add("LastError", "Error retrieving tabbed form:  " & Err.Number & " " & Err.Description)
        Return 1
    End Function

    ''' <summary>
    ''' Serializes the record data to a per-session XML file, then runs the layout XML through an
    ''' XSL stylesheet chosen by screen width, passing the file's relative path as the xmlinput
    ''' parameter. The data reaches the stylesheet only through that file, and the layout is the
    ''' transform's direct input.
    ''' </summary>
    Private Function TransformXMLLayout(ByVal XMLLayout As String, ByVal DBLevel As Global.FacialRecognition.clsDBLevel, ByVal ScreenType As String, ByVal D_ID As String, ByVal R_ID As String) As String

        On Error GoTo LocalError

        'Create XML Document from database(s) schema and procedures and write to file
        Dim xmlDoc As New XmlDocument
        ' If the data XML cannot be built, Retrieve_SearchXML has already stored LastError, so an
        ' empty string is enough here.
        Dim RetVal As Integer = Retrieve_SearchXML(DBLevel, ScreenType, D_ID, R_ID, xmlDoc)
        If RetVal <> 0 Then
            Return ""
        End If

        'Save out xmlDoc to file
        Dim xmlFileWriter As XmlTextWriter
        ' The file name is the session id, so concurrent sessions use separate files while
        ' repeated requests in one session reuse the same path.
        Dim xmlFilePath As String = Server.MapPath("") & "\xml\" & Session.SessionID & ".xml"

        ' Clears the file left by an earlier request in this session before writing the new data.
        If System.IO.File.Exists(xmlFilePath) Then System.IO.File.Delete(xmlFilePath)
        ' Written as UTF-16 without indentation, and Close releases the file handle before the
        ' stylesheet later reads the file.
        xmlFileWriter = New XmlTextWriter(xmlFilePath, System.Text.Encoding.Unicode)
        xmlFileWriter.Formatting = Formatting.None
        xmlDoc.WriteTo(xmlFileWriter)
        xmlFileWriter.Flush()
        xmlFileWriter.Close()

        'Create XMLReaderSettings for XMLReader
        Dim xmlReaderSettings As New XmlReaderSettings()
        ' Fragment conformance lets the layout be read even if it is not a single well-formed
        ' document, and skipping whitespace and comments keeps them out of the transform input.
        xmlReaderSettings.ConformanceLevel = ConformanceLevel.Fragment
        xmlReaderSettings.IgnoreWhitespace = True
        xmlReaderSettings.IgnoreComments = True
        Dim FinalFormat As String
        Dim XMLZoom As Integer
        ' The layout stays unscaled for "UniversalFullDisplay" and for widths of 1100 or less,
        ' because no branch below reassigns it in those cases.
        Dim NewXML As String = XMLLayout

        ' This empty branch exists so the full display screen skips every width-based zoom.
        If ScreenType = "UniversalFullDisplay" Then
        ElseIf Session("ScreenWidth") > 1890 Then
            Dim oPMXML As New PMXML.clsPMXML
            XMLZoom = oPMXML.XMLZoom(XMLLayout, 1.41, NewXML)
            ' A nonzero XMLZoom result means scaling failed, so the original layout is used
            ' instead of whatever NewXML holds.
            If XMLZoom <> 0 Then
                NewXML = XMLLayout
            End If
        ElseIf Session("ScreenWidth") > 1500 Then
            Dim oPMXML As New PMXML.clsPMXML
            XMLZoom = oPMXML.XMLZoom(XMLLayout, 1.33, NewXML)
            If XMLZoom <> 0 Then
                NewXML = XMLLayout
            End If
        ElseIf Session("ScreenWidth") > 1100 Then
            Dim oPMXML As New PMXML.clsPMXML
            XMLZoom = oPMXML.XMLZoom(XMLLayout, 1.17, NewXML)
            If XMLZoom <> 0 Then
                NewXML = XMLLayout
            End If
        End If

        'read in the layout into an XMLReader
        Dim xmlNodeReader As XmlReader = XmlReader.Create(New IO.StringReader(NewXML), xmlReaderSettings)

        'create the XSLT arguments object to
        'pass the XML filename into the XSL stylesheet
        Dim xslArguments As New Xsl.XsltArgumentList()
        ' This relative path points to the file written above under the page folder's xml
        ' directory, which sits beside the stylesheets loaded from the same folder.
        xslArguments.AddParam("xmlinput", "", "xml/" & Session.SessionID & ".xml")

        'Create Transform object, XsltSettings for Transform, and Output/Writer (HTML output)
        Dim xslTransform As New Xsl.XslCompiledTransform()
        Dim xslSettings As New Xsl.XsltSettings()
        ' Script support allows embedded script blocks in the stylesheet, and the document()
        ' function lets it open the xmlinput file.
        xslSettings.EnableScript = True
        xslSettings.EnableDocumentFunction = True
        Dim xslFilePath As String
        ' These thresholds must stay in step with the zoom branches above, so that each zoom
        ' factor is paired with the stylesheet sized for it.
        If ScreenType = "UniversalFullDisplay" Then
            xslFilePath = Server.MapPath("UniversalTabLayoutFull.xsl")
        ElseIf Session("ScreenWidth") > 1890 Then
            xslFilePath = Server.MapPath("UniversalTabLayout1080.xsl")
        ElseIf Session("ScreenWidth") > 1500 Then
            xslFilePath = Server.MapPath("UniversalTabLayout1024.xsl")
        ElseIf Session("ScreenWidth") > 1100 Then
            xslFilePath = Server.MapPath("UniversalTabLayout900.xsl")
        Else
            xslFilePath = Server.MapPath("UniversalTabLayout.xsl")
        End If
        ' XmlUrlResolver resolves relative references made by the stylesheet, including imports
        ' and document() calls.
        xslTransform.Load(xslFilePath, xslSettings, New XmlUrlResolver())
        Dim Writer As New IO.StringWriter
        ' The transform's input is the possibly zoomed layout, and its HTML output goes into an
        ' in-memory StringWriter.
        xslTransform.Transform(xmlNodeReader, xslArguments, Writer)
        Return Writer.ToString()

        Exit Function
LocalError:
        Session.Add("LastError", "Error retrieving tabbed form:  " & Err.Number & " " & Err.Description)
        ' FinalFormat is never assigned, so this returns Nothing, which the caller's HTML = ""
        ' test treats as failure.
        Return FinalFormat
    End Function

    ''' <summary>
    ''' Builds an in-memory record for the chosen database level, fills it from a stored record
    ''' (display) or from blank search fields plus a saved search (retrieve), adds field security,
    ''' and loads the XML produced by PMXML into XMLDoc. Returns 0 on success, or 1 with LastError
    ''' set.
    ''' </summary>
    Private Function Retrieve_SearchXML(ByVal DBLevel As Global.FacialRecognition.clsDBLevel, ByVal ScreenType As String, ByVal D_ID As String, ByVal R_ID As String, ByRef XMLDoc As XmlDocument) As Integer

        On Error GoTo LocalError

        Dim DateFormat As String
        Dim DateTimeFormat As String
        Dim RetVal As Integer

        Dim oDBLevel As clsDBLevel
        Dim DB_Level As Collection
        Dim oPMFieldSecurityDB As New PMFieldSecurityDB.clsPMFieldSecurityDB
        Dim oPMFieldSecurity As New PMFieldSecurity.clsPMFieldSecurity
        If ScreenType = "UniversalRetrieve" Then
            DB_Level = Session("DB_Search_Level")
        Else
            DB_Level = Session("DB_Display_Level")
        End If
        ' Indexing a Collection with a key it lacks raises an error, so this temporary handler
        ' turns a missing D_ID key into a fallback to the level passed in by the caller.
        On Error GoTo useDBLevel
        oDBLevel = DB_Level(D_ID)
        GoTo gotDBLevel

useDBLevel:
        oDBLevel = DBLevel

gotDBLevel:
        ' Restores the general handler, so later errors are reported instead of jumping back to
        ' useDBLevel.
        On Error GoTo LocalError
        'Retrieve record for initialization and get number of fields
        Dim NumFields As Integer
        Dim ValueNames() As String
        Dim Values() As String
        Dim ListCount As Integer
        Dim oPMRecordDB As New PMRecordDB.clsPMRecordDB
        With oPMRecordDB
            .DSN = Session("DSN")
            .DBUserName = Session("DBUserName")
            .DBPassword = Session("DBPassword")
            .Site = Session("Site")
            .SI_ID = Session("SI_ID")
            .UserName = Session("UserName")
            .Password = Session("Password")
            ' The record component takes its full identity (database, record, top and parent ids)
            ' from the chosen level, along with the user's session credentials.
            .D_ID = oDBLevel.D_ID
            .Top_D_ID = oDBLevel.Top_D_ID
            .Parent_D_ID = oDBLevel.Parent_D_ID
            .Top_R_ID = oDBLevel.Top_R_ID
            .Parent_R_ID = oDBLevel.Parent_R_ID
            .R_ID = oDBLevel.R_ID
            ' Init must succeed before any field metadata is read, because GetNumFields and the
            ' per-field calls below all use this object.
            RetVal = .Init
            If RetVal <> 0 Then
                Session.Add("LastError", .LastError)
                oPMRecordDB = Nothing
                Return 1
            End If
            ' With no record id there is nothing to load, so only field definitions from Init are
            ' available and field values stay empty.
            If .R_ID <> "" Then
                RetVal = .Retrieve(ValueNames, Values, ListCount)
                If RetVal <> 0 Then
                    Session.Add("LastError", .LastError)
                    oPMRecordDB = Nothing
                    Return 1
                End If
            End If
        End With

        'Retrieve field security for current user
        With oPMFieldSecurityDB
            .DBPassword = Session("DBPassword")
            .DBUserName = Session("DBUserName")
            .DSN = Session("DSN")
        End With
        Dim FS_TagList() As String
        Dim FS_FlagsList() As String
        Dim FSTagCount As Integer

        If ScreenType = "UniversalRetrieve" Then
            ' Search screens use per-database security, while display screens use security for the
            ' specific record.
            RetVal = oPMFieldSecurityDB.RetrieveForUser(Session("U_ID"), oDBLevel.D_ID, FS_TagList, FS_FlagsList, FSTagCount)
        Else
            RetVal = oPMFieldSecurityDB.RetrieveForUserRec(Session("U_ID"), oDBLevel.D_ID, oDBLevel.R_ID, FS_TagList, FS_FlagsList, FSTagCount)
        End If

        ' When security retrieval fails, no error is raised and the security object goes
        ' uninitialized to GetXMLEx.
        If RetVal = 0 Then
            'create field security object to check field security
            If ScreenType = "UniversalRetrieve" Then
                oPMFieldSecurity.InitForSearch(FS_TagList, FS_FlagsList, FSTagCount)
            Else
                oPMFieldSecurity.InitForDataDisplay(FS_TagList, FS_FlagsList, FSTagCount)
            End If
        End If

        'Get date & time formats
        DateTimeFormat = Session("DateTimeFormat")
        Dim bHasDateTimeFormat As Boolean = False
        ' Len of Nothing is 0, so a missing session format simply turns off date reformatting.
        If Len(DateTimeFormat) > 0 Then
            bHasDateTimeFormat = True
        End If

        'Get Date Format
        DateFormat = Session("DateFormat")
        Dim bHasDateFormat As Boolean = False
        If Len(DateFormat) > 0 Then
            bHasDateFormat = True
        End If

        'Create and initialize empty record so we can enable codes and set relational fields
        Dim oRecord As New PMRecord.clsPMRecord
        ' The record being built gets the same identity as the record component, so the generated
        ' XML describes the same level.
        oRecord.Site = Session("Site")
        oRecord.SI_ID = Session("SI_ID")
        oRecord.D_ID = oDBLevel.D_ID
        oRecord.Top_D_ID = oDBLevel.Top_D_ID
        oRecord.Parent_D_ID = oDBLevel.Parent_D_ID
        oRecord.R_ID = oDBLevel.R_ID
        oRecord.Top_R_ID = oDBLevel.Top_R_ID
        oRecord.Parent_R_ID = oDBLevel.Parent_R_ID

        'Get the number of fields
        NumFields = oPMRecordDB.GetNumFields()

        Dim FieldIdx As Integer
        Dim FieldTag As String
        Dim FieldTypeCode As String
        Dim FieldDatabase As String
        Dim FieldVal As String
        ' The search branch leaves field values blank and then overlays a saved search, while the
        ' display branch copies each stored value.
        If ScreenType = "UniversalRetrieve" Then

            'Loop thru fields
            For FieldIdx = 1 To NumFields

                'Get the field
                FieldTag = oPMRecordDB.GetFieldTag(FieldIdx)

                'Get its field type code
                oPMRecordDB.GetFieldTypeCode(FieldTag, FieldTypeCode)

                'Change all single select lists to multiselect lists because searches are always multiselect
                If FieldTypeCode = "SingleSelectList" Then FieldTypeCode = "MultiSelectList"

                'Set field type
                oRecord.SetFieldTypeCode(FieldTag, FieldTypeCode)

                'Set codes and values so that lists and calendars will show up
                If (FieldTypeCode = "SingleSelectList" Or FieldTypeCode = "MultiSelectList") Then
                    ' Marking a list as coded with no code selected lets the list render with all
                    ' of its options.
                    oRecord.SetFieldCoded(FieldTag)
                ElseIf (FieldTypeCode = "Date" Or FieldTypeCode = "DateTime" Or FieldTypeCode = "Numeric") Then
                    ' An empty range gives date, datetime and numeric fields both from and to
                    ' inputs on the search form.
                    oRecord.SetFieldRange(FieldTag, "", "")
                ElseIf (FieldTypeCode = "Alphanumeric") Then
                    oRecord.SetFieldVal(FieldTag, "")
                ElseIf (FieldTypeCode = "YesNo") Then
                    ' YesNo fields are given their type code and an empty value, just like
                    ' alphanumeric fields.
                    oRecord.SetFieldTypeCode(FieldTag, FieldTypeCode)
                    oRecord.SetFieldVal(FieldTag, "")
                ElseIf (FieldTypeCode = "RelationalList") Then

                    'Maintain text display
                    oPMRecordDB.GetFieldDatabase(FieldTag, FieldDatabase)
                    ' Relational lists keep only their linked database, and only when one is
                    ' defined.
                    If FieldDatabase <> "" Then
                        oRecord.SetFieldDatabase(FieldTag, FieldDatabase)
                    End If
                Else
                End If
            Next

            'Get field settings out of search 
            If Not Session("SearchId") Is Nothing Then

                'Retrieve search values
                Dim i As Integer
                Dim j As Integer


                ' The saved search id comes from the session, but the lookup uses D_ID from the
                ' query string, not the resolved level's D_ID.
                Dim oPMSearchDB As New PMSearchDB.clsPMSearchDB
                With oPMSearchDB
                    .DSN = Session("DSN")
                    .DBUserName = Session("DBUserName")
                    .DBPassword = Session("DBPassword")
                    .Site = Session("Site")
                    .UserName = Session("UserName")
                End With
                Dim Value2 As String

                Dim SV_Names() As String
                Dim SV_Values() As String
                Dim SV_ListCount As Integer

                RetVal = oPMSearchDB.RetrieveVal(Session("SearchId"), D_ID, _
                                    SV_Names, SV_Values, SV_ListCount)
                If RetVal <> 0 Then
                    Session.Add("LastError", "Error retrieving tabbed form:  " & oPMSearchDB.LastError)
                    Return 1
                End If

                If SV_ListCount > 0 Then

                    'Get the number of properties for each search
                    Dim Upper As Integer = UBound(SV_Names)

                    'Get the index we want
                    Dim TagIndex As Integer
                    Dim FTCIndex As Integer
                    Dim Val1Index As Integer
                    Dim Val2Index As Integer
                    TagIndex = 0
                    FTCIndex = 0
                    Val1Index = 0
                    Val2Index = 0

                    ' Stores position plus one so that 0 can mean "not found". The loop stops at
                    ' Upper - 1, so the last name slot is never scanned.
                    For i = 0 To Upper - 1
                        Select Case SV_Names(i)
                            Case "Tag"
                                TagIndex = i + 1
                            Case "FieldTypeCode"
                                FTCIndex = i + 1
                            Case "Value1"
                                Val1Index = i + 1
                            Case "Value2"
                                Val2Index = i + 1
                            Case Else
                        End Select
                    Next
                    ' All four columns are required, and a saved search missing any of them fails
                    ' the whole form.
                    If TagIndex = 0 Then
                        Session.Add("LastError", "Error retrieving tabbed form:  Tag index is not valid.")
                        Return 1
                    Else
                        TagIndex = TagIndex - 1
                    End If
                    If FTCIndex = 0 Then
                        Session.Add("LastError", "Error retrieving tabbed form:  Field Type index is not valid.")
                        Return 1
                    Else
                        FTCIndex = FTCIndex - 1
                    End If

                    If Val1Index = 0 Then
                        Session.Add("LastError", "Error retrieving tabbed form:  Value 1 index is not valid.")
                        Return 1
                    Else
                        Val1Index = Val1Index - 1
                    End If
                    If Val2Index = 0 Then
                        Session.Add("LastError", "Error retrieving tabbed form:  Value 2 index is not valid.")
                        Return 1
                    Else
                        Val2Index = Val2Index - 1
                    End If

                    'Loop through search values
                    For i = 0 To SV_ListCount - 1
                        ' Each saved row takes Upper consecutive slots, e.g. with Upper 4, row 2
                        ' starts at slot 8 and its Tag is SV_Values(8 + TagIndex).
                        j = i * Upper
                        FieldTag = SV_Values(j + TagIndex)
                        FieldTypeCode = SV_Values(j + FTCIndex)

                        ' Saved single-select criteria are turned into multi-select, matching the
                        ' field types set in the loop above.
                        If FieldTypeCode = "SingleSelectList" Then FieldTypeCode = "MultiSelectList"

                        If FieldTypeCode = "SingleSelectList" Or FieldTypeCode = "MultiSelectList" Then
                            ' The saved value is a code id, and GetCodeById turns it into code
                            ' text, so an id it cannot resolve leaves FieldVal empty and the code
                            ' is skipped.
                            oPMRecordDB.GetCodeById(FieldTag, SV_Values(j + Val1Index), FieldVal)
                            If FieldVal <> "" Then
                                oRecord.SetFieldCodeOn(FieldTag, FieldVal)
                            End If

                        ElseIf FieldTypeCode = "Date" Or FieldTypeCode = "DateTime" Or FieldTypeCode = "Numeric" Then
                            ' Value1 and Value2 are the lower and upper bounds. Each is
                            ' reformatted only when it parses as a date and the matching session
                            ' format exists, otherwise it is passed through unchanged.
                            FieldVal = SV_Values(j + Val1Index)
                            Value2 = SV_Values(j + Val2Index)
                            If bHasDateTimeFormat Then
                                If FieldTypeCode = "DateTime" Then
                                    If IsDate(FieldVal) Then
                                        FieldVal = Format(CDate(FieldVal), DateTimeFormat)
                                    End If
                                    If IsDate(Value2) Then
                                        Value2 = Format(CDate(Value2), DateTimeFormat)
                                    End If
                                End If
                            End If
                            If bHasDateFormat Then
                                If FieldTypeCode = "Date" Then
                                    If IsDate(FieldVal) Then
                                        FieldVal = Format(CDate(FieldVal), DateFormat)
                                    End If
                                    If IsDate(Value2) Then
                                        Value2 = Format(CDate(Value2), DateFormat)
                                    End If
                                End If
                            End If
                            oRecord.SetFieldRange(FieldTag, FieldVal, Value2)

                        ElseIf FieldTypeCode = "Alphanumeric" Or FieldTypeCode = "YesNo" Then
                            ' Alphanumeric and YesNo criteria use only Value1, and other field
                            ' types from the saved search are ignored.
                            oRecord.SetFieldVal(FieldTag, SV_Values(j + Val1Index))

                        Else

                        End If
                    Next i
                End If

            End If

        Else

            'Set each field's value in the record object
            For FieldIdx = 1 To NumFields

                Dim i As Integer
                Dim CodesOn As Integer
                Dim CodeOn As String
                Dim IsCoded As Boolean

                FieldTag = oPMRecordDB.GetFieldTag(FieldIdx)
                ' Coded fields copy their selected codes, and other fields copy either their
                ' related database or their plain value.
                IsCoded = oPMRecordDB.IsFieldCoded(FieldTag)
                oPMRecordDB.GetFieldTypeCode(FieldTag, FieldTypeCode)
                oRecord.SetFieldTypeCode(FieldTag, FieldTypeCode)
                If IsCoded Then
                    CodesOn = oPMRecordDB.GetNumCodesOn(FieldTag)
                    ' A coded field with no codes on is still marked coded, so its list appears
                    ' with nothing selected.
                    If CodesOn = 0 Then
                        oRecord.SetFieldCoded(FieldTag)
                    End If
                    ' Selected codes are read by 1-based index up to GetNumCodesOn.
                    For i = 1 To CodesOn
                        CodeOn = oPMRecordDB.GetCodeOn(FieldTag, i)
                        oRecord.SetFieldCodeOn(FieldTag, CodeOn)
                    Next i
                Else
                    oPMRecordDB.GetFieldDatabase(FieldTag, FieldDatabase)
                    ' An empty database name marks a plain field, while a non-empty one marks a
                    ' relational field, which gets only its database and no value.
                    If FieldDatabase = "" Then
                        oPMRecordDB.GetFieldVal(FieldTag, FieldVal)
                        If bHasDateTimeFormat Then
                            If FieldTypeCode = "DateTime" Then
                                If IsDate(FieldVal) Then
                                    FieldVal = Format(CDate(FieldVal), DateTimeFormat)
                                End If
                            End If
                        End If
                        If bHasDateFormat Then
                            If FieldTypeCode = "Date" Then
                                If IsDate(FieldVal) Then
                                    FieldVal = Format(CDate(FieldVal), DateFormat)
                                End If
                            End If
                        End If
                        oRecord.SetFieldVal(FieldTag, FieldVal)
                        ' FieldVal is reused to fetch the address procedure, which is safe because
                        ' the field value was already stored on the previous line.
                        oPMRecordDB.GetFieldAddressProc(FieldTag, FieldVal)
                        If Len(FieldVal) > 0 Then
                            oRecord.SetFieldAddressProc(FieldTag, FieldVal)
                        End If
                    Else
                        oRecord.SetFieldDatabase(FieldTag, FieldDatabase)
                    End If
                End If
            Next FieldIdx
        End If

        'Create XML
        Dim oPMXML As New PMXML.clsPMXML
        Dim XMLResult As String = oPMXML.GetXMLEx(oRecord, oPMFieldSecurity)
        ' An empty result counts as an error only when PMXML also reports one, and an empty string
        ' with no message goes on to LoadXml, whose parse error is caught by LocalError.
        If XMLResult = String.Empty And oPMXML.LastError <> String.Empty Then
            Session.Add("LastError", oPMXML.LastError)
            oPMXML = Nothing
            Return 1
        End If

        'Remove encoding 
        XMLResult = Replace(XMLResult, "encoding=""ISO-8859-1""", "")

        ' Any parse error from the generated XML is caught by LocalError, which leaves XMLDoc
        ' unusable and returns 1.
        XMLDoc.LoadXml(XMLResult)

        Return 0
        Exit Function
LocalError:
        ' This handler also catches errors raised inside the component calls, so LastError always
        ' explains why 1 came back.
        Session.Add("LastError", "Error retrieving tabbed form:  " & Err.Number & " " & Err.Description)
        Return 1
    End Function

End Class
