Imports System.Math
Imports EI = IronCADCOMInterop
Imports ICA = interop.ICApiIronCAD

Partial Public Class IPRONewTrimExtend

#Region "Private methods which perform actions in IC"


    ''' <summary>
    ''' Function that given a solitd steel part, 
    ''' its first or last end and a point of the solid, 
    ''' provides the displacement of the anchor to be maintained
    ''' the point on the first or last extremes of the solid 
    ''' without considerig the anchor point of the solid
    ''' Note that the old function getAnchorDisplacement instead, 
    ''' supposed that the anchor is in one of the extremes of the solid, but
    ''' this is not true in case of circtular pipe
    ''' </summary>
    ''' <param name="objSteelPart">object ironcad steel part</param>
    ''' <param name="cIntPoint">start or end point of the sketch to touch with the solid
    ''' do not make a precise calculation: anchor is anyway in a bounding box into the solid and can be 
    ''' strictly more distant from the IntPoint</param>
    ''' <returns>Return anchor displacement </returns>
    ''' <remarks>geometric datas are expressed in steel part parent coordinates</remarks>
    Private Function getAnchorDisplacementRespectIntersection(ByVal objSteelPart As Object, ByVal cIntPoint As ICAOCommon.ICVector4d) As ICAOCommon.ICVector4d
        Dim mIZElem As ICA.IZElement
        Dim iCATransform As ICA.IZSceneElement
        Dim mIZTransfToGlob As ICA.IZMathMatrix
        Dim dX As Double
        Dim dY As Double
        Dim dZ As Double
        Dim cAnchorPoint As ICAOCommon.ICVector4d
        Dim oIPROUnits As IPROUnits

        ' The transform is read from the part's element. The returned anchor is therefore in
        ' global coordinates, not those of the part's parent.
        mIZElem = Utils.XformShapeToIZElement(objSteelPart)
        iCATransform = mIZElem
        mIZTransfToGlob = iCATransform.GetTransformToGlobal()
        'anchor in global coordinates
        mIZTransfToGlob.GetTranslation(dX, dY, dZ)
        'set anchor to the origin
        cAnchorPoint = New ICAOCommon.ICVector4d()
        oIPROUnits = New IPROUnits(mIZElem)
        ' The translation comes back in system length units and is converted to page units,
        ' because cIntPoint is subtracted from it with no conversion. Both must therefore be in
        ' page units for the difference to mean anything.
        cAnchorPoint.X = oIPROUnits.ConvertUnits(Nothing, dX, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, IPROUnits.ICUnit.UNIT_PAGEUNITS)
        cAnchorPoint.Y = oIPROUnits.ConvertUnits(Nothing, dY, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, IPROUnits.ICUnit.UNIT_PAGEUNITS)
        cAnchorPoint.Z = oIPROUnits.ConvertUnits(Nothing, dZ, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, IPROUnits.ICUnit.UNIT_PAGEUNITS)
        'translate the anchor of -intersection point
        'original coordinates of the anchor - Intersection point
        cAnchorPoint.SubtractVector(cIntPoint)
        ' The result is anchor minus cIntPoint, so it points from the given point to the anchor.
        ' Callers add it to a point to move that point onto the anchor.
        Return cAnchorPoint
    End Function

    ''' <summary>
    ''' Reads length, width and height of the first size box of the shape. COM collections here are
    ''' 1-based, so Item(1) is the first component.
    ''' </summary>
    Private Sub GetSizeBox(ByVal objISHape As Object, ByRef dl As Double, ByRef dW As Double, ByRef dH As Double)


        Dim objCmp As Object
        objCmp = objISHape.Components(EI.EyeShapeComponentTypes.triSizeBox).Item(1)
        dl = objCmp.Variable(EI.EyeSizeboxComponentVariables.triLength).Value
        dW = objCmp.Variable(EI.EyeSizeboxComponentVariables.triWidth).Value
        dH = objCmp.Variable(EI.EyeSizeboxComponentVariables.triHeight).Value


    End Sub

    ''' <summary>
    ''' Function that adjust the steel part length in 
    ''' order that the point of one end touch the 
    ''' intersection point
    ''' </summary>
    ''' <param name="objSteelPart">Steel part object to adjust length</param>
    ''' <param name="iEndToTrim">index of the End to Trim (0 first end, 1 last end)</param>
    ''' <param name="cStartSteel">Coordinates of the start extreme point of the steel</param>
    ''' <param name="cEndSteel">Coordinates of the end extreme point of the steel</param>
    ''' <param name="cIntPoint">Coordinates of the intersection point</param>
    ''' <param name="dDist">Trimming Distance to adjust in m</param>
    ''' <remarks>geometric data are expressed in steel part parent coordinates 
    ''' dDist is exprimed for voumation reason in meters
    ''' </remarks>
    Private Sub AdjustSteelLength(ByVal objSteelPart As Object, _
                               ByVal iEndToTrim As Integer, _
                               ByVal cStartSteel As ICAOCommon.ICVector4d, _
                               ByVal cEndSteel As ICAOCommon.ICVector4d, _
                               ByVal cIntPoint As ICAOCommon.ICVector4d, _
                               ByVal dDist As Double)

        Dim objISteel As Object 'iron cad interop
        Dim cAnchorPointDisplacement As ICAOCommon.ICVector4d 'displacement of the anchor point respect to the origin
        Dim cAnchorPoint As ICAOCommon.ICVector4d 'coordinates of the anchor point respect to the parent of the end panel
        Dim dX As Double, dY As Double, dZ As Double 'anchor coordinates for the steel part, respect to its parent coordinate system
        Dim cAnchorPointRespectParentSP As ICAOCommon.ICVector4d 'anchor coordinate for steel part
        Dim cIntPointRespectParentSolid As ICAOCommon.ICVector4d 'intersection point coordinate respect to the parent of the solid
        Dim mSolidParentMtrx As ICAOCommon.ICMatrix4d 'Xfrom matrix of the parent solid 
        Dim objSolid As Object 'iron cad interop for the solid

        'end of the solid of the new part to translate in order 
        'that the point on the relative surface touch the point of the profile
        objISteel = GetIShapeSteel(objSteelPart)
        If objISteel Is Nothing Then
            Exit Sub
        End If

        'converts the intersection point respect the parent of the solid
        cIntPointRespectParentSolid = convertPointToParent(objSteelPart, cIntPoint)
        'get the Xform matrix to refer points of the parent solid
        mSolidParentMtrx = Utils.GetGlobalMtrxOfShape(objSteelPart)

        'get the coordinates of the anchor point with respect to the parent 
        'of the end panel

        objSolid = GetIShapeSteel(objSteelPart)

        'Apply to the anchor the resize of the solid
        Utils.GetShapePosition(objSolid, dX, dY, dZ)

        'z of anchor is related to the referecne system reported
        'from the basic postion 


        'point of the anchor 
        cAnchorPoint = New ICAOCommon.ICVector4d
        ' Only dZ of the solid position is used. The anchor is taken on the solid's own axis at
        ' that height, then carried to global and then to the part's parent coordinates.
        cAnchorPoint.SetPosition(0, 0, dZ)

        'global coordinates anchor point 
        cAnchorPoint = mSolidParentMtrx.MultiplyByPoint(cAnchorPoint)
        'anchor point respect to the parent coordinate of the part
        cAnchorPointRespectParentSP = convertPointToParent(objSteelPart, cAnchorPoint)

        'translation to apply to all parent coordinates
        cAnchorPointDisplacement = New ICAOCommon.ICVector4d
        ' The displacement is start-of-steel minus anchor. Subtracting it from the intersection
        ' point below places the part so that its start, not its anchor, lands on the
        ' intersection.
        cAnchorPointDisplacement.SetPosition(cStartSteel.X - cAnchorPointRespectParentSP.X, cStartSteel.Y - cAnchorPointRespectParentSP.Y, cStartSteel.Z - cAnchorPointRespectParentSP.Z)

        'translate the anchor of -intersection point
        cIntPointRespectParentSolid.SetPosition(cIntPointRespectParentSolid.X - cAnchorPointDisplacement.X, _
                                                cIntPointRespectParentSolid.Y - cAnchorPointDisplacement.Y, _
                                                cIntPointRespectParentSolid.Z - cAnchorPointDisplacement.Z)

        'sets new length value of the steel solid
        If iEndToTrim = 0 Then

            'saves components position of the component at the end to calculate parameters
            'and makes sizebox's child children of the solid
            Dim mSolidParentToSizeboxMtrx As ICAOCommon.ICMatrix4d = Nothing
            ' mObjEndCutsPositions(i) is filled at the same index as mObjEndCuts(i). The reapply
            ' loop below relies on that pairing. If GetEndCuts returns Nothing, the positions stay
            ' Nothing and both loops are skipped.
            Dim mObjEndCuts() As Object, mObjEndCutsPositions() As ICAOCommon.ICVector4d = Nothing
            Dim cEndPosition As ICAOCommon.ICVector4d
            Dim dCEndSizeboxRespectComponentsX As Double, dCEndSizeboxRespectComponentsY As Double, dCEndSizeboxRespectComponentsZ As Double
            Dim iEndIndex As Integer = 0
            mObjEndCuts = GetEndCuts(objSteelPart, 1)
            If Not mObjEndCuts Is Nothing Then
                Dim iCt As Integer
                For iCt = 0 To mObjEndCuts.Length - 1
                    Dim iShape As New ICAOCommon.ICShape
                    iShape.Shape = mObjEndCuts(iCt)
                    Dim mParentToSizeboxMtrx As ICAOCommon.ICMatrix4d = iShape.PositionTransform
                    iShape = New ICAOCommon.ICShape
                    iShape.Shape = objSteelPart
                    mSolidParentToSizeboxMtrx = iShape.SizeboxToParentTransform
                    ' Composes the cut's position transform with the part's sizebox-to-parent
                    ' transform and keeps only the translation. The cut's orientation is not
                    ' stored, and only its position is set again later. This must run before the
                    ' part is moved or resized below, otherwise the positions would already
                    ' reflect the new geometry.
                    mParentToSizeboxMtrx.MultiplySelfByMatrix(mSolidParentToSizeboxMtrx)
                    mParentToSizeboxMtrx.GetTranslation(dCEndSizeboxRespectComponentsX, dCEndSizeboxRespectComponentsY, dCEndSizeboxRespectComponentsZ)
                    cEndPosition = New ICAOCommon.ICVector4d
                    cEndPosition.SetPosition(dCEndSizeboxRespectComponentsX, dCEndSizeboxRespectComponentsY, dCEndSizeboxRespectComponentsZ)
                    Array.Resize(mObjEndCutsPositions, iEndIndex + 1)
                    mObjEndCutsPositions(iEndIndex) = cEndPosition
                    iEndIndex += 1
                Next
            End If
            'now also for the other end
            Dim mObjOtherEndCuts() As Object, mOtherObjEndCutsPositions() As ICAOCommon.ICVector4d = Nothing
            Dim cOtherEndPosition As ICAOCommon.ICVector4d
            Dim dOtherCEndSizeboxRespectComponentsX As Double, dOtherCEndSizeboxRespectComponentsY As Double, dOtherCEndSizeboxRespectComponentsZ As Double
            Dim iOtherEndIndex As Integer = 0
            ' Index 1 and index 0 select the two ends. Cuts at both ends are recorded because
            ' moving the part and changing its height shifts everything fixed to it, not only the
            ' trimmed end.
            mObjOtherEndCuts = GetEndCuts(objSteelPart, 0)
            If Not mObjOtherEndCuts Is Nothing Then
                Dim iCt As Integer
                For iCt = 0 To mObjOtherEndCuts.Length - 1
                    Dim iShape As New ICAOCommon.ICShape
                    iShape.Shape = mObjOtherEndCuts(iCt)
                    Dim mParentToSizeboxMtrx As ICAOCommon.ICMatrix4d = iShape.PositionTransform
                    iShape = New ICAOCommon.ICShape
                    iShape.Shape = objSteelPart
                    mSolidParentToSizeboxMtrx = iShape.SizeboxToParentTransform
                    mParentToSizeboxMtrx.MultiplySelfByMatrix(mSolidParentToSizeboxMtrx)
                    mParentToSizeboxMtrx.GetTranslation(dOtherCEndSizeboxRespectComponentsX, dOtherCEndSizeboxRespectComponentsY, dOtherCEndSizeboxRespectComponentsZ)
                    cOtherEndPosition = New ICAOCommon.ICVector4d
                    cOtherEndPosition.SetPosition(dOtherCEndSizeboxRespectComponentsX, dOtherCEndSizeboxRespectComponentsY, dOtherCEndSizeboxRespectComponentsZ)
                    Array.Resize(mOtherObjEndCutsPositions, iOtherEndIndex + 1)
                    mOtherObjEndCutsPositions(iOtherEndIndex) = cOtherEndPosition
                    iOtherEndIndex += 1
                Next
            End If

            'impose translation and sizebox of the solid
            Dim dLength As Double
            ' Measured from the intersection to the far end, which stays fixed while the first end
            ' is trimmed or extended.
            dLength = Utils.CalcPointDistance(cIntPoint, cEndSteel)

            Dim objPosition As Object
            objPosition = objISteel.Components(EI.EyeShapeComponentTypes.triPosition).Item(1)
            ' The solid is set back by dDist along its local Z. The height below grows by the same
            ' dDist, so the extra length is added at the trimmed end.
            objPosition.Variable(EI.EyePositionAndAnchorComponentVariables.triZ).Value = -dDist

            Utils.SetShapePosition(objSteelPart, cIntPointRespectParentSolid.X, cIntPointRespectParentSolid.Y, cIntPointRespectParentSolid.Z)

            ' The anchor is reset to the origin after the position is set, so the new position
            ' refers to the reset anchor.
            Utils.SetShapeAnchorPosition(objSteelPart, 0, 0, 0)
            Dim ptMidY As Object
            ptMidY = objISteel.Components(EI.EyeShapeComponentTypes.triSizeBox).Item(1)
            ' Example: intersection to end 2.0, dDist 0.05, displacement length 0.1 gives height
            ' 2.15.
            ptMidY.Variable(EI.EyeSizeboxComponentVariables.triHeight).Value = dLength + dDist + cAnchorPointDisplacement.Length

            'reapplys end cuts
            If Not mObjEndCuts Is Nothing Then
                Dim mShape As New ICAOCommon.ICShape
                mShape.Shape = objSteelPart
                mSolidParentToSizeboxMtrx = mShape.SizeboxToParentTransform()
                ' The inverse of the updated sizebox-to-parent transform maps each stored point
                ' back into the part's new frame. This is what keeps existing cuts where they were
                ' after the resize.
                mSolidParentToSizeboxMtrx.Invert()
                Dim i As Integer
                For i = 0 To mObjEndCuts.Length - 1
                    Dim myVector As ICAOCommon.ICVector4d
                    myVector = mObjEndCutsPositions(i) 'center of sizebox
                    cEndPosition = mSolidParentToSizeboxMtrx.MultiplyByPoint(myVector)
                    Utils.SetShapePosition(mObjEndCuts(i), cEndPosition.X, cEndPosition.Y, cEndPosition.Z)
                Next i
            End If

            If Not mObjOtherEndCuts Is Nothing Then
                Dim mShape As New ICAOCommon.ICShape
                mShape.Shape = objSteelPart
                mSolidParentToSizeboxMtrx = mShape.SizeboxToParentTransform()
                mSolidParentToSizeboxMtrx.Invert()
                Dim i As Integer
                For i = 0 To mObjOtherEndCuts.Length - 1
                    Dim myVector As ICAOCommon.ICVector4d
                    myVector = mOtherObjEndCutsPositions(i) 'center of sizebox
                    cOtherEndPosition = mSolidParentToSizeboxMtrx.MultiplyByPoint(myVector)
                    Utils.SetShapePosition(mObjOtherEndCuts(i), cOtherEndPosition.X, cOtherEndPosition.Y, cOtherEndPosition.Z)
                Next i
            End If
        Else
            'calculate length and adds offset distance
            Dim dLength As Double
            dLength = Utils.CalcPointDistance(cStartSteel, cIntPoint)
            Dim objPosition As Object
            objPosition = objISteel.Components(EI.EyeShapeComponentTypes.triPosition).Item(1)
            ' Only the height changes on this end. The part is not moved and end cuts are not
            ' re-placed. Example: start to intersection 3.0, dDist 0.05, displacement length 0.1
            ' gives 3.15.
            dLength = dLength + dDist + cAnchorPointDisplacement.Length
            Dim ptMidY As Object
            ptMidY = objISteel.Components(EI.EyeShapeComponentTypes.triSizeBox).Item(1)
            ptMidY.Variable(EI.EyeSizeboxComponentVariables.triHeight).Value = dLength
        End If
    End Sub

    ''' <summary>
    ''' Function that adjust the steel part length in 
    ''' order that the point of one end touch the 
    ''' intersection point
    ''' </summary>
    ''' <param name="objSteelPart">Steel part object to adjust length</param>
    ''' <param name="iEndToTrim">index of the End to Trim (0 first end, 1 last end)</param>
    ''' <param name="cStartSteel">Coordinates of the start extreme point of the steel</param>
    ''' <param name="cEndSteel">Coordinates of the end extreme point of the steel</param>
    ''' <param name="cIntPoint">Coordinates of the intersection point</param>
    ''' <param name="dDist">Trimming Distance to adjust in m
    ''' </param>
    ''' <remarks>geometric datas are expressed in steel part parent coordinates 
    ''' dDist is exprimed for vougation reason in meters
    ''' </remarks>
    Private Sub AdjustSteelLengthWithTolerance(ByVal objSteelPart As Object, _
                                               ByVal iEndToTrim As Integer, _
                                               ByVal cStartSteel As ICAOCommon.ICVector4d, _
                                               ByVal cEndSteel As ICAOCommon.ICVector4d,
                                               ByVal cIntPoint As ICAOCommon.ICVector4d,
                                               ByVal dDist As Double)

        Dim objISteel As Object 'iron cad interop
        Dim cAnchorPointDisplacement As ICAOCommon.ICVector4d 'displacement of the anchor point respect to the origin


        objISteel = GetIShapeSteel(objSteelPart)
        If objISteel Is Nothing Then
            Exit Sub
        End If


        '#######NOTE#######
        'cIntPoint is related originally distance of the shorter sketch
        'so adjust the center of the profile that will replace the "shorter" one after
        'translating of the proper offset quantities 
        '(the total toll applied is (dll1 + dStToll) + dll2
        'In this way we perform the proper translation required on the interseciton by extends

        'get the versor in direction of the steel 
        'direction fron start to end "steel point"
        Dim cDirVector As New ICAOCommon.ICVector4d
        'calculates the direction vector
        'direction vector (Normalize returns only the unitary vector)
        cDirVector.SetPositionFromPoints(cStartSteel.X, cEndSteel.X, cStartSteel.Y, cEndSteel.Y, cStartSteel.Z, cEndSteel.Z)
        ' The direction runs from cStartSteel to cEndSteel. Positive tolerances therefore move the
        ' point inward at both ends: forward at the first end, backward at the last.
        cDirVector.Normalize()


        'get the offset toll and apply the translation
        'get the toll applied
        If iEndToTrim = 0 Then
            ' Val returns 0 for a missing or non-numeric setting, so an unset tolerance leaves the
            ' point unchanged. The values are read from the VB registry settings of the
            ' application on every call.
            Dim dllOff1 As Double = Val(GetSetting("IronPROXT-Steels", "Dialog", "StartToll", CStr(0)))
            'translate the initial point of dllOff1 related to the direction Vector
            'ex if dllOff1 = 0.075 the center is translated of 7.5 cm towards the increasing 
            'direction of the start point, otherwise toward its decrease
            cIntPoint.MoveAlongVector(cDirVector, dllOff1)
        Else
            ' Example: EndToll 0.02 moves the point 0.02 toward cStartSteel, so a 3.0 span becomes
            ' 2.98 before dDist is added.
            Dim dllOff2 As Double = Val(GetSetting("IronPROXT-Steels", "Dialog", "EndToll", CStr(0)))
            'translate the initial point of dllOff2 in the opposite direction of the direction Versor
            cIntPoint.MoveAlongVector(cDirVector, -dllOff2)
        End If

        'end of the solid of the new part to translate in order 
        'that the point on the relative surface touch the point of the profile
        If iEndToTrim = 0 Then

            'don't translate the frist end of a round pipe
            cAnchorPointDisplacement = getAnchorDisplacementRespectIntersection(objSteelPart, cStartSteel)

            'cIntPoint has still its original coodinates, translate it from the anchor ones
            cIntPoint.AddVector(cAnchorPointDisplacement)

            ' Here cIntPoint has already been shifted by the tolerance and by the anchor
            ' displacement. The conversion must follow both shifts.
            Dim cIntPointRespectParentSolid As ICAOCommon.ICVector4d 'intersection point coordinate respect to the parent of the solid
            'convert the anchor one respect to the solid parent
            cIntPointRespectParentSolid = convertPointToParent(objSteelPart, cIntPoint)


            'saves components position of the component at the end to calculate parameters
            'and makes sizebox's child children of the solid
            Dim mSolidParentToSizeboxMtrx As ICAOCommon.ICMatrix4d = Nothing
            Dim mObjEndCuts() As Object, mObjEndCutsPositions() As ICAOCommon.ICVector4d = Nothing
            Dim cEndPosition As ICAOCommon.ICVector4d
            Dim dCEndSizeboxRespectComponentsX As Double, dCEndSizeboxRespectComponentsY As Double, dCEndSizeboxRespectComponentsZ As Double
            Dim iEndIndex As Integer = 0
            mObjEndCuts = GetEndCuts(objSteelPart, 1)
            If Not mObjEndCuts Is Nothing Then
                Dim iCt As Integer
                For iCt = 0 To mObjEndCuts.Length - 1
                    Dim iShape As New ICAOCommon.ICShape
                    iShape.Shape = mObjEndCuts(iCt)
                    Dim mParentToSizeboxMtrx As ICAOCommon.ICMatrix4d = iShape.PositionTransform
                    iShape = New ICAOCommon.ICShape
                    iShape.Shape = objSteelPart
                    mSolidParentToSizeboxMtrx = iShape.SizeboxToParentTransform
                    mParentToSizeboxMtrx.MultiplySelfByMatrix(mSolidParentToSizeboxMtrx)
                    mParentToSizeboxMtrx.GetTranslation(dCEndSizeboxRespectComponentsX, dCEndSizeboxRespectComponentsY, dCEndSizeboxRespectComponentsZ)
                    cEndPosition = New ICAOCommon.ICVector4d
                    cEndPosition.SetPosition(dCEndSizeboxRespectComponentsX, dCEndSizeboxRespectComponentsY, dCEndSizeboxRespectComponentsZ)
                    Array.Resize(mObjEndCutsPositions, iEndIndex + 1)
                    mObjEndCutsPositions(iEndIndex) = cEndPosition
                    iEndIndex += 1
                Next
            End If
            'now also for the other end
            Dim mObjOtherEndCuts() As Object, mOtherObjEndCutsPositions() As ICAOCommon.ICVector4d = Nothing
            Dim cOtherEndPosition As ICAOCommon.ICVector4d
            Dim dOtherCEndSizeboxRespectComponentsX As Double, dOtherCEndSizeboxRespectComponentsY As Double, dOtherCEndSizeboxRespectComponentsZ As Double
            Dim iOtherEndIndex As Integer = 0
            mObjOtherEndCuts = GetEndCuts(objSteelPart, 0)
            If Not mObjOtherEndCuts Is Nothing Then
                Dim iCt As Integer
                For iCt = 0 To mObjOtherEndCuts.Length - 1
                    Dim iShape As New ICAOCommon.ICShape
                    iShape.Shape = mObjOtherEndCuts(iCt)
                    Dim mParentToSizeboxMtrx As ICAOCommon.ICMatrix4d = iShape.PositionTransform
                    iShape = New ICAOCommon.ICShape
                    iShape.Shape = objSteelPart
                    mSolidParentToSizeboxMtrx = iShape.SizeboxToParentTransform
                    mParentToSizeboxMtrx.MultiplySelfByMatrix(mSolidParentToSizeboxMtrx)
                    mParentToSizeboxMtrx.GetTranslation(dOtherCEndSizeboxRespectComponentsX, dOtherCEndSizeboxRespectComponentsY, dOtherCEndSizeboxRespectComponentsZ)
                    cOtherEndPosition = New ICAOCommon.ICVector4d
                    cOtherEndPosition.SetPosition(dOtherCEndSizeboxRespectComponentsX, dOtherCEndSizeboxRespectComponentsY, dOtherCEndSizeboxRespectComponentsZ)
                    Array.Resize(mOtherObjEndCutsPositions, iOtherEndIndex + 1)
                    mOtherObjEndCutsPositions(iOtherEndIndex) = cOtherEndPosition
                    iOtherEndIndex += 1
                Next
            End If


            'impose translation and sizebox of the solid
            Dim dLength As Double
            ' The distance is taken from the shifted point, so the anchor displacement is already
            ' included. For this reason the height below does not add
            ' cAnchorPointDisplacement.Length a second time, unlike AdjustSteelLength.
            dLength = Utils.CalcPointDistance(cIntPoint, cEndSteel)

            Dim objPosition As Object
            objPosition = objISteel.Components(EI.EyeShapeComponentTypes.triPosition).Item(1)
            objPosition.Variable(EI.EyePositionAndAnchorComponentVariables.triZ).Value = -dDist

            Utils.SetShapePosition(objSteelPart, cIntPointRespectParentSolid.X, cIntPointRespectParentSolid.Y, cIntPointRespectParentSolid.Z)
            Utils.SetShapeAnchorPosition(objSteelPart, 0, 0, 0)
            Dim ptMidY As Object
            ptMidY = objISteel.Components(EI.EyeShapeComponentTypes.triSizeBox).Item(1)
            ' Example: shifted point to end 2.1, dDist 0.05 gives height 2.15.
            ptMidY.Variable(EI.EyeSizeboxComponentVariables.triHeight).Value = dLength + dDist

            'reapplys end cuts
            If Not mObjEndCuts Is Nothing Then
                Dim mShape As New ICAOCommon.ICShape
                mShape.Shape = objSteelPart
                mSolidParentToSizeboxMtrx = mShape.SizeboxToParentTransform()
                mSolidParentToSizeboxMtrx.Invert()
                Dim i As Integer
                For i = 0 To mObjEndCuts.Length - 1
                    Dim myVector As ICAOCommon.ICVector4d
                    myVector = mObjEndCutsPositions(i) 'center of sizebox
                    cEndPosition = mSolidParentToSizeboxMtrx.MultiplyByPoint(myVector)
                    Utils.SetShapePosition(mObjEndCuts(i), cEndPosition.X, cEndPosition.Y, cEndPosition.Z)
                Next i
            End If
            If Not mObjOtherEndCuts Is Nothing Then
                Dim mShape As New ICAOCommon.ICShape
                mShape.Shape = objSteelPart
                mSolidParentToSizeboxMtrx = mShape.SizeboxToParentTransform()
                mSolidParentToSizeboxMtrx.Invert()
                Dim i As Integer
                For i = 0 To mObjOtherEndCuts.Length - 1
                    Dim myVector As ICAOCommon.ICVector4d
                    myVector = mOtherObjEndCutsPositions(i) 'center of sizebox
                    cOtherEndPosition = mSolidParentToSizeboxMtrx.MultiplyByPoint(myVector)
                    Utils.SetShapePosition(mObjOtherEndCuts(i), cOtherEndPosition.X, cOtherEndPosition.Y, cOtherEndPosition.Z)
                Next i
            End If
        Else
            'calculate length and adds offset distance
            Dim dLength As Double
            ' cIntPoint was moved back by EndToll above. This length therefore already excludes
            ' that tolerance.
            dLength = Utils.CalcPointDistance(cStartSteel, cIntPoint)
            Dim objPosition As Object
            objPosition = objISteel.Components(EI.EyeShapeComponentTypes.triPosition).Item(1)
            dLength = dLength + dDist
            Dim ptMidY As Object
            ptMidY = objISteel.Components(EI.EyeShapeComponentTypes.triSizeBox).Item(1)
            ptMidY.Variable(EI.EyeSizeboxComponentVariables.triHeight).Value = dLength
        End If
    End Sub

    ''' <summary>
    ''' Function that set the Taper in extreme
    ''' </summary>
    ''' <param name="objPart">Solic object part</param>
    ''' <param name="iOrientation">Angle orientation of cut (deg)</param>
    ''' <param name="dAngle">Angle of cut (deg)</param>
    Private Sub setStartTaperReshape(ByVal objPart As Object, ByVal iOrientation As Double, ByVal dAngle As Double)
        Dim pjtSolid As Object = Nothing

        ' A Nothing part does nothing. A Nothing entry in the list stops the loop, leaving later
        ' solids unchanged.
        If Not (objPart Is Nothing) Then
            Dim pjtProfileComp As Object
            Dim mArray As ArrayList = Utils.GetIShapeSteels(objPart)
            Dim i As Integer
            For i = 0 To mArray.Count - 1
                pjtSolid = CObj(mArray.Item(i))
                If pjtSolid Is Nothing Then Exit Sub

                pjtProfileComp = pjtSolid.Components(EI.EyeShapeComponentTypes.triSweep).Item(1)
                ' The start end is mapped to the bottom draft plane. The angle is stored negated,
                ' so a positive dAngle is written as a negative draft. The extreme flag is set to
                ' 1 together with it.
                pjtProfileComp.Variable(EI.EyeSolidComponentVariables.triDraftPlaneBottom).Value = -dAngle
                pjtProfileComp.Variable(EI.EyeSolidComponentVariables.triDraftPlaneOrientBottom).Value = iOrientation
                pjtProfileComp.Variable(EI.EyeSolidComponentVariables.triFaceExtremeForBottomTaper).Value = 1
                ' Regenerates each solid after its start taper values are set.
                pjtSolid.update()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Function that set the Taper in extreme
    ''' </summary>
    ''' <param name="objPart">Solic object part</param>
    ''' <param name="iOrientation">Angle orientation of cut (deg)</param>
    ''' <param name="dAngle">Angle of cut (deg)</param>
    Private Sub setEndTaperReshape(ByVal objPart As Object, ByVal iOrientation As Double, ByVal dAngle As Double)
        Dim pjtSolid As Object = Nothing
        If Not (objPart Is Nothing) Then
            Dim pjtProfileComp As Object
            Dim mArray As ArrayList = Utils.GetIShapeSteels(objPart)
            Dim i As Integer
            For i = 0 To mArray.Count - 1
                pjtSolid = CObj(mArray.Item(i))
                If pjtSolid Is Nothing Then Exit Sub

                pjtProfileComp = pjtSolid.Components(EI.EyeShapeComponentTypes.triSweep).Item(1)
                ' The end is mapped to the top draft plane, with the same negation and flag as the
                ' start taper.
                pjtProfileComp.Variable(EI.EyeSolidComponentVariables.triDraftPlaneTop).Value = -dAngle
                pjtProfileComp.Variable(EI.EyeSolidComponentVariables.triDraftPlaneOrientTop).Value = iOrientation
                pjtProfileComp.Variable(EI.EyeSolidComponentVariables.triFaceExtremeForTopTaper).Value = 1
            Next
        End If
    End Sub


#End Region

#Region "Private Methods that do not modify the IC"

    ''' <summary>
    ''' Returns the end of the part that must be extended
    ''' </summary>
    ''' <returns>
    ''' 0 if the longer part is that has to be elaborated starting from the first end,
    ''' 1 if the longer part is that has to be elaborated starting from the last end
    ''' </returns>
    Private Function GetEndToElaborate(ByVal ptIntersection As ICAOCommon.ICVector4d, ByVal ptStartSteel As ICAOCommon.ICVector4d, ByVal ptEndSteel As ICAOCommon.ICVector4d) As Integer
        Dim distStart As Double
        Dim distEnd As Double
        distStart = Utils.CalcPointDistance(ptIntersection, ptStartSteel)
        distEnd = Utils.CalcPointDistance(ptIntersection, ptEndSteel)
        ' Returns the end nearer the intersection. Equal distances return 1. Example: distStart
        ' 0.4, distEnd 2.6 returns 0.
        If distStart < distEnd Then
            Return 0
        Else
            Return 1
        End If
    End Function

    Private Function CalcBisector(ByVal cStart1 As ICAOCommon.ICVector4d, ByVal cEnd1 As ICAOCommon.ICVector4d, _
                                  ByVal cStart2 As ICAOCommon.ICVector4d, ByVal cEnd2 As ICAOCommon.ICVector4d, _
                                  ByVal cIntersection As ICAOCommon.ICVector4d) As ICAOCommon.ICVector4d

        Dim cDirVector1 As New ICAOCommon.ICVector4d
        Dim cDirVector2 As New ICAOCommon.ICVector4d

        ' Each direction points from the profile end nearer the intersection toward the farther
        ' end, that is, away from the intersection along the profile. Flipping either one would
        ' put the result on the outer bisector.
        If GetEndToElaborate(cIntersection, cStart1, cEnd1) = 0 Then
            cDirVector1.SetPositionFromPoints(cStart1.X, cEnd1.X, cStart1.Y, cEnd1.Y, cStart1.Z, cEnd1.Z)
        Else
            cDirVector1.SetPositionFromPoints(cEnd1.X, cStart1.X, cEnd1.Y, cStart1.Y, cEnd1.Z, cStart1.Z)
        End If
        cDirVector1.Normalize()


        If GetEndToElaborate(cIntersection, cStart2, cEnd2) = 0 Then
            cDirVector2.SetPositionFromPoints(cStart2.X, cEnd2.X, cStart2.Y, cEnd2.Y, cStart2.Z, cEnd2.Z)
        Else
            cDirVector2.SetPositionFromPoints(cEnd2.X, cStart2.X, cEnd2.Y, cStart2.Y, cEnd2.Z, cStart2.Z)
        End If
        cDirVector2.Normalize()

        Dim cPoint1 As New ICAOCommon.ICVector4d
        Dim cPoint2 As New ICAOCommon.ICVector4d
        cPoint1.Copy(cIntersection)
        cPoint2.Copy(cIntersection)
        ' The distance 10 only needs to be equal for both points. Its size does not change the
        ' direction of the result.
        cPoint1.MoveAlongVector(cDirVector1, 10.0)
        cPoint2.MoveAlongVector(cDirVector2, 10.0)

        Dim cBisector As New ICAOCommon.ICVector4d
        ' Both points sit the same distance, 10, along unit vectors from the intersection, so
        ' their midpoint lies on the bisector of the angle between the profiles. Example:
        ' intersection (0,0,0) with directions (1,0,0) and (0,1,0) gives points (10,0,0) and
        ' (0,10,0), and the result is (5,5,0). Opposite directions give back the intersection
        ' itself.
        cBisector.SetPosition((cPoint1.X + cPoint2.X) / 2.0, (cPoint1.Y + cPoint2.Y) / 2.0, (cPoint1.Z + cPoint2.Z) / 2.0)
        Return cBisector

    End Function

#End Region

End Class
