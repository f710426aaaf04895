''' <summary>
''' Builds and saves a stored search for one record set (D_ID) and logs its use. CreateSearch first
''' calls RefreshDataTypes to build a fresh Record template and an initialized RecordDB. It then
''' clears the search rows already stored for the D_ID, and gets a search ID if none is known yet.
''' SaveSearchValues needs those same Record, RecordDB and SearchDB objects and SearchID, so it must
''' run after CreateSearch. It loads the criteria from XML into Record and writes them to SearchDB
''' in batches. Every function returns 0 on success or 1 on failure, with the reason in ErrorMsg.
''' </summary>
Module modSearch
    ''' <summary>
    ''' Record, RecordDB and SearchDB are replaced with new instances through ByRef, so the caller
    ''' gets back the objects SaveSearchValues expects. SearchID is both input and output: if it is
    ''' still zero after the delete call, a new search is created under Top_D_ID and its ID comes
    ''' back through SearchID.
    ''' </summary>
    Public Function CreateSearch(ByVal DSN As String, ByVal DBUserName As String, ByVal DBPassword As String, ByVal Site As String, ByVal SI_ID As String, ByVal UserName As String, ByVal Password As String, ByRef SearchDB As PMSearchDB.clsPMSearchDB, ByRef RecordDB As PMRecordDB.clsPMRecordDB, ByRef Record As PMRecord.clsPMRecord, ByRef SearchID As Integer, ByVal D_ID As String, ByVal Top_D_ID As String, ByVal Parent_D_ID As String, ByRef ErrorMsg As String) As Integer
        Dim status As Integer

        On Error GoTo CreateSearch_Error

        ' Defaults to failure so that each early Exit Function reports 1 without setting the
        ' result again.
        CreateSearch = 1

        'refresh data types
        status = RefreshDataTypes(DSN, DBUserName, DBPassword, Site, SI_ID, UserName, Password, D_ID, Top_D_ID, Parent_D_ID, Record, RecordDB, ErrorMsg)
        ' RefreshDataTypes has already filled ErrorMsg, so the function leaves without overwriting
        ' it.
        If status <> 0 Then
            Exit Function
        End If

        'delete current values and re-create
        SearchDB = New PMSearchDB.clsPMSearchDB
        SearchDB.DSN = DSN
        SearchDB.DBUserName = DBUserName
        SearchDB.DBPassword = DBPassword
        SearchDB.Site = Site
        SearchDB.UserName = UserName
        ' Stored values for this D_ID are removed before any are saved, so saving the same
        ' criteria again adds no duplicate rows.
        status = SearchDB.DeleteByD_ID(SearchID, D_ID)

        If status <> 0 Then
            ErrorMsg = SearchDB.LastError
            Exit Function
        End If
        ' Zero means no search exists yet, so Create is called to assign one.
        If SearchID = 0 Then
            status = SearchDB.Create(Top_D_ID, SearchID)
            If status <> 0 Then
                ErrorMsg = SearchDB.LastError
                Exit Function
            End If
        End If

        CreateSearch = 0
        Exit Function

