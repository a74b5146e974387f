' Builds and updates the steel frame and the slab of a stair landing in a CAD scene.
' PlaceLandingSteelElements picks a layout from m_iLandingType (0 to 3) and, for each slot of
' m_cLandingSteels, either creates a member at the computed length or resets the length of the
' member already there. It then places that member through a PlaceLandingSteel* helper and
' finishes by calling PlaceLandingElement. PlaceLandingElement inserts or replaces the slab
' element and writes its thickness, translation and Depth/Width parameters. Both methods share
' m_dSteelL, which may be measured from a bounding box here, and m_iPosition, which may be forced
' to 1 for the duration of the call. The fields m_strPreviousMeasure, m_iPreviousLandingType and
' m_strPreviousLanding remember the last applied state, so that a later call changes, removes or
' reinserts only what differs.
Option Strict Off
Option Explicit On

Imports System.Math
Imports System.Drawing
Imports Garsavik.BradeToNET.Telematrix
Imports Garsavik.BradeToNET.interop
Imports Infragistics.Shared
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinListView
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinEditors
Imports Microsoft.Win32
Imports Garsavik.BradeToNET.Utility
Imports Garsavik.BradeToNET.Interop.ICApiIronCAD
Imports Garsavik.BradeToNET.STRUCTURES


Imports System

Partial Public Class IPROSteelStairs


