''' <summary>
''' Return codes and search types the modules and pages share.
''' </summary>
Module modGlobalConstants
    ' GenerateImageTable and the other table builders of modLineupFunctions.
    Public Const TABLE_SUCCESS As Integer = 0
    Public Const TABLE_ERROR As Integer = 1

    ' Not 2: Save_Lineup gives a plug-in's return of 2 its own meaning.
    Public Const SUCCESS As Integer = 0
    Public Const FAILURE As Integer = 1

    ' DataFilter.aspx.
    Public Const Result_Success As Integer = 0
    Public Const Result_Failure As Integer = 1

    ''' <summary>
    ''' clsUserPref.SearchType, as Options.aspx stores it.
    ''' </summary>
    Public Enum SearchTypes
        SQLSearch = 0
        IndexServer = 1000
    End Enum
End Module