CreateSearch_Error:

        ' Any runtime error ends here as "number description" in ErrorMsg and returns 1.
        ErrorMsg = Err.Number & " " & Err.Description
        CreateSearch = 1
    End Function
    ''' <summary>
    ''' Builds a new Record and an initialized RecordDB, then prepares each field of Record for
    ''' searching by its type code. Select lists are marked coded, Date, DateTime and Numeric fields
    ''' get an empty range, and Alphanumeric fields get an empty value. YesNo fields get their type
    ''' code plus an empty value, and RelationalList fields get their database when one is known.
    ''' Any other type code is left untouched. Returns 0 or 1.
    ''' </summary>
    Private Function RefreshDataTypes(ByVal DSN As String, ByVal DBUserName As String, ByVal DBPassword As String, ByVal Site As String, ByVal SI_ID As String, ByVal UserName As String, ByVal Password As String, ByVal D_ID As String, ByVal Top_D_ID As String, ByVal Parent_D_ID As String, ByRef Record As PMRecord.clsPMRecord, ByRef RecordDB As PMRecordDB.clsPMRecordDB, ByRef ErrorMsg As String) As Integer
        'always set field datatypes and database
        Dim FieldTag As String
        Dim DataType As String
        Dim Database As String
        Dim RecordStatus As Integer
        Dim NumFields As Integer
        Dim i As Integer

        On Error GoTo RefreshDataTypes_Error

        RefreshDataTypes = 1

        Record = New PMRecord.clsPMRecord
        Record.Site = Site
        Record.D_ID = D_ID
        Record.Top_D_ID = Top_D_ID

        RecordDB = New PMRecordDB.clsPMRecordDB
        RecordDB.DSN = DSN
        RecordDB.DBUserName = DBUserName
        RecordDB.DBPassword = DBPassword
        RecordDB.Site = Site
        RecordDB.SI_ID = SI_ID
        RecordDB.UserName = UserName
        RecordDB.Password = Password
        RecordDB.D_ID = D_ID
        RecordDB.Parent_D_ID = Parent_D_ID
        RecordDB.Top_D_ID = Top_D_ID
        ' Init must succeed before the field count and tags are read. A nonzero status returns 1
        ' with RecordDB.LastError.
        RecordStatus = RecordDB.Init()

        If RecordStatus <> 0 Then
            ErrorMsg = RecordDB.LastError
            Exit Function
        End If

        'set datatypes
        NumFields = RecordDB.GetNumFields
        ' Fields are numbered from 1 to GetNumFields. With zero fields, Record keeps only its site
        ' and IDs.
        For i = 1 To NumFields
            FieldTag = RecordDB.GetFieldTag(i)
            RecordDB.GetFieldTypeCode(FieldTag, DataType)
            If DataType = "SingleSelectList" Or DataType = "MultiSelectList" Then
                Record.SetFieldCoded(FieldTag)
            ElseIf DataType = "Date" Or DataType = "DateTime" Or DataType = "Numeric" Then
                Record.SetFieldRange(FieldTag, "", "")
            ElseIf DataType = "Alphanumeric" Then
                Record.SetFieldVal(FieldTag, "")
            ElseIf DataType = "YesNo" Then
                Record.SetFieldTypeCode(FieldTag, DataType)
                Record.SetFieldVal(FieldTag, "")
            ElseIf DataType = "RelationalList" Then
                RecordDB.GetFieldDatabase(FieldTag, Database)
                ' An empty database name leaves the relational field without a database link.
                If Database <> "" Then
                    Record.SetFieldDatabase(FieldTag, Database)
                End If
            End If
        Next

        RefreshDataTypes = 0

        Exit Function

RefreshDataTypes_Error:

        ErrorMsg = Err.Number & " " & Err.Description
        RefreshDataTypes = 1
    End Function
    ''' <summary>
    ''' Loads the criteria from XML into Record, then walks RecordDB's fields in order and buffers
    ''' the values that are filled in. Codes, Alphanumeric values and YesNo values share the
    ''' FieldID/FieldCode buffer, which goes to Insert. Ranges use FieldVal1–3, which go to
    ''' InsertRange. Each buffer is sent when it reaches 20 entries, and the remainder is sent after
    ''' the loop. For example, 45 codes are sent as 20, then 20, then 5. A failure part way through
    ''' returns 1, but batches already sent have been inserted.
    ''' </summary>
    Public Function SaveSearchValues(ByVal DSN As String, ByVal DBUserName As String, ByVal DBPassword As String, ByVal Site As String, ByVal UserName As String, ByVal Password As String, ByVal Language As String, ByRef RecordDB As PMRecordDB.clsPMRecordDB, ByRef Record As PMRecord.clsPMRecord, ByRef SearchDB As PMSearchDB.clsPMSearchDB, ByRef XML As String, ByVal SearchID As Integer, ByRef ErrorMsg As String) As Integer
        Dim FieldID(20) As String
        Dim FieldCode(20) As String
        Dim FieldVal1(20) As String
        Dim FieldVal2(20) As String
        Dim FieldVal3(20) As String
        Dim ValueCount As Integer
        Dim NumFields As Integer
        Dim i As Integer
        Dim NumCodes As Integer
        Dim j As Integer
        Dim FieldTag As String
        Dim FieldID1 As String
        Dim FieldCode1 As String
        Dim Code As String
        Dim FieldType As String
        Dim FieldPrompt As String
        Dim Value1 As String
        Dim Value2 As String
        Dim Value3 As String
        Dim status As Integer
        Dim ValueCount2 As Integer
        Dim XMLDB As PMXML.clsPMXML
        Dim DateFormat As String
        Dim DateTimeFormat As String
        Dim sOut As String
        Dim Temp As Date

        'get value from XML
        On Error GoTo SaveSearchValues_Error

        'set default return value to error
        SaveSearchValues = 1

        ' A missing or empty setting gives length 0, which turns off the exact-format date parsing
        ' below.
        DateFormat = System.Configuration.ConfigurationManager.AppSettings("DateFormat")
        DateTimeFormat = System.Configuration.ConfigurationManager.AppSettings("DateTimeFormat")

        ' Empty XML fails with a message rather than saving an empty search.
        If XML <> "" Then
            XMLDB = New PMXML.clsPMXML
            status = XMLDB.GetRecord(XML, Record)
            If status <> 0 Then
                ErrorMsg = XMLDB.LastError
                Exit Function
            End If
        Else
            sOut = "Unable to retrieve search criteria."
            ErrorMsg = sOut
            Exit Function
        End If


        'save values
        ValueCount = 0
        ValueCount2 = 0
        NumFields = RecordDB.GetNumFields
        For i = 1 To NumFields
            FieldTag = RecordDB.GetFieldTag(i)
            RecordDB.GetFieldId(FieldTag, FieldID1)
            ' An empty field ID is treated as a failed lookup and aborts with RecordDB.LastError.
            If FieldID1 = "" Then
                ErrorMsg = RecordDB.LastError
                Exit Function
            End If
            RecordDB.GetFieldPrompt(FieldTag, FieldPrompt)
            RecordDB.GetFieldTypeCode(FieldTag, FieldType)
            If FieldType = "SingleSelectList" Or FieldType = "MultiSelectList" Then
                ' Only codes that are switched on are read. Each non-empty code is turned into its
                ' code ID before it is buffered.
                NumCodes = Record.GetNumCodesOn(FieldTag)
                For j = 1 To NumCodes
                    Code = Record.GetCodeOn(FieldTag, j)
                    If Code <> "" Then
                        RecordDB.GetCodeId(FieldTag, Code, FieldCode1)
                        If FieldCode1 = "" Then
                            ErrorMsg = RecordDB.LastError
                            Exit Function
                        End If
                        FieldID(ValueCount) = FieldID1
                        FieldCode(ValueCount) = FieldCode1
                        ValueCount = ValueCount + 1
                        ' Sending at 20 means only indexes 0 to 19 are filled. After a flush,
                        ' slots past the new count still hold the previous batch's values.
                        If ValueCount = 20 Then
                            status = SearchDB.Insert(SearchID, ValueCount, FieldID, FieldCode)
                            If status <> 0 Then
                                ErrorMsg = SearchDB.LastError
                                Exit Function
                            End If
                            ValueCount = 0
                        End If
                    End If
                Next j
            ElseIf FieldType = "Date" Or FieldType = "DateTime" Or FieldType = "Numeric" Then
                Record.GetFieldRange(FieldTag, Value1, Value2)
                Value1 = Trim(Value1)
                Value2 = Trim(Value2)
                ' A range is saved only when its lower value is non-blank, so a field with only an
                ' upper value is skipped. A blank upper value is filled by SetValue2. For example,
                ' Numeric "5" becomes the range 5 to 5.
                If Len(Value1) > 0 And Value1 <> "" Then
                    If Len(Value2) = 0 Or Value2 = "" Then 'to create val1 and val2 same
                        Value2 = SetValue2(Value1, FieldType)
                    End If

                    If FieldType = "Numeric" Then
                        'value must be numeric
                        If Not IsNumeric(Value1) Then
                            sOut = "'s first value is not numeric."
                            ErrorMsg = FieldPrompt & sOut
                            Exit Function
                        End If
                        If Not IsNumeric(Value2) Then
                            sOut = "'s second value is not numeric."
                            ErrorMsg = FieldPrompt & sOut
                            Exit Function
                        End If

                    End If
                    'in case dates are entered in front end
                    If FieldType = "Date" Or FieldType = "DateTime" Then
                        ' Text that IsDate rejects is parsed with the configured exact format.
                        ' Resume Next lets a failed parse leave the value as it was. A successful
                        ' parse replaces the text with Temp.ToString, which IsDate accepts. The
                        ' three blocks below do the same for the other type and bound
                        ' combinations.
                        If FieldType = "Date" And Not IsDate(Value1) And Len(DateFormat) > 0 Then
                            On Error Resume Next
                            Temp = DateTime.ParseExact(Value1, DateFormat, Nothing)
                            If Err.Number = 0 Then
                                Value1 = Temp.ToString
                            End If
                            On Error GoTo SaveSearchValues_Error
                        End If
                        If FieldType = "DateTime" And Not IsDate(Value1) And Len(DateTimeFormat) > 0 Then
                            On Error Resume Next
                            Temp = DateTime.ParseExact(Value1, DateTimeFormat, Nothing)
                            If Err.Number = 0 Then
                                Value1 = Temp.ToString
                            End If
                            On Error GoTo SaveSearchValues_Error
                        End If
                        If FieldType = "Date" And Not IsDate(Value2) And Len(DateFormat) > 0 Then
                            On Error Resume Next
                            Temp = DateTime.ParseExact(Value2, DateFormat, Nothing)
                            If Err.Number = 0 Then
                                Value2 = Temp.ToString
                            End If
                            On Error GoTo SaveSearchValues_Error
                        End If
                        If FieldType = "DateTime" And Not IsDate(Value2) And Len(DateTimeFormat) > 0 Then
                            On Error Resume Next
                            Temp = DateTime.ParseExact(Value2, DateTimeFormat, Nothing)
                            If Err.Number = 0 Then
                                Value2 = Temp.ToString
                            End If
                            On Error GoTo SaveSearchValues_Error
                        End If
                        ' A value that is still not a date after conversion is rejected, with the
                        ' field's prompt in the message.
                        If Not IsDate(Value1) Then
                            sOut = "'s first value is not a valid date."
                            ErrorMsg = FieldPrompt & sOut
                            Exit Function
                        End If

                        If Not IsDate(Value2) Then
                            sOut = "'s second value is not a valid date."
                            ErrorMsg = FieldPrompt & sOut
                            Exit Function
                        End If

                    End If

                    If FieldType = "DateTime" Then
                        ' For DateTime, the upper bound may be pushed to 23:59 of its day so that
                        ' the range covers that day.
                        Value2 = SetDTValue2(Value1, Value2)
                    End If

                    FieldVal1(ValueCount2) = FieldID1
                    FieldVal2(ValueCount2) = Value1
                    FieldVal3(ValueCount2) = Value2
                    ValueCount2 = ValueCount2 + 1
                    If ValueCount2 = 20 Then
                        status = SearchDB.InsertRange(SearchID, ValueCount2, FieldVal1, FieldVal2, FieldVal3)
                        If status <> 0 Then
                            ErrorMsg = SearchDB.LastError
                            Exit Function
                        End If
                        ValueCount2 = 0
                    End If
                End If
            ElseIf FieldType = "Alphanumeric" Or FieldType = "YesNo" Then
                ' The raw text is buffered in the FieldCode slot beside the field ID, next to any
                ' select-list codes.
                Record.GetFieldVal(FieldTag, Value1)
                Value1 = Trim(Value1)
                If Len(Value1) > 0 And Value1 <> "" Then
                    If FieldType = "YesNo" Then
                        ' YesNo accepts only "0" or "1".
                        If Value1 <> "0" And Value1 <> "1" Then
                            ErrorMsg = FieldPrompt & "'s value is not valid for Yes/No datatype."
                            Exit Function
                        End If
                    End If
                    FieldID(ValueCount) = FieldID1
                    FieldCode(ValueCount) = Value1
                    ValueCount = ValueCount + 1
                    If ValueCount = 20 Then
                        status = SearchDB.Insert(SearchID, ValueCount, FieldID, FieldCode)
                        If status <> 0 Then
                            ErrorMsg = SearchDB.LastError
                            Exit Function
                        End If
                        ValueCount = 0
                    End If
                End If
            End If
        Next

        ' The partial batches left over after the loop are sent here, codes and values first, then
        ' ranges.
        If ValueCount > 0 Then
            status = SearchDB.Insert(SearchID, ValueCount, FieldID, FieldCode)
            If status <> 0 Then
                ErrorMsg = SearchDB.LastError
                Exit Function
            End If
            ValueCount = 0
        End If

        If ValueCount2 > 0 Then

            status = SearchDB.InsertRange(SearchID, ValueCount2, FieldVal1, FieldVal2, FieldVal3)
            If status <> 0 Then
                ErrorMsg = SearchDB.LastError
                Exit Function
            End If
            ValueCount2 = 0
        End If

        'set default return value to success
        SaveSearchValues = 0

Exit_SaveSearchValues:

        Exit Function

SaveSearchValues_Error:

        ' Runtime errors are prefixed with the function name, and control then jumps to the shared
        ' exit.
        ErrorMsg = "SaveSearchValues failed. " & Err.Number & " " & Err.Description

        SaveSearchValues = 1

        GoTo Exit_SaveSearchValues

    End Function
    ''' <summary>
    ''' Returns the upper bound of a DateTime range. If Value1 is a date and Value2 is blank, the
    ''' result is Value1 in "Short Date" format plus " 23:59". If both are dates and both have a
    ''' time of exactly 00:00:00, the result is Value2 in that format plus " 23:59", so the whole
    ''' last day is included. In every other case Value2 comes back unchanged. For example, a
    ''' midnight start paired with a 10:30 end keeps the 10:30 end.
    ''' </summary>
    Public Function SetDTValue2(Value1 As String, Value2 As String) As String
        Dim IVal1 As Date
        Dim IVal2 As Date
        Dim sVal As String

        sVal = Value2

        If Len(Trim(Value1)) > 0 And IsDate(Value1) And Len(Trim(Value2)) = 0 Then
            sVal = Format(Value1, "Short Date") & " " & "23:59"
        Else
            If IsDate(Value1) And IsDate(Value2) Then
                IVal1 = Value1
                IVal2 = Value2
                If DatePart(DateInterval.Hour, IVal1) = 0 And DatePart(DateInterval.Minute, IVal1) = 0 And DatePart(DateInterval.Second, IVal1) = 0 And DatePart(DateInterval.Hour, IVal2) = 0 And DatePart(DateInterval.Minute, IVal2) = 0 And DatePart(DateInterval.Second, IVal2) = 0 Then
                    sVal = Format(Value2, "Short Date") & " " & "23:59"
                End If
            End If
        End If
        SetDTValue2 = sVal
    End Function
    ''' <summary>
    ''' Gives the default upper bound when only the lower one was entered. Value1 is copied as it
    ''' is, so the range is a single value. The exception is a DateTime whose Value1 is a valid
    ''' date, which ends at 23:59 of that day. A DateTime that is not a date is copied and then
    ''' rejected by the date checks in SaveSearchValues.
    ''' </summary>
    Public Function SetValue2(Value1 As String, FieldType As String) As String
        Dim sVal As String

        sVal = Value1

        If FieldType = "DateTime" Then
            If IsDate(Value1) Then
                sVal = Format(Value1, "Short Date") & " " & "23:59"
            End If
        End If

        SetValue2 = sVal
    End Function
    ''' <summary>
    ''' Creates a new SearchDB, which replaces the caller's object, and records SearchID through
    ''' LogInsert. Returns 0, or 1 with SearchDB.LastError or the runtime error text.
    ''' </summary>
    Public Function LogSearch(ByVal DSN As String, ByVal DBUserName As String, ByVal DBPassword As String, ByVal Site As String, ByVal SI_ID As String, ByVal UserName As String, ByVal Password As String, ByRef SearchDB As PMSearchDB.clsPMSearchDB, ByRef SearchID As Integer, ByRef ErrorMsg As String) As Integer
        Dim status As Integer

        On Error GoTo LogSearch_Error

        LogSearch = 1

        'insert search id into log
        SearchDB = New PMSearchDB.clsPMSearchDB
        SearchDB.DSN = DSN
        SearchDB.DBUserName = DBUserName
        SearchDB.DBPassword = DBPassword
        SearchDB.Site = Site
        SearchDB.UserName = UserName
        status = SearchDB.LogInsert(SearchID)
        If status <> 0 Then
            ErrorMsg = SearchDB.LastError
            Exit Function
        End If

        LogSearch = 0

        Exit Function

LogSearch_Error:

        ErrorMsg = Err.Number & " " & Err.Description
        LogSearch = 1
    End Function

End Module