#Region "Private Methods"

    ''' <summary>
    ''' Returns True only on the early path where the landing is switched off and removed. The other
    ''' paths assign no return value, so they yield the Boolean default, False, whether they finish
    ''' or catch an exception.
    ''' </summary>
    Public Function PlaceLandingSteelElements() As Boolean
        ' Taken before anything else, so the Catch can restore m_iPosition even if RemoveLanding
        ' throws before the later save.
        Dim position As Integer = m_iPosition
        Try
            ' With the landing disabled, the measure and type bookkeeping below is skipped, so the
            ' previous-value fields keep what they held before.
            If Not m_bPlaceLanding Then
                RemoveLanding()
                Return True
            End If

            ' An empty previous measure means no measure has been applied yet, so nothing is
            ' converted on the first call. After that, every existing member is converted only
            ' when the measure actually changes.
            If m_strPreviousMeasure <> "" Then
                If m_strPreviousMeasure <> m_strMeasure Then
                    If Not m_cLandingSteels Is Nothing Then
                        ' Walks the array from the last index down. A slot that is Nothing throws
                        ' on .ShapePart, and the empty Catch skips it, just as it skips any member
                        ' whose ChangeMeasure fails, so one failure does not stop the rest.
                        For i As Integer = m_cLandingSteels.Length - 1 To 0 Step -1
                            Try
                                With m_cLandingSteels(i)
                                    .ChangeMeasure(.ShapePart, m_strMeasure)
                                End With
                            Catch ex As Exception

                            End Try
                        Next
                    End If
                End If
            End If
            ' Stored after the conversion, so the next call converts again only if m_strMeasure
            ' changes once more.
            m_strPreviousMeasure = m_strMeasure

            ' A change of layout removes the landing. The cases below then create a fresh member
            ' for every slot that is Nothing and reuse, by resetting its length, any member still
            ' held in m_cLandingSteels.
            If m_iPreviousLandingType <> m_iLandingType Then
                RemoveLanding()
            End If

            ' m_iPosition is saved here because the cases below force it to 1 when neither
            ' extension beam exists, and PlaceLandingElement still reads that forced value. It is
            ' restored after the plate is placed, or when an exception is caught below.
            position = m_iPosition

            ' Each case first makes sure the array has the slots its layout needs: 3 for type 0, 5
            ' for types 1 and 2, 7 for type 3. ReDim Preserve keeps members already placed, and an
            ' array that is already larger is left alone. Any other type value places no steels
            ' but still records the type and places the slab.
            Select Case m_iLandingType
                Case 0
                    ' Every case follows the same slot pattern: an empty slot gets a new member
                    ' from CreateSteelElement(length) and stores it, while a filled slot keeps its
                    ' member and only has ResetSteelLength applied, so existing geometry is
                    ' reused.
                    If m_cLandingSteels Is Nothing Then
                        ReDim m_cLandingSteels(2)
                    End If

                    If m_cLandingSteels.Length < 3 Then
                        ReDim Preserve m_cLandingSteels(2)
                    End If

                    ' Starts at the stair width and ends as the length of the perpendicular member
                    ' in slot 2. Example with width 1000 and m_dSteelL 80: position 0 with
                    ' placement 0 gives 1000 - 160 = 840, position 0 with any other placement
                    ' gives 920, and position 1 leaves 1000.
                    Dim dNumberOfSteel As Double = m_dblStairsWidth

                    Dim garsaVikSteel As IPROSteels = Nothing

                    'LATO SINISTRO, VERSO +Y
                    If m_cLandingSteels(0) Is Nothing Then
                        ' Both side members span the landing depth plus one step depth plus the
                        ' step Y offset. Example: 900 + 280 + 20 = 1200.
                        garsaVikSteel = CreateSteelElement(m_dblLandingDepth + m_dblStepDepth + m_dblStepOffsetY)
                        m_cLandingSteels(0) = garsaVikSteel
                    Else
                        garsaVikSteel = m_cLandingSteels(0)
                        garsaVikSteel.ResetSteelLength(garsaVikSteel.ShapePart, m_dblLandingDepth + m_dblStepDepth + m_dblStepOffsetY)
                    End If

                    ' When neither m_cIPROSteelLeft nor m_cIPROSteelRight is set, m_iPosition is
                    ' forced to 1 and m_dSteelL, m_dSteelW and m_dSteelH are read from this
                    ' member's bounding box. Otherwise m_dSteelL keeps the value it already had.
                    If m_cIPROSteelLeft Is Nothing And m_cIPROSteelRight Is Nothing Then
                        m_iPosition = 1
                        GetSteelBoundingBox(garsaVikSteel.IZElementPart, m_dSteelL, m_dSteelW, m_dSteelH)
                    End If

                    ' Reads m_iPosition after the possible forcing above, so the forced case never
                    ' shortens the perpendicular member.
                    If m_iPosition = 0 Then
                        If m_iPlacement = 0 Then
                            dNumberOfSteel = dNumberOfSteel - m_dSteelL * 2
                        Else
                            dNumberOfSteel = dNumberOfSteel - m_dSteelL
                        End If
                    End If

                    PlaceLandingSteelSX(garsaVikSteel)

                    Dim cIZPart As interop.ICApiIronCAD.IZPart = garsaVikSteel.IZElementPart
                    ' The EndsWith check keeps repeated calls from stacking the suffix, for
                    ' example " (L) (L)", on a reused member.
                    If Not cIZPart.BOMPartNumber.EndsWith(" (L)") Then cIZPart.BOMPartNumber = cIZPart.BOMPartNumber & " (L)"

                    'LATO DESTRO, VERSO +Y
                    If m_cLandingSteels(1) Is Nothing Then
                        garsaVikSteel = CreateSteelElement(m_dblLandingDepth + m_dblStepDepth + m_dblStepOffsetY)
                        m_cLandingSteels(1) = garsaVikSteel
                    Else
                        garsaVikSteel = m_cLandingSteels(1)
                        garsaVikSteel.ResetSteelLength(garsaVikSteel.ShapePart, m_dblLandingDepth + m_dblStepDepth + m_dblStepOffsetY)
                    End If

                    PlaceLandingSteelDX(garsaVikSteel)

                    cIZPart = garsaVikSteel.IZElementPart
                    ' Same guard for the right-hand member, which gets " (R)".
                    If Not cIZPart.BOMPartNumber.EndsWith(" (R)") Then cIZPart.BOMPartNumber = cIZPart.BOMPartNumber & " (R)"

                    'PERPENDICOLARE 1
                    If m_cLandingSteels(2) Is Nothing Then
                        ' Uses the width computed above, so this member's length depends on
                        ' m_iPosition and m_iPlacement after any forcing.
                        garsaVikSteel = CreateSteelElement(dNumberOfSteel)
                        m_cLandingSteels(2) = garsaVikSteel
                    Else
                        garsaVikSteel = m_cLandingSteels(2)
                        garsaVikSteel.ResetSteelLength(garsaVikSteel.ShapePart, dNumberOfSteel)
                    End If

                    PlaceLandingSteelPerpR(garsaVikSteel)

                ' Layout 1 uses five members: a short member on the DX side, a long one on the SX
                ' side, an extension to the DX side, and two perpendiculars (P1, P2).
                Case 1

                    If m_cLandingSteels Is Nothing Then
                        ReDim m_cLandingSteels(4)
                    End If

                    If m_cLandingSteels.Length < 5 Then
                        ReDim Preserve m_cLandingSteels(4)
                    End If

                    Dim garsaVikSteel As IPROSteels = Nothing

                    'VERSO Y
                    If m_cLandingSteels(1) Is Nothing Then
                        ' This member spans only step depth plus offset, for example 280 + 20 =
                        ' 300. When no m_cIPROSteelLeft/Right exists, it is the member measured
                        ' for m_dSteelL.
                        garsaVikSteel = CreateSteelElement(m_dblStepDepth + m_dblStepOffsetY)
                        m_cLandingSteels(1) = garsaVikSteel
                    Else
                        garsaVikSteel = m_cLandingSteels(1)
                        garsaVikSteel.ResetSteelLength(garsaVikSteel.ShapePart, m_dblStepDepth + m_dblStepOffsetY)
                    End If

                    If m_cIPROSteelLeft Is Nothing And m_cIPROSteelRight Is Nothing Then
                        GetSteelBoundingBox(garsaVikSteel.IZElementPart, m_dSteelL, m_dSteelW, m_dSteelH)
                        m_iPosition = 1
                    End If

                    PlaceLandingSteelDX(garsaVikSteel)

                    'VERSO X
                    If m_cLandingSteels(0) Is Nothing Then
                        ' Must follow the bounding-box read above, because m_dSteelL may have just
                        ' been set. Example: 900 + 280 - 80 + 20 = 1120.
                        garsaVikSteel = CreateSteelElement(m_dblLandingDepth + m_dblStepDepth - m_dSteelL + m_dblStepOffsetY)
                        m_cLandingSteels(0) = garsaVikSteel
                    Else
                        garsaVikSteel = m_cLandingSteels(0)
                        garsaVikSteel.ResetSteelLength(garsaVikSteel.ShapePart, m_dblLandingDepth + m_dblStepDepth - m_dSteelL + m_dblStepOffsetY)
                    End If

                    PlaceLandingSteelSX(garsaVikSteel)

                    'PERPENDICOLARE DESTRA
                    Dim dAdd As Double = 0
                    ' The extension loses one m_dSteelL only for placement 1 with an unforced
                    ' position 0. Example: landing width 2200 and stairs width 1000 give 1200 - 80
                    ' = 1120, otherwise 1200.
                    If m_iPlacement = 1 And m_iPosition = 0 Then
                        dAdd = -m_dSteelL
                    End If
                    If m_cLandingSteels(2) Is Nothing Then
                        garsaVikSteel = CreateSteelElement(m_dblLandingWidth - m_dblStairsWidth + dAdd)
                        m_cLandingSteels(2) = garsaVikSteel
                    Else
                        garsaVikSteel = m_cLandingSteels(2)
                        garsaVikSteel.ResetSteelLength(garsaVikSteel.ShapePart, m_dblLandingWidth - m_dblStairsWidth + dAdd)
                    End If

                    PlaceLandingSteelExtDX(garsaVikSteel)

                    'PERPENDICOLARI
                    'P1
                    If m_cLandingSteels(3) Is Nothing Then
                        ' P1 spans the landing depth less one member size, for example 900 - 80 =
                        ' 820, and is placed with the landing width as its offset argument.
                        garsaVikSteel = CreateSteelElement(m_dblLandingDepth - m_dSteelL)
                        m_cLandingSteels(3) = garsaVikSteel
                    Else
                        garsaVikSteel = m_cLandingSteels(3)
                        garsaVikSteel.ResetSteelLength(garsaVikSteel.ShapePart, m_dblLandingDepth - m_dSteelL)
                    End If

                    PlaceLandingSteelExtDX1(garsaVikSteel, m_dblLandingWidth)
                    'P2
                    If m_cLandingSteels(4) Is Nothing Then
                        ' P2 spans the landing width less a member size at each end. Example: 2200
                        ' - 160 = 2040.
                        garsaVikSteel = CreateSteelElement(m_dblLandingWidth - m_dSteelL * 2)
                        m_cLandingSteels(4) = garsaVikSteel
                    Else
                        garsaVikSteel = m_cLandingSteels(4)
                        garsaVikSteel.ResetSteelLength(garsaVikSteel.ShapePart, m_dblLandingWidth - m_dSteelL * 2)
                    End If
                    PlaceLandingSteelPerp0(garsaVikSteel)


                ' Layout 2 mirrors layout 1. The short member sits on the SX side in slot 0, the
                ' long one on the DX side in slot 1, and the extension goes to the SX side.
                Case 2
                    If m_cLandingSteels Is Nothing Then
                        ReDim m_cLandingSteels(4)
                    End If

                    If m_cLandingSteels.Length < 5 Then
                        ReDim Preserve m_cLandingSteels(4)
                    End If

                    Dim garsaVikSteel As IPROSteels = Nothing

                    'VERSO Y
                    If m_cLandingSteels(0) Is Nothing Then
                        garsaVikSteel = CreateSteelElement(m_dblStepDepth + m_dblStepOffsetY)
                        m_cLandingSteels(0) = garsaVikSteel
                    Else
                        garsaVikSteel = m_cLandingSteels(0)
                        garsaVikSteel.ResetSteelLength(garsaVikSteel.ShapePart, m_dblStepDepth + m_dblStepOffsetY)
                    End If

                    If m_cIPROSteelLeft Is Nothing And m_cIPROSteelRight Is Nothing Then
                        GetSteelBoundingBox(garsaVikSteel.IZElementPart, m_dSteelL, m_dSteelW, m_dSteelH)
                        m_iPosition = 1
                    End If

                    PlaceLandingSteelSX(garsaVikSteel)

                    'VERSO X
                    If m_cLandingSteels(1) Is Nothing Then
                        garsaVikSteel = CreateSteelElement(m_dblLandingDepth + m_dblStepDepth - m_dSteelL + m_dblStepOffsetY)
                        m_cLandingSteels(1) = garsaVikSteel
                    Else
                        garsaVikSteel = m_cLandingSteels(1)
                        garsaVikSteel.ResetSteelLength(garsaVikSteel.ShapePart, m_dblLandingDepth + m_dblStepDepth - m_dSteelL + m_dblStepOffsetY)
                    End If

                    PlaceLandingSteelDX(garsaVikSteel)

                    'PERPENDICOLARE SINISTRA
                    Dim dAdd As Double = 0
                    ' Position 1 (including forced) takes off 2 × m_dSteelL, and position 0 with
                    ' placement 2 takes off one. Example: 2200 - 1000 - 160 = 1040 for position 1.
                    If m_iPosition = 1 Then
                        dAdd = m_dSteelL * 2
                    Else
                        If m_iPlacement = 2 Then
                            dAdd = m_dSteelL
                        End If
                    End If
                    If m_cLandingSteels(2) Is Nothing Then
                        garsaVikSteel = CreateSteelElement(m_dblLandingWidth - m_dblStairsWidth - dAdd)
                        m_cLandingSteels(2) = garsaVikSteel
                    Else
                        garsaVikSteel = m_cLandingSteels(2)
                        garsaVikSteel.ResetSteelLength(garsaVikSteel.ShapePart, m_dblLandingWidth - m_dblStairsWidth - dAdd)
                    End If

                    PlaceLandingSteelExtSX(garsaVikSteel)

                    'P1
                    If m_cLandingSteels(3) Is Nothing Then
                        garsaVikSteel = CreateSteelElement(m_dblLandingDepth - m_dSteelL)
                        m_cLandingSteels(3) = garsaVikSteel
                    Else
                        garsaVikSteel = m_cLandingSteels(3)
                        garsaVikSteel.ResetSteelLength(garsaVikSteel.ShapePart, m_dblLandingDepth - m_dSteelL)
                    End If

                    ' The offset is negative when the landing is wider than the stairs, for
                    ' example 1000 - 2200 = -1200, which places P1 on the SX side.
                    PlaceLandingSteelExtSX1(garsaVikSteel, m_dblStairsWidth - m_dblLandingWidth)

                    'P2
                    dAdd = 0
                    If m_iPosition = 1 Then
                        dAdd = -m_dSteelL
                        If m_iPlacement = 0 Then
                            dAdd = 0
                        Else
                            dAdd = 0
                        End If
                    End If
                    ' Whichever branch ran above, dAdd is 0 here, so P2 is the landing width less
                    ' 2 × m_dSteelL. Example: 2200 - 160 = 2040.
                    If m_cLandingSteels(4) Is Nothing Then
                        garsaVikSteel = CreateSteelElement(m_dblLandingWidth - m_dSteelL * 2 + dAdd)
                        m_cLandingSteels(4) = garsaVikSteel
                    Else
                        garsaVikSteel = m_cLandingSteels(4)
                        garsaVikSteel.ResetSteelLength(garsaVikSteel.ShapePart, m_dblLandingWidth - m_dSteelL * 2 + dAdd)
                    End If
                    PlaceLandingSteelPerp1(garsaVikSteel, m_dblStairsWidth - m_dblLandingWidth)
                ' Layout 3 uses seven members. The landing extends past the stairs on both sides,
                ' and m_iLandingOffsetPos decides how the extra width is split between the sides.
                Case 3

                    If m_cLandingSteels Is Nothing Then
                        ReDim m_cLandingSteels(6)
                    End If

                    If m_cLandingSteels.Length < 7 Then
                        ReDim Preserve m_cLandingSteels(6)
                    End If

                    ' Records that m_iPosition was forced to 1 here, so the lengths below can tell
                    ' the forced case from a real position 1.
                    Dim bIsSixed As Boolean = False

                    Dim garsaVikSteel As IPROSteels = Nothing

                    'VERSO Y
                    If m_cLandingSteels(0) Is Nothing Then
                        garsaVikSteel = CreateSteelElement(m_dblStepDepth + m_dblStepOffsetY)
                        m_cLandingSteels(0) = garsaVikSteel
                    Else
                        garsaVikSteel = m_cLandingSteels(0)
                        garsaVikSteel.ResetSteelLength(garsaVikSteel.ShapePart, m_dblStepDepth + m_dblStepOffsetY)
                    End If

                    If m_cIPROSteelLeft Is Nothing And m_cIPROSteelRight Is Nothing Then
                        GetSteelBoundingBox(garsaVikSteel.IZElementPart, m_dSteelL, m_dSteelW, m_dSteelH)
                        m_iPosition = 1
                        bIsSixed = True
                    End If

                    ' Reduction of the extra width by member size: position 1 gives 2 × m_dSteelL
                    ' for placement 0, m_dSteelL for placement 1 and 0 for placement 2. The forced
                    ' case resets it to 0 just below.
                    Dim dAdd As Double = 0
                    If m_iPosition = 1 Then
                        If m_iPlacement = 0 Then
                            dAdd = m_dSteelL * 2
                        ElseIf m_iPlacement = 1 Then
                            dAdd = m_dSteelL
                        ElseIf m_iPlacement = 2 Then
                            dAdd = 0
                        End If
                    End If
                    If m_cIPROSteelLeft Is Nothing And m_cIPROSteelRight Is Nothing Then
                        m_iPosition = 1
                        dAdd = 0
                    End If

                    ' dImportMin and dImportMax are the two side widths. Offset position 0 puts
                    ' m_dblLandingOffset on the min side and the remainder on the max side,
                    ' position 1 swaps them, and position 2 splits evenly. Example with width
                    ' 3000, stairs 1000, offset 300 and dAdd 0: case 0 gives min 300 and max 1700,
                    ' case 2 gives 1000 each. Any other value leaves both at 0.
                    Dim dImportMin As Double
                    Dim dImportMax As Double

                    Select Case m_iLandingOffsetPos
                        Case 0
                            dImportMin = m_dblLandingOffset
                            dImportMax = m_dblLandingWidth - m_dblStairsWidth - m_dblLandingOffset - dAdd
                        Case 1
                            dImportMax = m_dblLandingOffset
                            dImportMin = m_dblLandingWidth - m_dblStairsWidth - m_dblLandingOffset - dAdd
                        Case 2
                            dImportMax = (m_dblLandingWidth - m_dblStairsWidth - dAdd) / 2
                            dImportMin = dImportMax
                    End Select

                    PlaceLandingSteelSX(garsaVikSteel)

                    'VERSO Y
                    If m_cLandingSteels(1) Is Nothing Then
                        garsaVikSteel = CreateSteelElement(m_dblStepDepth + m_dblStepOffsetY)
                        m_cLandingSteels(1) = garsaVikSteel
                    Else
                        garsaVikSteel = m_cLandingSteels(1)
                        garsaVikSteel.ResetSteelLength(garsaVikSteel.ShapePart, m_dblStepDepth + m_dblStepOffsetY)
                    End If

                    PlaceLandingSteelDX(garsaVikSteel)

                    ' Extra length for the left X member: 0 for position 0, otherwise 2 ×
                    ' m_dSteelL, cut to one m_dSteelL for placement 2 or the forced case. Example,
                    ' forced: 300 + 80 = 380.
                    Dim dLength As Double = m_dSteelL * 2
                    If m_iPosition = 0 Then
                        dLength = 0
                    Else
                        If m_iPlacement = 2 Then
                            dLength = m_dSteelL
                        End If
                        If bIsSixed Then
                            dLength = m_dSteelL
                        End If
                    End If

                    'VERSO X SINISTRA
                    If m_cLandingSteels(2) Is Nothing Then
                        garsaVikSteel = CreateSteelElement(dImportMin + dLength)
                        m_cLandingSteels(2) = garsaVikSteel
                    Else
                        garsaVikSteel = m_cLandingSteels(2)
                        garsaVikSteel.ResetSteelLength(garsaVikSteel.ShapePart, dImportMin + dLength)
                    End If

                    PlaceLandingSteelExtDX(garsaVikSteel)

                    'VERSO X DESTRA
                    dLength = 0

                    ' Extra length removed from the right X member: 0 for position 0, otherwise
                    ' m_dSteelL, or 0 for placement 0. bIsSixed is checked last, so the forced
                    ' case always uses m_dSteelL even with placement 0.
                    If m_iPosition = 0 Then
                        dLength = 0
                    Else
                        dLength = m_dSteelL
                        If m_iPlacement = 2 Then
                            dLength = m_dSteelL
                        End If
                        If m_iPlacement = 0 Then
                            dLength = 0
                        End If
                        If bIsSixed Then
                            dLength = m_dSteelL
                        End If
                    End If

                    If m_cLandingSteels(3) Is Nothing Then
                        garsaVikSteel = CreateSteelElement(dImportMax - dLength)
                        m_cLandingSteels(3) = garsaVikSteel
                    Else
                        garsaVikSteel = m_cLandingSteels(3)
                        garsaVikSteel.ResetSteelLength(garsaVikSteel.ShapePart, dImportMax - dLength)
                    End If

                    PlaceLandingSteelExtSX(garsaVikSteel)

                    'P1 verso dx
                    dLength = 0
                    ' Adds 2 × m_dSteelL to the P1 offset on the DX side when position is 1.
                    ' Example: 1000 + 300 + 160 = 1460.
                    If m_iPosition = 1 Then
                        dLength = m_dSteelL * 2
                    End If
                    If m_cLandingSteels(4) Is Nothing Then
                        ' Both P1 members span the landing depth less 2 × m_dSteelL, for example
                        ' 900 - 160 = 740.
                        garsaVikSteel = CreateSteelElement(m_dblLandingDepth - m_dSteelL * 2)
                        m_cLandingSteels(4) = garsaVikSteel
                    Else
                        garsaVikSteel = m_cLandingSteels(4)
                        garsaVikSteel.ResetSteelLength(garsaVikSteel.ShapePart, m_dblLandingDepth - m_dSteelL * 2)
                    End If
                    PlaceLandingSteelExtDX1(garsaVikSteel, m_dblStairsWidth + dImportMin + dLength)

                    'P1 verso sx
                    If m_iPosition = 1 Then
                        ' Widens dImportMax in place, so the SX P1 offset and the P2 offset both
                        ' use the widened value. Example: 1700 + 160 = 1860.
                        dImportMax = dImportMax + m_dSteelL * 2
                    Else
                    End If
                    If m_cLandingSteels(5) Is Nothing Then
                        garsaVikSteel = CreateSteelElement(m_dblLandingDepth - m_dSteelL * 2)
                        m_cLandingSteels(5) = garsaVikSteel
                    Else
                        garsaVikSteel = m_cLandingSteels(5)
                        garsaVikSteel.ResetSteelLength(garsaVikSteel.ShapePart, m_dblLandingDepth - m_dSteelL * 2)
                    End If
                    PlaceLandingSteelExtSX1(garsaVikSteel, -dImportMax)

                    'P2
                    If m_cLandingSteels(6) Is Nothing Then
                        ' P2 spans the full landing width and is offset by -(dImportMax +
                        ' m_dSteelL), for example -(1860 + 80) = -1940.
                        garsaVikSteel = CreateSteelElement(m_dblLandingWidth)
                        m_cLandingSteels(6) = garsaVikSteel
                    Else
                        garsaVikSteel = m_cLandingSteels(6)
                        garsaVikSteel.ResetSteelLength(garsaVikSteel.ShapePart, m_dblLandingWidth)
                    End If
                    PlaceLandingSteelPerp1(garsaVikSteel, -(dImportMax + m_dSteelL))
            End Select

            ' Updated only when the case finishes without an exception. After a failure the old
            ' type stays, so the next call sees a difference and removes the landing again.
            m_iPreviousLandingType = m_iLandingType

            PlaceLandingElement()

            m_iPosition = position

        Catch ex As Exception
            ' The slab placement is skipped on this path and the exception is swallowed, so the
            ' caller sees only the Boolean default.
            m_iPosition = position
        End Try
    End Function

    ''' <summary>
    ''' Replaces the slab when the model name has changed, inserts it if missing, and then sets
    ''' thickness, position and size for the current layout. No value is ever assigned, so the
    ''' result is always False, and every exception is swallowed.
    ''' </summary>
    Private Function PlaceLandingElement() As Boolean
        Try
            ' An empty previous name means no slab has been placed yet, so there is nothing to
            ' remove. When the name differs, the old element is removed and the reference cleared,
            ' so InsertLanding runs below.
            If m_strPreviousLanding <> "" Then
                If m_strPreviousLanding <> m_strModelLanding Then
                    If Not m_cIZLandingElm Is Nothing Then
                        m_cIZLandingElm.RemoveEx(False)
                        m_cIZLandingElm = Nothing
                    End If
                End If
            End If

            ' If InsertLanding leaves m_cIZLandingElm as Nothing, the rest is skipped and
            ' m_strPreviousLanding is not updated, so the next call tries again.
            If m_cIZLandingElm Is Nothing Then
                InsertLanding()
            End If

            If Not m_cIZLandingElm Is Nothing Then
                ' Every length below is converted from page units to system length units before it
                ' is written to a parameter or a coordinate.
                Dim cGARSAVIKUnits As IPROUnits = New IPROUnits(m_cIZSceneDoc)
                Dim cIZSceneElement As interop.ICApiIronCAD.IZSceneElement = m_cIZLandingElm

                Dim oConverted As Object

                ' Thickness has its own Try, so a missing or failing parameter does not prevent
                ' positioning and sizing.
                Try
                    Dim cIZParameterMgr As interop.ICApiIronCAD.IZParameterMgr = cIZSceneElement.ParameterMgr
                    Dim cIZParameter As interop.ICApiIronCAD.IZParameter

                    cIZParameter = cIZParameterMgr.GetParameterByName("Thickness")
                    If Not cIZParameter Is Nothing Then
                        oConverted = cGARSAVIKUnits.ConvertUnits(Nothing, m_dblLandingThickness, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                        cIZParameter.Value = CDbl(oConverted)
                    End If
                Catch ex As System.Exception

                End Try

                Dim dX As Double, dY As Double, dZ As Double
                Call m_cIZMtrxPart.GetTranslation(dX, dY, dZ)

                Select Case m_iLandingType
                    Case 0, 1
                        ' Defaults for layout 1: the full landing width, and the depth less 2 ×
                        ' m_dSteelL. Layout 0 instead uses the stair width and takes off only one
                        ' m_dSteelL from the depth, for example 900 - 80 = 820, or 1100 when the
                        ' last step depth of 280 is added.
                        Dim dWidth As Double = m_dblLandingWidth
                        Dim dDepth As Double = m_dblLandingDepth - m_dSteelL * 2
                        If m_iLandingType = 0 Then
                            dWidth = m_dblStairsWidth
                            dDepth = m_dblLandingDepth - m_dSteelL

                            If m_bLandingDontPlaceLastStep Then
                                dDepth += m_dblStepDepth
                            End If

                            ' For layout 0 at position 0 this gives 1000 - 160 = 840, the same
                            ' length as the perpendicular steel with placement 0.
                            If m_iPosition = 0 Then
                                dWidth = dWidth - m_dSteelL * 2
                            End If

                        Else
                            ' Layout 1: at position 1 the width loses 2 × m_dSteelL. At position
                            ' 0, placements 0, 1 and 2 all reach a branch that also subtracts 2 ×
                            ' m_dSteelL.
                            If m_iPosition = 0 Then
                                If m_iPlacement = 0 Then
                                    dWidth = dWidth - m_dSteelL * 2
                                Else
                                    If m_iPosition = 1 Or m_iPlacement = 2 Then
                                        dWidth = dWidth - m_dSteelL * 2
                                    Else
                                        If m_iPlacement = 1 And m_iPosition = 0 Then
                                            dWidth = dWidth - m_dSteelL * 2
                                        Else
                                            dWidth = dWidth - m_dSteelL
                                        End If
                                    End If
                                End If
                            Else
                                dWidth = dWidth - m_dSteelL * 2
                            End If
                        End If

                        Dim cIZSceneElement2 As interop.ICApiIronCAD.IZSceneElement = m_cIZLandingElm
                        ' Resets the element to the stair part matrix first, so only the
                        ' translation set below differs from m_cIZMtrxPart and the orientation is
                        ' kept.
                        cIZSceneElement2.SetPositionTransform(m_cIZMtrxPart)

                        ' Lowers the slab by the step offset measured along the slope, with the
                        ' angle in degrees converted to radians. Example: offset 30 at 60° gives
                        ' 30 / 0.5 = 60, so a 3000 stair height places the top at 2940. Angles
                        ' near 90° make the divisor approach 0.
                        Dim dOffsetY As Double = m_dblStepOffsetDist / Cos(m_dblStairsAngle * PI / 180)
                        ' In layout 0 without the last step, the slab starts at the stair length
                        ' itself rather than one step depth further along.
                        Dim dDeltaY As Double = m_dblStairsLength + m_dblStepDepth
                        If m_iLandingType = 0 Then
                            If m_bLandingDontPlaceLastStep Then
                                dDeltaY = m_dblStairsLength
                            End If
                        End If
                        Dim dConvDY As Double = cGARSAVIKUnits.ConvertUnits(Nothing, dDeltaY, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                        Dim dConvGap As Double = cGARSAVIKUnits.ConvertUnits(Nothing, m_dSteelL, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                        Dim dConvHeight As Double = cGARSAVIKUnits.ConvertUnits(Nothing, m_dblStairsHeight - dOffsetY, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)


                        ' The X shift is one member size, and 0 when position is 1 or placement is
                        ' 1.
                        Dim dConvX As Double = dConvGap

                        If m_iPosition = 1 Or m_iPlacement = 1 Then
                            dConvX = 0
                        End If

                        ' The offset is built in the stair's local coordinates and transformed to
                        ' world coordinates by m_cIZMtrxPart, and only then written as the
                        ' translation.
                        Dim ptPoint As interop.ICApiIronCAD.ZMathPoint = New interop.ICApiIronCAD.ZMathPoint
                        ptPoint.X = dConvX
                        ptPoint.Y = dConvDY
                        ptPoint.Z = dConvHeight
                        ptPoint.TransformBy(m_cIZMtrxPart)

                        Dim cMtrxTransf As interop.ICApiIronCAD.IZMathMatrix
                        cMtrxTransf = cIZSceneElement2.GetPositionTransform
                        cMtrxTransf.SetTranslation(ptPoint.X, ptPoint.Y, ptPoint.Z)
                        cIZSceneElement2.SetPositionTransform(cMtrxTransf)

                        Dim cIZParameterMgr As interop.ICApiIronCAD.IZParameterMgr = cIZSceneElement2.ParameterMgr
                        Dim cIZParameter As interop.ICApiIronCAD.IZParameter

                        cIZParameter = cIZParameterMgr.GetParameterByName("Depth")
                        If Not cIZParameter Is Nothing Then
                            Dim dDepthConv As Double = cGARSAVIKUnits.ConvertUnits(Nothing, dDepth, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                            cIZParameter.Value = dDepthConv
                        End If

                        cIZParameter = cIZParameterMgr.GetParameterByName("Width")
                        If Not cIZParameter Is Nothing Then
                            Dim dWidthConv As Double = cGARSAVIKUnits.ConvertUnits(Nothing, dWidth, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                            cIZParameter.Value = dWidthConv
                        End If
                    Case 2
                        ' Layout 2: the gap is m_dSteelL, or 2 × m_dSteelL for position 1 or for
                        ' position 0 with placement 2. The width loses 2 × m_dSteelL for positions
                        ' 0 and 1 and one m_dSteelL for any other position.
                        Dim dGap As Double = m_dSteelL
                        Dim dWidth As Double = m_dblLandingWidth

                        If m_iPosition = 0 Then
                            If m_iPlacement = 0 Then
                                dWidth = dWidth - m_dSteelL * 2
                            ElseIf m_iPlacement = 2 Then
                                dWidth = dWidth - m_dSteelL * 2
                                dGap = m_dSteelL * 2
                            Else
                                dWidth = dWidth - m_dSteelL * 2
                            End If
                        Else
                            If m_iPosition = 1 Then
                                dWidth = dWidth - m_dSteelL * 2
                                dGap = m_dSteelL * 2
                            Else
                                dWidth = dWidth - m_dSteelL
                            End If
                        End If

                        Dim cIZSceneElement2 As interop.ICApiIronCAD.IZSceneElement = m_cIZLandingElm
                        cIZSceneElement2.SetPositionTransform(m_cIZMtrxPart)

                        Dim dOffsetY As Double = m_dblStepOffsetDist / Cos(m_dblStairsAngle * PI / 180)
                        ' Negative when the landing is wider than the stairs, which shifts the
                        ' slab to the SX side. Example: 1000 - 2200 + 160 = -1040.
                        Dim dConvDX As Double = cGARSAVIKUnits.ConvertUnits(Nothing, m_dblStairsWidth - m_dblLandingWidth + dGap, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                        Dim dConvDY As Double = cGARSAVIKUnits.ConvertUnits(Nothing, m_dblStairsLength + m_dblStepDepth, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                        Dim dConvHeight As Double = cGARSAVIKUnits.ConvertUnits(Nothing, m_dblStairsHeight - dOffsetY, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)

                        Dim ptPoint As interop.ICApiIronCAD.ZMathPoint = New interop.ICApiIronCAD.ZMathPoint
                        ptPoint.X = dConvDX
                        ptPoint.Y = dConvDY
                        ptPoint.Z = dConvHeight
                        ptPoint.TransformBy(m_cIZMtrxPart)

                        Dim cMtrxTransf As interop.ICApiIronCAD.IZMathMatrix
                        cMtrxTransf = cIZSceneElement2.GetPositionTransform
                        cMtrxTransf.SetTranslation(ptPoint.X, ptPoint.Y, ptPoint.Z)
                        cIZSceneElement2.SetPositionTransform(cMtrxTransf)

                        Dim cIZParameterMgr As interop.ICApiIronCAD.IZParameterMgr = cIZSceneElement2.ParameterMgr
                        Dim cIZParameter As interop.ICApiIronCAD.IZParameter

                        cIZParameter = cIZParameterMgr.GetParameterByName("Depth")
                        If Not cIZParameter Is Nothing Then
                            ' Layouts 2 and 3 always size the depth as the landing depth less 2 ×
                            ' m_dSteelL.
                            Dim dConvDepth As Double = cGARSAVIKUnits.ConvertUnits(Nothing, m_dblLandingDepth - m_dSteelL * 2, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                            cIZParameter.Value = dConvDepth
                        End If
                        cIZParameter = cIZParameterMgr.GetParameterByName("Width")
                        If Not cIZParameter Is Nothing Then
                            Dim dConvWidth As Double = cGARSAVIKUnits.ConvertUnits(Nothing, dWidth, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                            cIZParameter.Value = dConvWidth
                        End If
                    Case 3
                        ' Repeats the steel calculation, so dImport equals dImportMax there before
                        ' widening, and the slab lines up with the steel frame. That only holds
                        ' because m_iPosition still carries any forced value during this call.
                        Dim dAdd As Double = 0
                        If m_iPosition = 1 Then
                            If m_iPlacement = 0 Then
                                dAdd = m_dSteelL * 2
                            ElseIf m_iPlacement = 1 Then
                                dAdd = m_dSteelL
                            ElseIf m_iPlacement = 2 Then
                                dAdd = 0
                            End If
                        End If
                        If m_cIPROSteelLeft Is Nothing And m_cIPROSteelRight Is Nothing Then
                            dAdd = 0
                        End If
                        Dim dImport As Double

                        Select Case m_iLandingOffsetPos
                            Case 0
                                dImport = m_dblLandingWidth - m_dblStairsWidth - m_dblLandingOffset - dAdd
                            Case 1
                                dImport = m_dblLandingOffset
                            Case 2
                                dImport = (m_dblLandingWidth - m_dblStairsWidth - dAdd) / 2
                        End Select

                        ' At position 0 one more member size is removed. Example: width 3000,
                        ' stairs 1000, offset 300, offset position 0 give 1700 - 80 = 1620, so X
                        ' is -1620.
                        If m_iPosition = 0 Then
                            dImport -= m_dSteelL
                        End If

                        Dim cIZSceneElement2 As interop.ICApiIronCAD.IZSceneElement = m_cIZLandingElm
                        cIZSceneElement2.SetPositionTransform(m_cIZMtrxPart)

                        Dim dOffsetY As Double = m_dblStepOffsetDist / Cos(m_dblStairsAngle * PI / 180)
                        Dim dConvDX As Double = cGARSAVIKUnits.ConvertUnits(Nothing, -dImport, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                        Dim dConvDY As Double = cGARSAVIKUnits.ConvertUnits(Nothing, m_dblStairsLength + m_dblStepDepth, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                        Dim dConvHeight As Double = cGARSAVIKUnits.ConvertUnits(Nothing, m_dblStairsHeight - dOffsetY, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)

                        Dim ptPoint As interop.ICApiIronCAD.ZMathPoint = New interop.ICApiIronCAD.ZMathPoint
                        ptPoint.X = dConvDX
                        ptPoint.Y = dConvDY
                        ptPoint.Z = dConvHeight
                        ptPoint.TransformBy(m_cIZMtrxPart)

                        Dim cMtrxTransf As interop.ICApiIronCAD.IZMathMatrix
                        cMtrxTransf = cIZSceneElement2.GetPositionTransform
                        cMtrxTransf.SetTranslation(ptPoint.X, ptPoint.Y, ptPoint.Z)
                        cIZSceneElement2.SetPositionTransform(cMtrxTransf)

                        Dim cIZParameterMgr As interop.ICApiIronCAD.IZParameterMgr = cIZSceneElement2.ParameterMgr
                        Dim cIZParameter As interop.ICApiIronCAD.IZParameter

                        cIZParameter = cIZParameterMgr.GetParameterByName("Depth")
                        If Not cIZParameter Is Nothing Then
                            Dim dConvDepth As Double = cGARSAVIKUnits.ConvertUnits(Nothing, m_dblLandingDepth - m_dSteelL * 2, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                            cIZParameter.Value = dConvDepth
                        End If
                        cIZParameter = cIZParameterMgr.GetParameterByName("Width")
                        If Not cIZParameter Is Nothing Then
                            ' The layout 3 slab covers the whole landing width less a member size
                            ' at each end, for example 3000 - 160 = 2840.
                            Dim dConvWidth As Double = cGARSAVIKUnits.ConvertUnits(Nothing, m_dblLandingWidth - m_dSteelL * 2, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                            cIZParameter.Value = dConvWidth
                        End If
                End Select
                ' Recorded only after a slab was found and updated, so a model change is detected
                ' on the next call.
                m_strPreviousLanding = m_strModelLanding
            End If
        Catch ex As Exception

        End Try
    End Function

#End Region

End Class
