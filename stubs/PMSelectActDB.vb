' Stand-in for the outside library PMSelectActDB (see README): the click actions of the review and
' lineup windows (table select_actions), written from its caller in src/ (Options).

Namespace PMSelectActDB

    Public Class clsPMSelectActDB
        Inherits Global.DB.PMTable

        ''' <summary>The actions of window Window ("ReviewWindow", "LineupWindow"); Left/Right flag the click lists.</summary>
        Public Function RetrieveByWindow(ByVal Window As String, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Return Query("SELECT [Code], [Description], [Left], [Right], [Menu] FROM select_actions WHERE [Window] = ? ORDER BY [Position], [Code]",
                         Columns, Data, Count, Window)
        End Function
    End Class

End Namespace
