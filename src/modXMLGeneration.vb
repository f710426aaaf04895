' Builds and reads back a simple XML form of tabular data. CreateXML turns an array of column
' names and a flat, row-major array of values into a records/record/ColumnN document, and
' GetR_IDList pulls the Column0 values back out of such a document. Both return 0 on success, or 1
' with a message in their ByRef error argument.
Option Explicit On

Imports System.Xml

Module modXMLGeneration

	Public Function CreateXML(ByVal Columns() As String, ByVal Data() As String, ByVal IncludeColumns() As String, ByRef XMLDoc As XmlDocument, ByRef LastError As String) As Integer

		'**************************************************************************
		' Name:
		'   CreateXML
		'
		' Action:
		'   Create XML for use in data navigator and webfind screens.
		'
		' Inputs:
		'   Columns - Array holding names of database columns
		'   Data - Array holding actual database values
		'	IncludeColumns() - Columns names to include in XML
		'
		' Returns:
		'   XMLDoc - XMLDocument holding XML
		'   LastError - Error message generated when function is unsuccessful
		'**************************************************************************
		On Error GoTo ErrorHandler

		Const FUNCTION_NAME = "CreateXML"
		Dim tmpNode As XmlElement
		Dim tmpRoot As XmlElement
		Dim objElement As XmlElement
		Dim objDeclaration As XmlDeclaration

		Dim i As Integer

		Dim j As Integer
		Dim k As Integer

		Dim ColumnCount As Integer
		Dim DataNodeCount As Integer

		Dim Counter As Integer

		Dim IncludeCounter As Integer

		'Set defaults
		CreateXML = 0

		XMLDoc = New XmlDocument

		'Determine column count
		ColumnCount = UBound(Columns) + 1
		' Columns may end in Nothing entries; the first Nothing marks the real column count, which
		' sets the row width used to split Data.
		For i = 0 To Columns.GetUpperBound(0)
			If Columns(i) Is Nothing Then
				ColumnCount = i
				Exit For
			End If
		Next i

		' Data is read as whole rows of ColumnCount values, and a partial last row is ignored, so
		' 3 columns and 7 values give 2 records. A Nothing first column makes ColumnCount 0, and
		' the division then raises an error, which the handler reports.
		DataNodeCount = (UBound(Data) + 1) \ ColumnCount

		IncludeCounter = -1
		' Output stops at the first "Parent_R_ID" column or the first Nothing, whichever comes
		' first. With columns R_ID, Name, Parent_R_ID, Date, only Column0 and Column1 are written.
		For i = 0 To UBound(Columns)
			If Columns(i) = "Parent_R_ID" Or Columns(i) Is Nothing Then
				IncludeCounter = i
				Exit For
			End If
		Next

		If IncludeCounter = -1 Then IncludeCounter = UBound(Columns) + 1

		'This is for the xml heading
		objDeclaration = XMLDoc.CreateXmlDeclaration("1.0", Nothing, Nothing)
		' The new document has no root yet, so the declaration is inserted against a Nothing
		' reference node and ends up first, ahead of the records element.
		tmpRoot = XMLDoc.DocumentElement
		XMLDoc.InsertBefore(objDeclaration, tmpRoot)

		'<records>
		tmpNode = XMLDoc.CreateElement("records")
		XMLDoc.AppendChild(tmpNode)

		Counter = 0

		For j = 0 To DataNodeCount - 1

			' Counter is the offset of row j in Data, so row 1 of a 3-column set starts at index
			' 3.
			Counter = (j * ColumnCount)
			'<record>
			objElement = XMLDoc.CreateElement("record")
			tmpNode.AppendChild(objElement)

			For k = 0 To UBound(Columns)


				If Not Columns(k) Is Nothing Then
					If k < IncludeCounter Then

                        '<column_1> ... </column_1>
                        tmpRoot = XMLDoc.CreateElement("Column" & k)

                        ' A missing value gives an empty element instead of being skipped, so
                        ' every record has the same ColumnN elements.
                        If Not Data(Counter + k) Is Nothing Then
                            tmpRoot.InnerText = Data(Counter + k)
                        Else
                            tmpRoot.InnerText = String.Empty
                        End If
                        objElement.AppendChild(tmpRoot)
                    End If
                End If
            Next
        Next

		GoTo EventExit
ErrorHandler:
        LastError = "Error creating xml:  " & Err.Number & " " & Err.Description
        CreateXML = 1
		GoTo EventExit

EventExit:

    End Function

    Public Function GetR_IDList(ByVal XMLDoc As XmlDocument, ByRef R_IDList() As String, ByRef ErrorMsg As String) As Integer

        On Error GoTo ErrorHandler

        Const FUNCTION_NAME As String = "GetR_IDList"

        Dim Nodelist As XmlNodeList
        Dim j As Integer

        Dim tmpRoot As XmlElement

        GetR_IDList = 0

        tmpRoot = XMLDoc.DocumentElement

        ' Gathers the first column of each record in document order; with no records, the array is
        ' redimensioned to an upper bound of -1, which leaves it empty.
        Nodelist = tmpRoot.GetElementsByTagName("Column0")

        ReDim R_IDList(Nodelist.Count - 1)

        For j = 0 To Nodelist.Count - 1
            R_IDList(j) = Nodelist.Item(j).InnerText
        Next

        Exit Function
ErrorHandler:
        ErrorMsg = "Error retrieving R_ID list:  " & Err.Number & " " & Err.Description
        GetR_IDList = 1

    End Function

End Module
