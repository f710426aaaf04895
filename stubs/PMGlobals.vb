' Stand-in for the outside library PMGlobals (see README): the shared constants the code imports
' (PMGlobals.Constants), written from its callers in src/ (Lineup.4).

Namespace PMGlobals

    Public Module Constants
        ''' <summary>The normal (success) return of a call.</summary>
        Public Const gintNORMAL As Integer = 0
    End Module

End Namespace
