' Stand-in for the outside library PMFaceCollDB (see README): written from its callers in src/.
' The face collection: saved faces (the cropped face image and the image it was cut from).

Namespace PMFaceCollDB

    Public Class clsPMFaceCollDB
        Inherits Global.DB.PMTable

        ''' <summary>
        ''' Saves a face: the cropped image O_ID with its eye positions and the image IL_ID it was cut
        ''' from; NotGroupable "1"/"True" keeps it out of groups. FaceId gets the face's number.
        ''' </summary>
        Public Function Insert(ByRef FaceId As String, ByVal Description As String, ByVal LeftEyeX As Integer, ByVal LeftEyeY As Integer, ByVal RightEyeX As Integer, ByVal RightEyeY As Integer,
                               ByVal O_ID As String, ByVal IL_ID As String, ByVal NotGroupable As String) As Integer
            Try
                Dim sO_ID As String = PMFRDB.FRCommon.IdText(O_ID, "face image id")
                Dim iNotGroupable As Integer = 0
                If Len(Trim(PMFRDB.FRCommon.Nz(NotGroupable))) > 0 Then
                    iNotGroupable = If(IsNumeric(NotGroupable), If(CInt(NotGroupable) <> 0, 1, 0), If(CBool(NotGroupable), 1, 0))
                End If
                Dim oId As Object = PMFRDB.FRCommon.Scalar(Me, "INSERT INTO face_collection ([Description], [LeftEyeX], [LeftEyeY], [RightEyeX], [RightEyeY], [O_ID], [IL_ID], [NotGroupable], [UserName]) " &
                    "VALUES (?, ?, ?, ?, ?, CAST(? AS uuid), CAST(NULLIF(?, '') AS uuid), ?, ?) RETURNING [FaceId]",
                    PMFRDB.FRCommon.Nz(Description), LeftEyeX, LeftEyeY, RightEyeX, RightEyeY, sO_ID, PMFRDB.FRCommon.OptionalId(IL_ID, "image id"), iNotGroupable,
                    PMFRDB.FRCommon.Nz(UserName))
                FaceId = Text(oId)
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function
    End Class

End Namespace
