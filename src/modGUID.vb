''' <summary>
''' Removes every { and } from a string, so {abc-123} becomes abc-123.
''' </summary>
Module modGUID

  Public Function StripBrackets(ByVal sValue As String) As String
    Dim sReturnValue As String

    sReturnValue = Replace(sValue, "{", "")
    sReturnValue = Replace(sReturnValue, "}", "")
    StripBrackets = sReturnValue
  End Function

End Module
