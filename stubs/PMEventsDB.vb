' Stand-in for the outside library PMEventsDB: writes an event (table events), e.g. an image that
' could not be shown. Written from its callers in src/.

Namespace PMEventsDB

    Public Class clsPMEventsDB
        Inherits Global.DB.PMTable

        ''' <summary>Records Message with the time, site and user.</summary>
        Public Function Insert(ByVal Message As String) As Integer
            Return Exec("INSERT INTO events ([Site], [UserName], [Message]) VALUES (?, ?, ?)",
                        Global.PMObjectDB.ObjectData.Str(Site), Global.PMObjectDB.ObjectData.Str(UserName),
                        Global.PMObjectDB.ObjectData.Str(Message))
        End Function
    End Class

End Namespace
