' Stand-in for the outside library PMChartDB (see README): written from its callers in src/.
' Chart compare annotations of a probe image against a gallery image within a case.

Namespace PMChartDB

    Public Class clsPMChartDB
        Inherits Global.DB.PMTable

        ''' <summary>
        ''' The saved chart of probe image ProbeO_ID against GalleryO_ID in case SS_ID (0 or 1 row):
        ''' PC_ActId, ProbeAnnotation, GalleryAnnotation, ProbeEyeLocX1/Y1 (right eye), X2/Y2 (left
        ''' eye), the same for the gallery image, DT_Updated.
        ''' </summary>
        Public Function Retrieve(ByVal SS_ID As String, ByVal ProbeO_ID As String, ByVal GalleryO_ID As String, ByRef FieldNames() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Try
                Return Query("SELECT [PC_ActId], [ProbeAnnotation], [GalleryAnnotation], [ProbeEyeLocX1], [ProbeEyeLocY1], [ProbeEyeLocX2], [ProbeEyeLocY2], " &
                             "[GalleryEyeLocX1], [GalleryEyeLocY1], [GalleryEyeLocX2], [GalleryEyeLocY2], [DT_Updated] FROM fr_charts " &
                             "WHERE [SS_ID] = CAST(? AS uuid) AND [ProbeO_ID] = CAST(? AS uuid) AND [GalleryO_ID] = CAST(? AS uuid)", FieldNames, Data, Count,
                             PMFRDB.FRCommon.IdText(SS_ID, "session id"), PMFRDB.FRCommon.IdText(ProbeO_ID, "probe image id"), PMFRDB.FRCommon.IdText(GalleryO_ID, "gallery image id"))
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>Saves the chart of a probe image against a gallery image; PC_ActId gets its id.</summary>
        Public Function InsertUpdate(ByVal SS_ID As String, ByVal ProbeO_ID As String, ByVal GalleryO_ID As String, ByVal ProbeAnnotation As String, ByVal GalleryAnnotation As String,
                                     ByVal ProbeRightEyeX As Integer, ByVal ProbeRightEyeY As Integer, ByVal ProbeLeftEyeX As Integer, ByVal ProbeLeftEyeY As Integer,
                                     ByVal GalleryRightEyeX As Integer, ByVal GalleryRightEyeY As Integer, ByVal GalleryLeftEyeX As Integer, ByVal GalleryLeftEyeY As Integer,
                                     ByRef PC_ActId As String) As Integer
            Try
                Dim oId As Object = PMFRDB.FRCommon.Scalar(Me,
                    "INSERT INTO fr_charts ([SS_ID], [ProbeO_ID], [GalleryO_ID], [ProbeAnnotation], [GalleryAnnotation], [ProbeEyeLocX1], [ProbeEyeLocY1], [ProbeEyeLocX2], [ProbeEyeLocY2], " &
                    "[GalleryEyeLocX1], [GalleryEyeLocY1], [GalleryEyeLocX2], [GalleryEyeLocY2]) VALUES (CAST(? AS uuid), CAST(? AS uuid), CAST(? AS uuid), ?, ?, ?, ?, ?, ?, ?, ?, ?, ?) " &
                    "ON CONFLICT ([SS_ID], [ProbeO_ID], [GalleryO_ID]) DO UPDATE SET [ProbeAnnotation] = EXCLUDED.[ProbeAnnotation], [GalleryAnnotation] = EXCLUDED.[GalleryAnnotation], " &
                    "[ProbeEyeLocX1] = EXCLUDED.[ProbeEyeLocX1], [ProbeEyeLocY1] = EXCLUDED.[ProbeEyeLocY1], [ProbeEyeLocX2] = EXCLUDED.[ProbeEyeLocX2], [ProbeEyeLocY2] = EXCLUDED.[ProbeEyeLocY2], " &
                    "[GalleryEyeLocX1] = EXCLUDED.[GalleryEyeLocX1], [GalleryEyeLocY1] = EXCLUDED.[GalleryEyeLocY1], [GalleryEyeLocX2] = EXCLUDED.[GalleryEyeLocX2], " &
                    "[GalleryEyeLocY2] = EXCLUDED.[GalleryEyeLocY2], [DT_Updated] = now() RETURNING [PC_ActId]",
                    PMFRDB.FRCommon.IdText(SS_ID, "session id"), PMFRDB.FRCommon.IdText(ProbeO_ID, "probe image id"), PMFRDB.FRCommon.IdText(GalleryO_ID, "gallery image id"),
                    PMFRDB.FRCommon.Nz(ProbeAnnotation), PMFRDB.FRCommon.Nz(GalleryAnnotation), ProbeRightEyeX, ProbeRightEyeY, ProbeLeftEyeX, ProbeLeftEyeY,
                    GalleryRightEyeX, GalleryRightEyeY, GalleryLeftEyeX, GalleryLeftEyeY)
                PC_ActId = Text(oId)
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function
    End Class

End Namespace
