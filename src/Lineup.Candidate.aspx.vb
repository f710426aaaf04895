' Queues a candidate image for insertion into the lineup panel that the session holds. The panel's
' image collection is keyed by position strings "1", "2", and so on. The new image goes into the
' first deleted slot, or into the next position after the contiguous run of filled slots. The
' braced O_ID is then written to the txtSelectedO_ID hidden field.
Imports PMGlobals.Constants
Imports PMBitmap_Edit.clsBitmap_EditX
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing
Imports FaceFind.PGNCC9SDKClass
Imports FaceFind.PGNCC9IMLib
Imports System.ComponentModel
Imports System.Web
Imports System.Web.Services
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports System.Net.Mail
Imports PhotoManager

Partial Public Class Lineup
    Inherits clsBasePage

#Region " Web Form Designer Generated Code "

#End Region

    ''' <summary>
    ''' Returns 0 on success and 1 on failure, with the reason left in m_LastError. sO_ID arrives
    ''' without braces and is stored wrapped in "{...}".
    ''' </summary>
    Private Function SetupInsertCandidateSimilarLl(ByRef sO_ID As String) As Integer
        Dim oImage As clsLineupImage
        Dim bContinue As Boolean
        Dim iCount As Integer
        Dim lIndex As Long
        Dim iLastPosition As Integer
        Dim sBracedO_ID As String
        Dim oPanelInfo As clsLineupPanelInfo
        Dim iPosition As Integer
        Dim bFoundDeleted As Boolean

        SetupInsertCandidateSimilarLl = 1
        sBracedO_ID = "{" & sO_ID & "}"
        On Error GoTo ErrorHandler

        ' A fresh panel is stored in the session at once, so later calls in the same session see
        ' the same collection.
        If Not Session("LineupPanelInfo") Is Nothing Then
            oPanelInfo = CType(Session("LineupPanelInfo"), clsLineupPanelInfo)
        Else
            oPanelInfo = New clsLineupPanelInfo
            oPanelInfo.TableDef = New clsImageTableDef
            oPanelInfo.CurrentPage = 1
            oPanelInfo.TableDef.Panel = "Lineup"
            oPanelInfo.ImageCollection = New Collection
            Session("LineupPanelInfo") = oPanelInfo
        End If

        iCount = 0
        iLastPosition = 0
        bContinue = True
        bFoundDeleted = False
        lIndex = 0
        ' Walks keys "1", "2", ... in order. iLastPosition only advances while each filled slot
        ' follows the previous one. With slots 1-3 filled and none deleted, the loop ends with
        ' iLastPosition = 3.
        While lIndex < oPanelInfo.ImageCollection.Count And bContinue
            oImage = New clsLineupImage
            ' A missing key raises an error here, which is ignored. oImage stays the empty object
            ' just created, so the Else branch ends the scan.
            On Error Resume Next
            oImage = CType(oPanelInfo.ImageCollection(CStr(lIndex + 1)), clsLineupImage)
            On Error GoTo ErrorHandler
            If Len(oImage.O_ID) > 0 Or Len(oImage.InsertedO_ID) > 0 Then
                ' A slot marked "Delete" stops the scan, and that existing object is reused below
                ' instead of a new one.
                If oImage.Status = "Delete" Then
                    bContinue = False
                    bFoundDeleted = True
                ElseIf lIndex = iLastPosition Then
                    iLastPosition = CInt(lIndex + 1)
                End If
            Else
                bContinue = False
            End If
            lIndex = lIndex + 1
        End While

        ' In the three-filled example, iPosition = 4. If slot 2 were marked "Delete", the scan
        ' would stop with iLastPosition = 1, giving iPosition = 2.
        iPosition = iLastPosition + 1
        If Not bFoundDeleted Then
            oImage = New clsLineupImage
            oImage.OCI_ID = ""
            oImage.O_ID = sBracedO_ID
        End If
        oImage.Status = "Insert"
        oImage.Id = 0
        oImage.Candidate = 0
        oImage.X = 0
        oImage.Y = 0
        oImage.Height = 0
        oImage.Width = 0
        oImage.Rotation = 0
        oImage.Contrast = 0
        oImage.Mirror = 0
        oImage.Brightness = 0
        oImage.ManipulatedO_ID = ""
        oImage.InsertedO_ID = ""
        oImage.Position = iPosition
        ' The key is the position as a string, matching the CStr(lIndex + 1) lookup used by the
        ' scan.
        oPanelInfo.ImageCollection.Add(oImage, CStr(oImage.Position))

        ' oImage is the same object just added to the collection, so these assignments, including
        ' Candidate = 1, change the stored item.
        oImage.O_ID = sBracedO_ID
        oImage.Status = "Insert"
        oImage.Candidate = 1
        oImage.X = 0
        oImage.Y = 0
        oImage.Height = 0
        oImage.Width = 0
        oImage.Rotation = 0
        oImage.Contrast = 0
        oImage.Mirror = 0
        oImage.Brightness = 0
        oImage.ManipulatedO_ID = ""
        oImage.InsertedO_ID = ""

        ' The hidden field carries the braced ID followed by ",Lineup".
        txtSelectedO_ID.Value = sBracedO_ID & ",Lineup"
        SetupInsertCandidateSimilarLl = 0
        Exit Function

' The return value is still 1 here, so callers see failure.
ErrorHandler:
        m_LastError = "SetupInsertCandidateSimilar failed. " & Err.Description
    End Function

End Class
