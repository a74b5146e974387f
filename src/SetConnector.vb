Imports interop.ICApiIronCAD

Module SetConnector

#Region " Helper "

    ''' <summary>
    ''' Returns True only when the placement is attached to the start or end, both parts have
    ''' connectors, both indices are 0 or more, and the match succeeds. Only then are the connector
    ''' names written into cPlacement. Every other path returns False.
    ''' </summary>
    Public Function setConnectorPosition(ByVal objMasterShape As Object, ByVal objSlaveShape As Object, ByVal cPlacement As Placement) As Boolean

        Dim bRes As Boolean = False

        ''' Synchronizing IZElements with PowerPack shapes
        ''' shapes and PowerPack shapes are getting out of synch (as when using Undo),
        ''' the two will self-synchronize again as soon as the use moves a shape
        If cPlacement.AttachedToEnd Or cPlacement.AttachedToStart Then

            Dim ZMaster As interop.ICApiIronCAD.IZElement = Utils.XformShapeToIZElement(objMasterShape)
            Dim ZSlave As interop.ICApiIronCAD.IZElement = Utils.XformShapeToIZElement(objSlaveShape)

            Dim lLandingAttachPointID As Long = -1
            Dim lOverDropAttachPointID As Long = -1

            Dim cMasterConnMgr As interop.ICApiIronCAD.IZConnectorMgr = CType(ZMaster, interop.ICApiIronCAD.IZConnectorMgr)
            Dim cSlaveConnMgr As interop.ICApiIronCAD.IZConnectorMgr = CType(ZSlave, interop.ICApiIronCAD.IZConnectorMgr)

            If cMasterConnMgr.GetConnectorsCount > 0 And cSlaveConnMgr.GetConnectorsCount > 0 Then
                If cPlacement.LandingAttachPointIndex > -1 And cPlacement.OverDropAttachPointIndex > -1 Then

                    ''' IDs (not indeces) are used to map the attach points
                    Dim lLandingID As Integer = cSlaveConnMgr.GetConnectorIdByIndex(cPlacement.LandingAttachPointIndex)
                    Dim lOverDropID As Integer = cMasterConnMgr.GetConnectorIdByIndex(cPlacement.OverDropAttachPointIndex)

                    If MatchConnectorPairPosition(cSlaveConnMgr, cMasterConnMgr, lLandingID, lOverDropID) = True Then
                        cPlacement.OverDropAttachPointName = cMasterConnMgr.GetConnectorName(lOverDropID)
                        cPlacement.LandingAttachPointName = cSlaveConnMgr.GetConnectorName(lLandingID)
                        bRes = True
                    Else
                        ''' if connectors name are the same on both Master and Slave
                        ''' we can reach with no result at all this section of code

                    End If
                Else

                End If
            Else

            End If
        Else

        End If

        Return bRes

    End Function

    ''' <summary>
    ''' This is the same matching as setConnectorPosition, without the placement checks and without
    ''' recording names. iIdMaster and iIdSlave are used as connector indices and converted to IDs.
    ''' </summary>
    Public Function AttachElements(ByVal cIZMasterElm As IZElement, ByVal cIZSlaveElm As IZElement, ByVal iIdMaster As Integer, ByVal iIdSlave As Integer) As Boolean

        ' If nothing sets this, it stays False, the Visual Basic default.
        Dim bRes As Boolean

        Dim lLandingAttachPointID As Long = -1
        Dim lOverDropAttachPointID As Long = -1

        Dim cMasterConnMgr As IZConnectorMgr = cIZMasterElm
        Dim cSlaveConnMgr As IZConnectorMgr = cIZSlaveElm

        If cMasterConnMgr.GetConnectorsCount > 0 And cSlaveConnMgr.GetConnectorsCount > 0 Then

            ''' IDs (not indeces) are used to map the attach points
            Dim lLandingID As Integer = cSlaveConnMgr.GetConnectorIdByIndex(iIdSlave)
            Dim lOverDropID As Integer = cMasterConnMgr.GetConnectorIdByIndex(iIdMaster)

            If MatchConnectorPairPosition(cSlaveConnMgr, cMasterConnMgr, lLandingID, lOverDropID) = True Then
                bRes = True
            Else
                ''' if connectors name are the same on both Master and Slave
                ''' we can reach with no result at all this section of code

            End If
        Else

        End If

        Return bRes

    End Function

    ''' <summary>
    ''' Returns True only after the drop is placed, attached, oriented and redrawn. Any exception is
    ''' swallowed, and the function then ends without a Return, so the result is False.
    ''' </summary>
    Private Function MatchConnectorPairPosition(ByVal cDropConnMgr As IZConnectorMgr, ByVal cLandConnMgr As IZConnectorMgr, ByVal lDropConnId As Long, ByVal lLandConnId As Long) As Boolean

        ' For now, this function does not obey the general rules of "connectors", it is called only for slot (slabs holes) and "dobra blaha" wall (SLM)
        Dim oMovedDropScl As IZSceneElement = Nothing
        Dim oSavedPrntSpcDrop As IZMathMatrix = Nothing
        Try
            ' Basically,
            '     we transform (x,y,z) connector UNIT Vectors of both Droping and Landing connectors
            '     into GLOBAL space
            '         then from GLOBAL space in parent space of Droping (FROM)
            '             and from parent space into GLOBAL of Landing (TO)
            ' So what follows is a three-step process:
            ' =====================================
            '
            Dim oDropElem As IZElement = cDropConnMgr
            ' Declares three elements, 0 to 2, all zero. Every vector and point built from it has
            ' its components set explicitly afterwards.
            Dim dPi(2) As Double
            Dim cApp As IZBaseApp = oDropElem.Application
            Dim cMathU As IZMathUtility = cApp

            Dim oDropScl As IZSceneElement = cDropConnMgr
            Dim oLandScl As IZSceneElement = cLandConnMgr
            Dim oReplMatrix As IZMathMatrix = Nothing

            ' start -- unit vectors for quick repository check
            Dim oIZMTLandVx, oIZMTLandVz As IZMathVector
            oIZMTLandVx = Nothing
            oIZMTLandVz = Nothing
            oIZMTLandVx = cMathU.CreateMathVector(dPi)
            oIZMTLandVx.X = 1.0#
            oIZMTLandVx.Y = 0.0#
            oIZMTLandVx.Z = 0.0#

            oIZMTLandVz = cMathU.CreateMathVector(dPi)
            oIZMTLandVz.X = 0.0#
            oIZMTLandVz.Y = 0.0#
            oIZMTLandVz.Z = 1.0#
            ' end  -- unit vectors for quick repository check

            ' get local space and 
            ' parent space of scene element
            ' (this means any transforms up the application/document/scene hierarchy
            Dim oGLblSpcDrop As IZMathMatrix = Nothing
            Dim oPrntSpcDrop As IZMathMatrix = Nothing
            oGLblSpcDrop = oDropScl.GetTransformToGlobal
            oPrntSpcDrop = oDropScl.GetTransformToParent
            oSavedPrntSpcDrop = oPrntSpcDrop.Copy
            Dim oXForm As IZMathMatrix = Nothing
            oXForm = oGLblSpcDrop.Copy
            oXForm.Invert()
            oXForm.MultiplyBy(oPrntSpcDrop)

            ' let's do the same for the to-be-replicated part that's getting
            ' attached to the other one
            ' remember that anchor/position transforms may have changed
            ' since the pre-op capture due to modifications yet applied by
            ' the socket-fixture
            '
            Dim oGLblSpcLand As IZMathMatrix = Nothing
            oGLblSpcLand = oLandScl.GetTransformToGlobal
            oGLblSpcLand.MultiplyBy(oXForm)

            ' for slots and WALL connectors,
            ' we'll first attempt to find reference connectors so the quick,
            ' and see if one has been defined so we can otherwise
            ' apply a transform to the part
            oReplMatrix = cLandConnMgr.GetConnectorTransform(lLandConnId)

            ' Without a landing connector transform, nothing is moved and the result is False.
            If (oReplMatrix Is Nothing) = False Then ' start -- able to retrieve connector transform

                ' transform into global of TO (landing) scene element
                oReplMatrix.MultiplyBy(oGLblSpcLand)

                ' get connector position in GLOBAL coordinates
                Dim oIZMPLand As IZMathPoint
                oIZMPLand = cMathU.CreateMathPoint(dPi)
                oIZMPLand.X = 0.0# : oIZMPLand.Y = 0.0# : oIZMPLand.Z = 0.0#
                ' Transforming the origin gives the landing connector's origin in global
                ' coordinates.
                oIZMPLand.TransformBy(oReplMatrix)

                ' These become the landing connector's X and Z axes in global space, and are
                ' reused later for the flip test.
                oIZMTLandVx.TransformBy(oReplMatrix)
                oIZMTLandVz.TransformBy(oReplMatrix)

                Dim oIZDdrp As IZMathVector
                Dim oIZPSBs As IZMathVector
                oIZDdrp = cMathU.CreateMathVector(dPi)
                oIZDdrp.X = 1.0# : oIZDdrp.Y = 0.0# : oIZDdrp.Z = 0.0#

                oIZPSBs = cMathU.CreateMathVector(dPi)
                oIZPSBs.X = 0.0# : oIZPSBs.Y = 0.0# : oIZPSBs.Z = -1.0#

                Dim oCnPos As IZMathPoint
                oCnPos = cDropConnMgr.GetConnectorPosition(lDropConnId)
                oCnPos.TransformBy(oPrntSpcDrop)
                Dim MCnExit As IZMathMatrix
                MCnExit = cDropConnMgr.GetConnectorTransform(lDropConnId)
                MCnExit.MultiplyBy(oPrntSpcDrop)
                oIZDdrp.TransformBy(MCnExit)
                oIZPSBs.TransformBy(MCnExit)

                ' return math matrix to place object according to scene ajdust offsets and connector definition for drop connector and drop socket
                ' dependent connectors
                Dim oIZTranPos As IZMathMatrix
                ' The drop frame (origin oCnPos, axes -Z and X of its connector) is mapped onto
                ' the landing frame (origin, Z and X). Because the drop's Z is negated, the two
                ' connector Z axes end up opposed.
                oIZTranPos = cMathU.CreateMathMatrixTransformXYZToUVWSystem(oCnPos, oIZPSBs, oIZDdrp, oIZMPLand, oIZMTLandVz, oIZMTLandVx)

                oPrntSpcDrop.MultiplyBy(oIZTranPos)
                ' The drop must be updated after its parent transform changes and before it is
                ' attached.
                oDropScl.SetTransformToParent(oPrntSpcDrop)
                oMovedDropScl = oDropScl

                If oDropElem.Type = eZElementType.Z_ELEMENT_ASSEMBLY Then
                    Dim cIZAssemblyDrop As IZAssembly = oDropElem
                    cIZAssemblyDrop.Update()
                Else
                    ' Any element that is not an assembly is treated as a part. If the cast fails,
                    ' control goes to the Catch and the result is False.
                    Dim cIZUnit As IZPart = oDropElem
                    cIZUnit.Update()
                End If

                Dim cIZLand As IZElement = oLandScl
                Dim cIZDrop As IZElement = oDropScl

                ' We use here the IZElement instead of IZSceneElement, because IRONCAD
                ' will send us a callback on the IZPart::ConnectorFileAttached a event if the element
                ' does no implement the connectors manager
                cLandConnMgr.AttachToConnector(lLandConnId, cIZDrop)

                ''''''' Now verify if Drop element has a monosimmetric connector section
                ' If so, we have to flip the Drop around
                ' In cDropConnMgr.GetConnectorTransform(lDropConnId) Drop connector lDropConnId
                ' should have the X and Y axis parallelle to
                ' the vector parallel to the Land Element length direction
                ' and the cross product Z axis of the Drop connector lDropConnId should have the Drop connector lDropConnId
                ' pointing in the same direction as the cross product of the vectors Cx x Ly = R
                ' The connector section monosimmetric information is stored in the Drop connector > .equiv file

                Dim MLandPos As IZMathMatrix = oDropScl.GetPositionTransform

                Dim bDropPlacemet As Boolean = False

                Dim oIZMTLandX As IZMathVector = Nothing
                oIZMTLandX = cMathU.CreateMathVector(dPi)
                oIZMTLandX.X = 1.0#
                oIZMTLandX.Y = 0.0#
                oIZMTLandX.Z = 0.0#

                Dim oIZMTLandZ As IZMathVector = Nothing
                oIZMTLandZ = cMathU.CreateMathVector(dPi)
                oIZMTLandZ.X = 0.0#
                oIZMTLandZ.Y = 0.0#
                oIZMTLandZ.Z = 1.0#

                oIZMTLandX.TransformBy(MLandPos)  ' works only if the vector is created on the stack
                oIZMTLandZ.TransformBy(MLandPos)  ' works only if the vector is created on the stack

                Dim DLenFac As Double = 0.0#
                DLenFac = oIZMTLandVx.Dot(oIZMTLandX)

                ' The dot product of two unit vectors is the cosine of their angle, so a value
                ' within 1e-5 of -1 means antiparallel. For example, a landing X of (1,0,0) and a
                ' drop X of (-1,0,0) give -1, which sets the extra Z flip.
                If System.Math.Abs(DLenFac + 1.0) < 0.00001 Then
                    bDropPlacemet = True
                End If
                Dim MDropPos As IZMathMatrix = cDropConnMgr.GetConnectorTransform(lDropConnId)

                ' now flip if required
                ' True in case of profiles placed in depth direction
                ' for the moment disabled not to exceed in 
                ' reversing profiles that should lay as they are
                Dim bFlippedAcc As Boolean = False
                If bFlippedAcc = True Then
                    MDropPos.MirrorAboutXYPlane()
                Else
                    Dim cXnormD As IZMathVector
                    cXnormD = cMathU.CreateMathVector(dPi)
                    cXnormD.X = 1.0#
                    cXnormD.Y = 0.0#
                    cXnormD.Z = 0.0#
                    cXnormD.TransformBy(MDropPos)

                    Dim oRefPtDrop As IZMathPoint
                    oRefPtDrop = cMathU.CreateMathPoint(dPi)
                    oRefPtDrop.X = 0.0#
                    oRefPtDrop.Y = 0.0#
                    oRefPtDrop.Z = 0.0#
                    oRefPtDrop.TransformBy(MDropPos)

                    Dim FlipcXnormDVect As IZMathMatrix
                    ' This is a 180 degree turn about the drop connector's X axis, passing through
                    ' the connector origin.
                    FlipcXnormDVect = cMathU.CreateRotationMathMatrixAboutAxis(System.Math.PI, oRefPtDrop, cXnormD)

                    If bDropPlacemet = True Then
                        ' Flip the drop profile of 180 degree

                        Dim cZnormD As IZMathVector = Nothing
                        cZnormD = cMathU.CreateMathVector(dPi)
                        cZnormD.X = 0.0#
                        cZnormD.Y = 0.0#
                        cZnormD.Z = 1.0#

                        cZnormD.TransformBy(MDropPos)
                        Dim FlipcZnormDVect As IZMathMatrix = Nothing
                        FlipcZnormDVect = cMathU.CreateRotationMathMatrixAboutAxis(System.Math.PI, oRefPtDrop, cZnormD)

                        ' If both flips run, two 180 degree turns about perpendicular axes through
                        ' one point equal one 180 degree turn about the third axis. In matrix
                        ' form, diag(1,-1,-1) times diag(-1,-1,1) gives diag(-1,1,-1).
                        MDropPos.MultiplyBy(FlipcZnormDVect)
                    End If

                    MDropPos.MultiplyBy(FlipcXnormDVect)

                End If
                ' The connector transform, flipped as required, becomes the drop's anchor
                ' transform.
                oDropScl.SetAnchorTransform(MDropPos)

                Dim oDoc As IZSceneDoc = oDropElem.OwningDoc
                oDoc.Redraw()

                Return True
            Else
                ' unable to use anchor transform
                ' as calculated for connector-based
                ' placement
            End If
        Catch ex As System.Exception
            ' might have no connectors defined,
            ' means we don't look for anchor transform
            ' we simply apply a different placement reference
            ' If the drop was already moved, put it back where it was.
            If oMovedDropScl IsNot Nothing Then
                oMovedDropScl.SetTransformToParent(oSavedPrntSpcDrop)
            End If
        End Try

    End Function

#End Region

End Module
