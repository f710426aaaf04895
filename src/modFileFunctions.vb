''' <summary>
''' Wraps file reads and writes in functions that return DB.gnSuccess or DB.gnFailure, putting a
''' message with the path and the runtime error description into ErrorMsg on failure. The byte
''' functions copy a whole file into an array or write an array with an explicit length; the text
''' functions read a whole file into a string, or write a string, either overwriting or appending.
''' </summary>
Module modFileFunctions

  Public Function WriteFile(ByVal sPath As String, ByVal oFileData() As Byte, ByRef FileDataLength As Integer, ByRef ErrorMsg As String) As Integer
    Const ProcName As String = "WriteFile"
    Dim oFileStream As System.IO.FileStream

    WriteFile = DB.gnFailure

    On Error GoTo ErrorHandler

    oFileStream = System.IO.File.Open(sPath, System.IO.FileMode.Create, System.IO.FileAccess.Write)
    ' Writes only the first FileDataLength bytes; FileMode.Create replaces any existing file.
    oFileStream.Write(oFileData, 0, FileDataLength)
    oFileStream.Close()
    Return (DB.gnSuccess)

ErrorHandler:
    ErrorMsg = "WriteFile('" & sPath & "') failed. " & Err.Description
    ' The stream is Nothing when Open itself failed; otherwise closing it here releases the file
    ' after a failed write.
    If oFileStream IsNot Nothing Then oFileStream.Close()

    Exit Function
  End Function

  Public Function ReadFile(ByVal sPath As String, ByRef oFileData() As Byte, ByRef FileDataLength As Integer, ByRef ErrorMsg As String) As Integer
    Const ProcName As String = "ReadFile"
    Dim oFileInfo As System.IO.FileInfo
    Dim oFileStream As System.IO.FileStream

    ReadFile = DB.gnFailure
    ' Cleared first so a failed read reports zero length; the buffer is then sized from the file
    ' length and filled by a single Read call.
    FileDataLength = 0
    On Error GoTo ErrorHandler

    oFileInfo = New System.IO.FileInfo(sPath)
    oFileStream = System.IO.File.Open(sPath, System.IO.FileMode.Open, System.IO.FileAccess.Read)
    ReDim oFileData(oFileInfo.Length - 1)
    oFileStream.Read(oFileData, 0, oFileInfo.Length)
    oFileStream.Close()
    FileDataLength = oFileInfo.Length
    Return (DB.gnSuccess)

ErrorHandler:
    ErrorMsg = "ReadFile('" & sPath & "') failed. " & Err.Description
    Exit Function
  End Function
  Public Function ReadFileText(ByVal sPath As String, ByRef oFileData As String, ByRef ErrorMsg As String) As Integer
    Const ProcName As String = "ReadFileText"
    Dim oStreamReader As System.IO.StreamReader

    ReadFileText = DB.gnFailure
    oFileData = ""
    On Error GoTo ErrorHandler

    oStreamReader = System.IO.File.OpenText(sPath)
    Using oStreamReader
      ' ReadLine drops line terminators, so lines are joined with no separator: a file holding a,
      ' a line break, then b yields ab.
      While oStreamReader.Peek >= 0
        oFileData = oFileData & oStreamReader.ReadLine
      End While
    End Using
    Return (DB.gnSuccess)

ErrorHandler:
    ErrorMsg = "ReadFileText('" & sPath & "') failed. " & Err.Description
    Exit Function
  End Function
  Public Function WriteFileText(ByVal sPath As String, ByRef oFileData As String, ByRef ErrorMsg As String) As Integer
    Const ProcName As String = "WriteFileText"
    Dim oStreamWriter As System.IO.StreamWriter

    WriteFileText = DB.gnFailure

    On Error GoTo ErrorHandler

    ' CreateText overwrites an existing file; leaving the Using block closes the writer, which
    ' flushes the text.
    oStreamWriter = System.IO.File.CreateText(sPath)
    Using oStreamWriter
      oStreamWriter.Write(oFileData)
    End Using
    Return (DB.gnSuccess)

ErrorHandler:
    ErrorMsg = "WriteFileText('" & sPath & "') failed. " & Err.Description
    Exit Function
  End Function
  Public Function AppendFileText(ByVal sPath As String, ByRef oFileData As String, ByRef ErrorMsg As String) As Integer
    Const ProcName As String = "AppendFileText"
    Dim oStreamWriter As System.IO.StreamWriter

    AppendFileText = DB.gnFailure

    On Error GoTo ErrorHandler

    ' AppendText creates the file if it does not exist.
    oStreamWriter = System.IO.File.AppendText(sPath)
    Using oStreamWriter
      oStreamWriter.Write(oFileData)
    End Using
    Return (DB.gnSuccess)

ErrorHandler:
    ErrorMsg = "AppendFileText('" & sPath & "') failed. " & Err.Description
    Exit Function
  End Function

End Module
