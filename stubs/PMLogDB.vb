' Stand-in for the outside library PMLogDB (see README): the activity log (table log), written from
' its callers in src/ (Logon, Review, SearchMessage, modLineupFunctions). Each row records the Site
' and UserName set on the object, the action and, where given, the object, reason and workstation.

Namespace PMLogDB

    Public Class clsPMLogDB
        Inherits Global.DB.PMTable

        Public Function Insert(ByVal Action As String) As Integer
            Return Write(Action, "", "", "")
        End Function

        Public Function InsertWkst(ByVal Action As String, ByVal Workstation As String) As Integer
            Return Write(Action, "", "", Workstation)
        End Function

        Public Function ObjectInsert(ByVal Action As String, ByVal O_ID As String) As Integer
            Return Write(Action, O_ID, "", "")
        End Function

        Public Function ObjectInsertWkst(ByVal Action As String, ByVal O_ID As String, ByVal Workstation As String) As Integer
            Return Write(Action, O_ID, "", Workstation)
        End Function

        Public Function ReasonInsert(ByVal Action As String, ByVal Reason As String) As Integer
            Return Write(Action, "", Reason, "")
        End Function

        Public Function ReasonInsertWkst(ByVal Action As String, ByVal Reason As String, ByVal Workstation As String) As Integer
            Return Write(Action, "", Reason, Workstation)
        End Function

        Private Function Write(ByVal Action As String, ByVal O_ID As String, ByVal Reason As String, ByVal Workstation As String) As Integer
            If Len(Action) = 0 Then Return Fail("No action to log.")
            Return Exec("INSERT INTO log ([Site], [UserName], [Action], [O_ID], [Workstation], [Reason]) VALUES (?, ?, ?, ?, ?, ?)",
                        If(Site, ""), If(UserName, ""), Action, If(O_ID, ""), If(Workstation, ""), If(Reason, ""))
        End Function
    End Class

End Namespace
