Module modDebug

  ''' <summary>
  ''' Appends Message as a line to debug.txt in the current request's folder; any failure, including
  ''' no current request, is silently skipped.
  ''' </summary>
  Public Sub DebugStr(ByVal Message As String)
    On Error Resume Next ' If any errors, just ignore them and skip debugging
    Dim sFileName As String
    Dim oContext As System.Web.HttpContext = System.Web.HttpContext.Current

    sFileName = oContext.Server.MapPath("") & "\debug.txt"

    Dim sw As System.IO.StreamWriter = System.IO.File.AppendText(sFileName)
    sw.WriteLine(Message)
    sw.Flush()
    sw.Close()
  End Sub

End Module
