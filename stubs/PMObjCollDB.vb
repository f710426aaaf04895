' Stand-in for the outside library PMObjCollDB: lineups and saved searches (object collections,
' table object_collections) with their images (object_collection_instances) and the criteria of a
' saved search (object_collection_criteria). Written from its callers in src/.
Imports System.Data.Odbc

Namespace PMObjCollDB

    Public Class clsPMObjCollDB
        Inherits Global.DB.PMTable

        ' The search tables of PMSearchDB that a saved search is taken from and put back into:
        ' searches ([SearchID] int, [D_ID] uuid) and the search values ([SearchID] int, ...).
        Private Const SearchTable As String = "searches"
        Private Const SearchValuesTable As String = "search_values"

        ' An empty Identifier becomes the next number of the identifier sequence.
        Private Const NewIdentifier As String = "COALESCE(NULLIF(?, ''), CAST(nextval('object_collection_identifier_seq') AS text))"

        ''' <summary>Creates a lineup (Search 0); its id comes back in OC_ID, its identifier (the next number when none is given) in Identifier.</summary>
        Public Function InsertCollEX2(ByRef Identifier As String, ByVal Description As String, ByVal Narrative As String,
                                      ByVal Rows As Integer, ByVal Cols As Integer, ByVal SM_ID As String, ByVal SearchID As Integer,
                                      ByVal Matches As Integer, ByVal Universe As Integer, ByRef OC_ID As String) As Integer
            Dim nRc As Integer = InsertCollection(Identifier, Description, Narrative, Rows, Cols, SM_ID, 0, SearchID, Matches, Universe, Nothing, "", "", Nothing, OC_ID)
            If nRc <> 0 Then Return nRc
            Try
                Identifier = Text(Value("SELECT [Identifier] FROM object_collections WHERE [OC_ID] = CAST(? AS uuid)", Id(OC_ID)))
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>Creates a lineup without search figures; its id comes back in OC_ID.</summary>
        Public Function InsertCollEX(ByVal Identifier As String, ByVal Description As String, ByVal Narrative As String,
                                     ByVal Rows As Integer, ByVal Cols As Integer, ByVal SM_ID As String, ByRef OC_ID As String) As Integer
            Return InsertCollection(Identifier, Description, Narrative, Rows, Cols, SM_ID, 0, 0, 0, 0, Nothing, "", "", Nothing, OC_ID)
        End Function

        ''' <summary>Updates the header of a collection.</summary>
        Public Function UpdateObjCollEX2(ByVal OC_ID As String, ByVal Identifier As String, ByVal Description As String, ByVal Narrative As String,
                                         ByVal Rows As Integer, ByVal Cols As Integer, ByVal SM_ID As String, ByVal SearchID As Integer,
                                         ByVal Matches As Integer, ByVal Universe As Integer) As Integer
            Return ExecOne("UPDATE object_collections SET [Identifier] = " & NewIdentifier & ", [Description] = ?, [Narrative] = ?, " &
                           "[Rows] = ?, [Columns] = ?, [SM_ID] = ?, [SearchID] = ?, [Matches] = ?, [Universe] = ?, [DT_Updated] = now() " &
                           "WHERE [OC_ID] = CAST(? AS uuid)", OC_ID,
                           Str(Identifier), Str(Description), Str(Narrative), Rows, Cols, Str(SM_ID), SearchID, Matches, Universe, Id(OC_ID))
        End Function

        ''' <summary>
        ''' Puts an image at Position of a lineup, replacing the one there. O_ID "" for an inserted
        ''' face (InsertedO_ID). The new instance id comes back in OCI_ID.
        ''' </summary>
        Public Function InsertCollInstExExEx(ByVal O_ID As String, ByVal Position As Integer, ByVal OC_ID As String, ByVal Candidate As Integer,
                                             ByVal X As Integer, ByVal Y As Integer, ByVal Width As Integer, ByVal Height As Integer,
                                             ByVal Rotation As Integer, ByVal Mirror As Integer, ByVal Contrast As Integer, ByVal Brightness As Integer,
                                             ByVal ManipulatedO_ID As String, ByVal InsertedO_ID As String, ByRef OCI_ID As String) As Integer
            If Id(O_ID) Is Nothing And Id(InsertedO_ID) Is Nothing Then Return Fail("No image for lineup position " & Position & ".")
            Dim gId As Guid = Guid.NewGuid()
            Dim nRc As Integer = Transaction(
                New Object() {"DELETE FROM object_collection_instances WHERE [OC_ID] = CAST(? AS uuid) AND [Position] = ?", Id(OC_ID), Position},
                New Object() {"INSERT INTO object_collection_instances ([OCI_ID], [OC_ID], [O_ID], [Position], [Candidate], [X], [Y], [Width], [Height], " &
                              "[Rotation], [Mirror], [Contrast], [Brightness], [ManipulatedO_ID], [InsertedO_ID]) VALUES (CAST(? AS uuid), CAST(? AS uuid), " &
                              "CAST(? AS uuid), ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, CAST(? AS uuid), CAST(? AS uuid))",
                              gId.ToString(), Id(OC_ID), Id(O_ID), Position, Candidate, X, Y, Width, Height, Rotation, Mirror, Contrast, Brightness,
                              Id(ManipulatedO_ID), Id(InsertedO_ID)},
                New Object() {"UPDATE object_collections SET [DT_Updated] = now() WHERE [OC_ID] = CAST(? AS uuid)", Id(OC_ID)})
            If nRc <> 0 Then Return nRc
            OCI_ID = Text(gId)
            Return 0
        End Function

        ''' <summary>Removes the image at Position of a lineup (none there is no error).</summary>
        Public Function DeleteCollInst(ByVal OC_ID As String, ByVal Position As Integer) As Integer
            Return Exec("DELETE FROM object_collection_instances WHERE [OC_ID] = CAST(? AS uuid) AND [Position] = ?", Id(OC_ID), Position)
        End Function

        ''' <summary>Empties a collection: all its images go, the collection stays.</summary>
        Public Function ClearColl(ByVal OC_ID As String) As Integer
            Return Exec("DELETE FROM object_collection_instances WHERE [OC_ID] = CAST(? AS uuid)", Id(OC_ID))
        End Function

        ''' <summary>Deletes a collection with its images and saved criteria.</summary>
        Public Function DeleteCollEX(ByVal OC_ID As String) As Integer
            Return ExecOne("DELETE FROM object_collections WHERE [OC_ID] = CAST(? AS uuid)", OC_ID, Id(OC_ID))
        End Function

        ''' <summary>
        ''' Saves the search SearchID as a collection (Search 1): a new one when OC_ID is "" (its id
        ''' comes back in OC_ID), else the collection OC_ID is updated. The search's records database
        ''' (LastD_ID) and its criteria are kept with it, so that it can be run again later.
        ''' </summary>
        Public Function SaveSearch(ByVal Identifier As String, ByVal Description As String, ByVal Narrative As String,
                                   ByVal Rows As Integer, ByVal Cols As Integer, ByVal SM_ID As String, ByVal SearchID As Integer,
                                   ByVal Matches As Integer, ByVal Universe As Integer, ByVal C_ID As String, ByVal SearchType As String,
                                   ByVal CustomSearch As String, ByRef OC_ID As String) As Integer
            Dim sD_ID As Object = Nothing
            Dim nRc As Integer = SearchD_ID(SearchID, sD_ID)
            If nRc <> 0 Then Return nRc
            If Id(OC_ID) Is Nothing Then
                nRc = InsertCollection(Identifier, Description, Narrative, Rows, Cols, SM_ID, 1, SearchID, Matches, Universe, C_ID, SearchType, CustomSearch, sD_ID, OC_ID)
            Else
                nRc = ExecOne("UPDATE object_collections SET [Identifier] = " & NewIdentifier & ", [Description] = ?, [Narrative] = ?, " &
                              "[Rows] = ?, [Columns] = ?, [SM_ID] = ?, [Search] = 1, [SearchID] = ?, [Matches] = ?, [Universe] = ?, " &
                              "[ImageCategoryID] = CAST(? AS uuid), [SearchType] = ?, [CustomSearchID] = ?, [LastD_ID] = CAST(? AS uuid), " &
                              "[DT_Updated] = now() WHERE [OC_ID] = CAST(? AS uuid)", OC_ID,
                              Str(Identifier), Str(Description), Str(Narrative), Rows, Cols, Str(SM_ID), SearchID, Matches, Universe,
                              Id(C_ID), Str(SearchType), Str(CustomSearch), sD_ID, Id(OC_ID))
            End If
            If nRc <> 0 Then Return nRc
            Return KeepCriteria(OC_ID, SearchID)
        End Function

        ''' <summary>Attaches the search SearchID (figures, category, method, database, criteria) to the collection OC_ID.</summary>
        Public Function AddSearch(ByVal OC_ID As String, ByVal SearchID As Integer, ByVal Matches As Integer, ByVal Universe As Integer,
                                  ByVal C_ID As String, ByVal SearchType As String, ByVal CustomSearch As String) As Integer
            Dim sD_ID As Object = Nothing
            Dim nRc As Integer = SearchD_ID(SearchID, sD_ID)
            If nRc <> 0 Then Return nRc
            nRc = ExecOne("UPDATE object_collections SET [SearchID] = ?, [Matches] = ?, [Universe] = ?, [ImageCategoryID] = CAST(? AS uuid), " &
                          "[SearchType] = ?, [CustomSearchID] = ?, [LastD_ID] = CAST(? AS uuid), [DT_Updated] = now() WHERE [OC_ID] = CAST(? AS uuid)", OC_ID,
                          SearchID, Matches, Universe, Id(C_ID), Str(SearchType), Str(CustomSearch), sD_ID, Id(OC_ID))
            If nRc <> 0 Then Return nRc
            Return KeepCriteria(OC_ID, SearchID)
        End Function

        ''' <summary>
        ''' Puts the criteria kept with the saved search OC_ID into the (new) search SearchID,
        ''' replacing any it has.
        ''' </summary>
        Public Function SearchCriteriaRetrieve(ByVal SearchID As String, ByRef OC_ID As String) As Integer
            Try
                If Value("SELECT COUNT(*) FROM object_collections WHERE [OC_ID] = CAST(? AS uuid)", Id(OC_ID)) = 0 Then
                    Return Fail("No object collection for OC_ID: " & OC_ID)
                End If
                Dim nSearchID As Integer = CInt(SearchID)
                If Value("SELECT COUNT(*) FROM object_collection_criteria WHERE [OC_ID] = CAST(? AS uuid)", Id(OC_ID)) = 0 Then Return 0
                Dim sColumns As String = ""
                Dim sSelect As String = ""
                For Each sName As String In SearchValueColumns()
                    Dim sQuoted As String = """" & sName.Replace("""", """""") & """"
                    sColumns &= IIf(sColumns = "", "", ", ") & sQuoted
                    sSelect &= IIf(sSelect = "", "", ", ") & "r." & sQuoted
                Next
                Using oConn As OdbcConnection = Connect()
                    Using oTx As OdbcTransaction = oConn.BeginTransaction()
                        Dim oDelete As New OdbcCommand("DELETE FROM " & SearchValuesTable & " WHERE ""SearchID"" = ?", oConn, oTx)
                        oDelete.Parameters.Add(New OdbcParameter("", nSearchID))
                        oDelete.ExecuteNonQuery()
                        Dim oInsert As New OdbcCommand("INSERT INTO " & SearchValuesTable & " (" & sColumns & ") SELECT " & sSelect &
                                                       " FROM object_collection_criteria k, jsonb_populate_record(NULL::" & SearchValuesTable &
                                                       ", k.""Row"" || jsonb_build_object('SearchID', CAST(? AS int))) r" &
                                                       " WHERE k.""OC_ID"" = CAST(? AS uuid)", oConn, oTx)
                        oInsert.Parameters.Add(New OdbcParameter("", nSearchID))
                        oInsert.Parameters.Add(New OdbcParameter("", Id(OC_ID)))
                        oInsert.ExecuteNonQuery()
                        oTx.Commit()
                    End Using
                End Using
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>
        ''' One collection: OC_ID, Identifier, Description, Narrative, Rows, Columns, SM_ID,
        ''' SearchModeDesc, Search, ImageCategoryID, SearchType, CustomSearchID, LastD_ID, SearchID,
        ''' Matches, Universe, UserName, DT_Created. SearchModeDesc is the method the saved search ran
        ''' by (the caller passes it on as the search method); it equals SearchType.
        ''' </summary>
        Public Function RetrieveByOC_ID(ByVal OC_ID As String, ByRef Columns() As String, ByRef Data() As String, ByRef Rows As Integer) As Integer
            Return Query("SELECT [OC_ID], [Identifier], [Description], [Narrative], [Rows], [Columns], [SM_ID], [SearchType] AS [SearchModeDesc], " &
                         "[Search], [ImageCategoryID], [SearchType], [CustomSearchID], [LastD_ID], [SearchID], [Matches], [Universe], " &
                         "[UserName], [DT_Created] FROM object_collections WHERE [OC_ID] = CAST(? AS uuid)", Columns, Data, Rows, Id(OC_ID))
        End Function

        ''' <summary>The images of a collection in position order (O_ID "" for an inserted face).</summary>
        Public Function RetrieveObjCollInstEx(ByVal OC_ID As String, ByRef Columns() As String, ByRef Data() As String, ByRef Rows As Integer) As Integer
            Return Query("SELECT [OCI_ID], [O_ID], [Id], [Position], [Candidate], [X], [Y], [Width], [Height], [Rotation], [Mirror], " &
                         "[Contrast], [Brightness], [ManipulatedO_ID], [InsertedO_ID] FROM object_collection_instances " &
                         "WHERE [OC_ID] = CAST(? AS uuid) ORDER BY [Position]", Columns, Data, Rows, Id(OC_ID))
        End Function

        Private Function InsertCollection(ByVal Identifier As String, ByVal Description As String, ByVal Narrative As String,
                                          ByVal Rows As Integer, ByVal Cols As Integer, ByVal SM_ID As String, ByVal Search As Integer,
                                          ByVal SearchID As Integer, ByVal Matches As Integer, ByVal Universe As Integer, ByVal C_ID As String,
                                          ByVal SearchType As String, ByVal CustomSearch As String, ByVal LastD_ID As Object, ByRef OC_ID As String) As Integer
            Dim gId As Guid = Guid.NewGuid()
            Dim nRc As Integer = Exec("INSERT INTO object_collections ([OC_ID], [Identifier], [Description], [Narrative], [Rows], [Columns], [SM_ID], " &
                                      "[Search], [SearchID], [Matches], [Universe], [ImageCategoryID], [SearchType], [CustomSearchID], [LastD_ID], " &
                                      "[Site], [UserName]) VALUES (CAST(? AS uuid), " & NewIdentifier & ", ?, ?, ?, ?, ?, ?, ?, ?, ?, " &
                                      "CAST(? AS uuid), ?, ?, CAST(? AS uuid), ?, ?)",
                                      gId.ToString(), Str(Identifier), Str(Description), Str(Narrative), Rows, Cols, Str(SM_ID), Search,
                                      SearchID, Matches, Universe, Id(C_ID), Str(SearchType), Str(CustomSearch), LastD_ID, Str(Site), Str(UserName))
            If nRc <> 0 Then Return nRc
            OC_ID = Text(gId)
            Return 0
        End Function

        ' Runs a statement that must touch a row of collection OC_ID.
        Private Function ExecOne(ByVal Sql As String, ByVal OC_ID As String, ByVal ParamArray Args() As Object) As Integer
            Try
                Using oConn As OdbcConnection = Connect()
                    If Command(oConn, Sql, Args).ExecuteNonQuery() = 0 Then Return Fail("No object collection for OC_ID: " & OC_ID)
                End Using
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ' Runs statements {sql, args...} in one transaction.
        Private Function Transaction(ByVal ParamArray Statements As Object()()) As Integer
            Try
                Using oConn As OdbcConnection = Connect()
                    Using oTx As OdbcTransaction = oConn.BeginTransaction()
                        For Each oStatement As Object() In Statements
                            Dim oArgs(oStatement.Length - 2) As Object
                            Array.Copy(oStatement, 1, oArgs, 0, oArgs.Length)
                            Dim oCmd As OdbcCommand = Command(oConn, CStr(oStatement(0)), oArgs)
                            oCmd.Transaction = oTx
                            oCmd.ExecuteNonQuery()
                        Next
                        oTx.Commit()
                    End Using
                End Using
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ' The records database of search SearchID (Nothing for search 0 or an unknown search).
        Private Function SearchD_ID(ByVal SearchID As Integer, ByRef D_ID As Object) As Integer
            D_ID = Nothing
            If SearchID = 0 Then Return 0
            Try
                If Value("SELECT to_regclass(?)", SearchTable) Is Nothing Then Return Fail("Saving a search needs the table " & SearchTable & " (PMSearchDB).")
                Dim oValue As Object = Value("SELECT CAST([D_ID] AS text) FROM " & SearchTable & " WHERE [SearchID] = ?", SearchID)
                If oValue IsNot Nothing Then D_ID = CStr(oValue)
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ' Keeps a copy of the criteria (search value rows) of search SearchID with collection OC_ID.
        Private Function KeepCriteria(ByVal OC_ID As String, ByVal SearchID As Integer) As Integer
            If SearchID = 0 Then Return Exec("DELETE FROM object_collection_criteria WHERE [OC_ID] = CAST(? AS uuid)", Id(OC_ID))
            Try
                If Value("SELECT to_regclass(?)", SearchValuesTable) Is Nothing Then Return Fail("Saving a search needs the table " & SearchValuesTable & " (PMSearchDB).")
            Catch ex As Exception
                Return Fail(ex)
            End Try
            Return Transaction(
                New Object() {"DELETE FROM object_collection_criteria WHERE [OC_ID] = CAST(? AS uuid)", Id(OC_ID)},
                New Object() {"INSERT INTO object_collection_criteria ([OC_ID], [Row]) SELECT CAST(? AS uuid), to_jsonb(v) FROM " &
                              SearchValuesTable & " v WHERE v.[SearchID] = ?", Id(OC_ID), SearchID})
        End Function

        ' The columns of the search values table that an insert fills (not those numbered by the database).
        Private Function SearchValueColumns() As List(Of String)
            Dim saCols() As String = Nothing, saData() As String = Nothing, nRows As Integer
            If Query("SELECT column_name FROM information_schema.columns WHERE table_schema = current_schema() AND table_name = ? " &
                     "AND COALESCE(column_default, '') NOT LIKE 'nextval(%' AND is_identity = 'NO' AND is_generated = 'NEVER' " &
                     "ORDER BY ordinal_position", saCols, saData, nRows, SearchValuesTable) <> 0 Then
                Throw New Exception(LastError)
            End If
            If nRows = 0 Then Throw New Exception("The table " & SearchValuesTable & " (PMSearchDB) is missing.")
            Return New List(Of String)(saData)
        End Function

        Private Shared Function Id(ByVal Value As String) As Object
            Return Global.PMObjectDB.ObjectData.Id(Value)
        End Function

        Private Shared Function Str(ByVal Value As Object) As String
            Return Global.PMObjectDB.ObjectData.Str(Value)
        End Function
    End Class

End Namespace
