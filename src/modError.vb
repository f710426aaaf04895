''' <summary>
''' Removes the exact SQL Server ODBC driver prefix from the start of an error message, returning
''' any other message unchanged.
''' </summary>
Module modError

  Public Function StripODBCPrefix(ByVal LastError As String) As String
    Dim sLastError As String

    Const sOBDCPrefix As String = "ERROR: -2147217900 [Microsoft][ODBC SQL Server Driver][SQL Server]"

    If Left(LastError, Len(sOBDCPrefix)) = sOBDCPrefix Then
      sLastError = Mid(LastError, Len(sOBDCPrefix) + 1)
      StripODBCPrefix = sLastError
    Else
      StripODBCPrefix = LastError
    End If
  End Function
End Module
