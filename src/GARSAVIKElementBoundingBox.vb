' Computes an axis-aligned bounding box for one IronCAD scene element and exposes it as two corner
' points and per-axis extents in page units. CalculateBoundingBox picks a route by element type. A
' part, sheet-metal part or facet part is boxed from its own body or mesh boxes. An assembly or
' unknown element first builds m_cICTransMtrx from its assembly ancestors, then walks its child
' tree through calcAssemblyBoundingBox. That walk widens six shared extreme points through the
' min/max helpers, which also create each extreme on the first part reached. The read-only
' properties reflect the last call that reached its final assignments.
Option Explicit On
Imports System.Math
Imports Microsoft.VisualBasic
Imports ICADApi = interop.ICApiIronCAD

''' <summary>
''' The element is fixed at construction, and repeated CalculateBoundingBox calls reuse and
''' overwrite the same fields. A call that returns False before its final assignments leaves
''' BoundPoint1 and BoundPoint2 as an earlier call set them.
''' </summary>
Public Class GARSAVIKElementBoundingBox
    ''' <summary>
    ''' Element whose box is computed; every branch of CalculateBoundingBox dispatches on its Type
    ''' and reads its transform to global.
    ''' </summary>
    Private m_cIZElement As ICADApi.IZElement

    ''' <summary>
    ''' Applied to every part corner in calcAssemblyBoundingBox. It is set only in the assembly
    ''' branch of CalculateBoundingBox, before the walk starts; the part branches never read it.
    ''' </summary>
    Private m_cICTransMtrx As ICAOCommon.ICMatrix4d

    ''' <summary>
    ''' Extreme points found so far, one per axis direction. Each holds the whole point that reached
    ''' the extreme, not just one coordinate, and the final box takes X from the X extremes, Y from
    ''' the Y extremes and Z from the Z extremes. In the assembly walk they start as Nothing and are
    ''' created by the min/max helpers on the first part.
    ''' </summary>
    Private m_cPXMin As ICAOCommon.ICVector4d
    Private m_cPXMax As ICAOCommon.ICVector4d
    Private m_cPYMin As ICAOCommon.ICVector4d
    Private m_cPYMax As ICAOCommon.ICVector4d
    Private m_cPZMin As ICAOCommon.ICVector4d
    Private m_cPZMax As ICAOCommon.ICVector4d

    ''' <summary>
    ''' Results in page units, replaced by new vectors on each successful calculation and Nothing
    ''' before the first one.
    ''' </summary>
    Private m_cPBound1 As ICAOCommon.ICVector4d
    Private m_cPBound2 As ICAOCommon.ICVector4d

    ''' <summary>
    ''' Copy of the flag passed to CalculateBoundingBox. The part branches map corners to global
    ''' only when it is True, and the assembly branch uses it to decide whether the ancestor
    ''' matrices are inverted and chained.
    ''' </summary>
    Dim m_bUseGlobalCoordinates As Boolean

    ''' <summary>
    ''' Only stores the element; no geometry is read until CalculateBoundingBox runs, so until then
    ''' the bound points are Nothing and the Dist properties throw.
    ''' </summary>
    Public Sub New(ByVal cIZElm As ICADApi.IZElement)
        m_cIZElement = cIZElm
    End Sub

    ''' <summary>
    ''' Corner built from the lower-side extremes; the returned object is the stored field itself.
    ''' </summary>
    Public ReadOnly Property BoundPoint1() As ICAOCommon.ICVector4d
        Get
            Return m_cPBound1
        End Get
    End Property

    Public ReadOnly Property BoundPoint2() As ICAOCommon.ICVector4d
        Get
            Return m_cPBound2
        End Get
    End Property

    ''' <summary>
    ''' Width along X as the absolute difference of the two corners, so their order does not matter:
    ''' corners at X 12 and 4 give 8. It throws while the bound points are still Nothing.
    ''' </summary>
    Public ReadOnly Property DistX() As Double
        Get
            DistX = Abs(m_cPBound2.X - m_cPBound1.X)
        End Get
    End Property

    ''' <summary>
    ''' Same rule as DistX on Y: Y values -3 and 5 give 8.
    ''' </summary>
    Public ReadOnly Property DistY() As Double
        Get
            DistY = Abs(m_cPBound2.Y - m_cPBound1.Y)
        End Get
    End Property

    Public ReadOnly Property DistZ() As Double
        Get
            DistZ = Abs(m_cPBound2.Z - m_cPBound1.Z)
        End Get
    End Property

    ''' <summary>
    ''' Returns True only when the box was computed and stored in BoundPoint1 and BoundPoint2. An
    ''' unsupported element type, a part whose body gives no box, a facet part with no mesh array,
    ''' or any exception gives False. For parts, bGlobalCoords selects between the element's own
    ''' frame and global coordinates. For assemblies, it selects between an inverted ancestor chain
    ''' and the outer assembly's to-parent transform as read.
    ''' </summary>
    Public Function CalculateBoundingBox(ByVal bGlobalCoords As Boolean) As Boolean
        Dim sBoxX1 As Double
        Dim sBoxY1 As Double
        Dim sBoxZ1 As Double
        Dim sBoxX2 As Double
        Dim sBoxY2 As Double
        Dim sBoxZ2 As Double

        m_bUseGlobalCoordinates = bGlobalCoords
        ' Default result. Every path that does not reach an explicit True returns this value,
        ' including the Exit Function for unsupported types and a part whose body yields no box.
        CalculateBoundingBox = False

        ' Assemblies and elements of unknown type are handled alike: their box is the union of the
        ' parts found beneath them.
        If ((m_cIZElement.Type = ICADApi.eZElementType.Z_ELEMENT_ASSEMBLY) Or _
            (m_cIZElement.Type = ICADApi.eZElementType.Z_ELEMENT_UNKNOWN)) Then
            Try
                ' create an arroy with all the parents of the element
                ' The last one has to be an assembly
                Dim acZElem() As ICADApi.IZElement
                ' Index 0 is always the element itself. Assembly ancestors are appended as the
                ' climb goes up, so the last entry is the outermost assembly, or the element
                ' itself when none is found.
                ReDim acZElem(0 To 0)

                Dim cIZElem As ICADApi.IZElement
                cIZElem = m_cIZElement
                acZElem(0) = m_cIZElement

                ' Add the parent element to the list
                ' if it is an assembly
                Do
                    Try
                        ' A parent lookup that throws ends the climb the same way as a Nothing
                        ' parent, so a failure here does not abort the calculation.
                        cIZElem = cIZElem.GetParent
                    Catch ex As Exception
                        cIZElem = Nothing
                    End Try
                    If (Not cIZElem Is Nothing) Then
                        ' Parents that are not assemblies are skipped, but the climb continues
                        ' past them, so only assemblies enter the array.
                        If (cIZElem.Type = ICADApi.eZElementType.Z_ELEMENT_ASSEMBLY) Then
                            ' Grows the array by one and keeps its contents: at length 2 the
                            ' bounds become 0 to 2, and the new ancestor goes into index 2.
                            ReDim Preserve acZElem(0 To acZElem.Length)
                            acZElem(acZElem.Length - 1) = cIZElem
                        End If
                    End If
                Loop Until cIZElem Is Nothing

                ' The chain starts from the outermost entry's to-parent transform. For element E
                ' in assembly A1 in assembly A2, the array is {E, A1, A2}, so this reads A2's
                ' matrix.
                m_cICTransMtrx = GetICMtrxTransformToParent(acZElem(acZElem.Length - 1))
                ' Without global coordinates the matrix stays A2's to-parent transform as read.
                ' With them, Invert changes it in place, and it is then multiplied in place by the
                ' inverse to-parent transform of A1 and then of E.
                If (m_bUseGlobalCoordinates) Then
                    m_cICTransMtrx.Invert()
                    ' With no assembly ancestors the bounds are -1 to 0 with a negative step, so
                    ' the loop does not run and the matrix is just the inverted to-parent
                    ' transform of the element itself.
                    For i As Integer = acZElem.Length - 2 To 0 Step -1
                        Dim cIZParent = acZElem(i)
                        Dim cICParentMtrx As ICAOCommon.ICMatrix4d
                        cICParentMtrx = GetICMtrxTransformToParent(cIZParent)
                        cICParentMtrx.Invert()
                        ' MultiplySelfByMatrix changes m_cICTransMtrx in place, so the loop order,
                        ' from the entry below the outermost down to index 0, fixes the order of
                        ' the product.
                        m_cICTransMtrx.MultiplySelfByMatrix(cICParentMtrx)
                    Next
                End If

                ' This call must follow the matrix set-up above, because every part corner is
                ' mapped through m_cICTransMtrx. The extremes are cleared first, so if no part
                ' below contributes a corner, they stay Nothing. Reading them below then
                ' throws, and the Catch returns False.
                m_cPXMin = Nothing
                m_cPXMax = Nothing
                m_cPYMin = Nothing
                m_cPYMax = Nothing
                m_cPZMin = Nothing
                m_cPZMax = Nothing
                calcAssemblyBoundingBox(m_cIZElement)

                ' Get Units of measure object
                Dim oGARSAVIKUnits As New GARSAVIKUnits(m_cIZElement)

                ' transformation matrix if needed
                Dim m_IZSceneEle = CType(m_cIZElement, ICADApi.IZSceneElement)
                Dim m_MathMtrx As ICADApi.IZMathMatrix
                ' This to-global transform of the element is applied to the two corners below,
                ' whatever bGlobalCoords says.
                m_MathMtrx = m_IZSceneEle.GetTransformToGlobal()

                ' i define two points to build the bounding box
                Dim FPoint1(2) As Double
                ' Both points start at (0,0,0) from the same zeroed array and are then overwritten
                ' component by component.
                Dim cPnt1 As ICADApi.IZMathPoint
                Dim cPnt2 As ICADApi.IZMathPoint
                Dim cIZMathUtility As ICADApi.IZMathUtility = m_cIZElement.Application
                cPnt1 = cIZMathUtility.CreateMathPoint(FPoint1)
                cPnt2 = cIZMathUtility.CreateMathPoint(FPoint1)

                ' The lower corner combines the X of the point with the smallest X, the Y of the
                ' point with the smallest Y and the Z of the point with the smallest Z. These may
                ' come from three different part corners.
                cPnt1.X = m_cPXMin.X
                cPnt1.Y = m_cPYMin.Y
                cPnt1.Z = m_cPZMin.Z

                cPnt2.X = m_cPXMax.X
                cPnt2.Y = m_cPYMax.Y
                cPnt2.Z = m_cPZMax.Z

                ' Unlike the part branches, which call transformBoxCorners, this maps just the two
                ' assembled corners, each through the same matrix.
                cPnt1.TransformBy(m_MathMtrx)
                cPnt2.TransformBy(m_MathMtrx)
                ' Each coordinate is converted on its own from system length units to page units
                ' through GARSAVIKUnits, with Nothing as the first argument.
                sBoxX1 = oGARSAVIKUnits.ConvertUnits(Nothing, cPnt1.X, GARSAVIKUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, GARSAVIKUnits.ICUnit.UNIT_PAGEUNITS)
                sBoxY1 = oGARSAVIKUnits.ConvertUnits(Nothing, cPnt1.Y, GARSAVIKUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, GARSAVIKUnits.ICUnit.UNIT_PAGEUNITS)
                sBoxZ1 = oGARSAVIKUnits.ConvertUnits(Nothing, cPnt1.Z, GARSAVIKUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, GARSAVIKUnits.ICUnit.UNIT_PAGEUNITS)

                sBoxX2 = oGARSAVIKUnits.ConvertUnits(Nothing, cPnt2.X, GARSAVIKUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, GARSAVIKUnits.ICUnit.UNIT_PAGEUNITS)
                sBoxY2 = oGARSAVIKUnits.ConvertUnits(Nothing, cPnt2.Y, GARSAVIKUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, GARSAVIKUnits.ICUnit.UNIT_PAGEUNITS)
                sBoxZ2 = oGARSAVIKUnits.ConvertUnits(Nothing, cPnt2.Z, GARSAVIKUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, GARSAVIKUnits.ICUnit.UNIT_PAGEUNITS)

                ' Fresh vectors are created for the result, so references a caller took from an
                ' earlier BoundPoint1 or BoundPoint2 keep their old values.
                m_cPBound1 = New ICAOCommon.ICVector4d
                m_cPBound2 = New ICAOCommon.ICVector4d

                m_cPBound1.SetPosition(sBoxX1, sBoxY1, sBoxZ1)
                m_cPBound2.SetPosition(sBoxX2, sBoxY2, sBoxZ2)

                ' Diagnostic output of the three extents; it does not affect the stored result.
                Debug.Print(Abs(m_cPBound2.X - m_cPBound1.X))
                Debug.Print(Abs(m_cPBound2.Y - m_cPBound1.Y))
                Debug.Print(Abs(m_cPBound2.Z - m_cPBound1.Z))
                ' Reached only if every step above succeeded. Any exception from reading the
                ' extremes, transforming or converting units lands in the Catch and gives False.
                CalculateBoundingBox = True
            Catch ex As Exception
                CalculateBoundingBox = False
            End Try
        Else
            Try
                ' Every extreme is replaced by a new vector up front, so a part never reuses
                ' points left by an earlier assembly calculation, and the SetPosition calls below
                ' always have a target.
                m_cPXMin = New ICAOCommon.ICVector4d
                m_cPYMin = New ICAOCommon.ICVector4d
                m_cPZMin = New ICAOCommon.ICVector4d
                m_cPXMax = New ICAOCommon.ICVector4d
                m_cPYMax = New ICAOCommon.ICVector4d
                m_cPZMax = New ICAOCommon.ICVector4d


                ' Get Units of measure object
                Dim oGARSAVIKUnits As New GARSAVIKUnits(m_cIZElement)

                ' Solid and sheet-metal parts share one route: the box of the part's body.
                If ((m_cIZElement.Type = ICADApi.eZElementType.Z_ELEMENT_PART) Or _
                    (m_cIZElement.Type = ICADApi.eZElementType.Z_ELEMENT_SHEETMETAL_PART)) Then
                    Dim cIZPart As ICADApi.IZPart
                    Dim cIZBody As ICADApi.IZBody
                    cIZPart = CType(m_cIZElement, ICADApi.IZPart)
                    ' GetBody is not wrapped in its own Try here, so if it throws, the outer Catch
                    ' returns False.
                    cIZBody = cIZPart.GetBody(True)

                    Dim bb As Object
                    ' The box comes back as an untyped object indexed 0 to 5. Indices 0 to 2 are
                    ' used as one corner and 3 to 5 as the opposite corner, the same pairing
                    ' calcAssemblyBoundingBox uses to enumerate eight corners.
                    bb = cIZBody.GetBoundingBox

                    ' When no box is returned, the Try block ends without setting a result, so the
                    ' function returns the False set at its start.
                    If (bb Is Nothing = False) Then

                        Dim m_IZSceneEle = CType(m_cIZElement, ICADApi.IZSceneElement)
                        Dim m_MathMtrx As ICADApi.IZMathMatrix
                        ' Fetched for both settings of the flag but applied only when global
                        ' coordinates are requested.
                        m_MathMtrx = m_IZSceneEle.GetTransformToGlobal()

                        Dim FPoint1(2) As Double
                        Dim cPnt1 As ICADApi.IZMathPoint
                        Dim cPnt2 As ICADApi.IZMathPoint
                        Dim cIZMathUtility As ICADApi.IZMathUtility = m_cIZElement.Application
                        cPnt1 = cIZMathUtility.CreateMathPoint(FPoint1)
                        cPnt2 = cIZMathUtility.CreateMathPoint(FPoint1)

                        cPnt1.X = bb(0)
                        cPnt1.Y = bb(1)
                        cPnt1.Z = bb(2)
                        cPnt2.X = bb(3)
                        cPnt2.Y = bb(4)
                        cPnt2.Z = bb(5)

                        ' In the element's own frame the body box is used as read. For global
                        ' coordinates, all eight corners are mapped and the box is rebuilt around
                        ' them.
                        If m_bUseGlobalCoordinates Then
                            transformBoxCorners(cIZMathUtility, m_MathMtrx, cPnt1, cPnt2)
                        End If

                        ' Bbx1 to Bbx3 are the converted first corner and Bbx4 to Bbx6 the
                        ' converted opposite corner; each value is converted separately from
                        ' system length units to page units.
                        Dim Bbx1 As Double = oGARSAVIKUnits.ConvertUnits(Nothing, cPnt1.X, GARSAVIKUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, GARSAVIKUnits.ICUnit.UNIT_PAGEUNITS)
                        Dim Bbx2 As Double = oGARSAVIKUnits.ConvertUnits(Nothing, cPnt1.Y, GARSAVIKUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, GARSAVIKUnits.ICUnit.UNIT_PAGEUNITS)
                        Dim Bbx3 As Double = oGARSAVIKUnits.ConvertUnits(Nothing, cPnt1.Z, GARSAVIKUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, GARSAVIKUnits.ICUnit.UNIT_PAGEUNITS)
                        Dim Bbx4 As Double = oGARSAVIKUnits.ConvertUnits(Nothing, cPnt2.X, GARSAVIKUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, GARSAVIKUnits.ICUnit.UNIT_PAGEUNITS)
                        Dim Bbx5 As Double = oGARSAVIKUnits.ConvertUnits(Nothing, cPnt2.Y, GARSAVIKUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, GARSAVIKUnits.ICUnit.UNIT_PAGEUNITS)
                        Dim Bbx6 As Double = oGARSAVIKUnits.ConvertUnits(Nothing, cPnt2.Z, GARSAVIKUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, GARSAVIKUnits.ICUnit.UNIT_PAGEUNITS)

                        ' The extremes are filled so that each carries the right value on its own
                        ' axis: XMin is (x1,y1,z1), XMax is (x2,y1,z1), YMax is (x1,y2,z1) and
                        ' ZMax is (x2,y2,z2). Only the matching coordinate of each is read for the
                        ' bounds.
                        m_cPXMin.SetPosition(Bbx1, Bbx2, Bbx3)
                        m_cPXMax.SetPosition(Bbx4, Bbx2, Bbx3)
                        m_cPYMin.SetPosition(Bbx1, Bbx2, Bbx3)
                        m_cPYMax.SetPosition(Bbx1, Bbx5, Bbx3)
                        m_cPZMin.SetPosition(Bbx1, Bbx2, Bbx3)
                        m_cPZMax.SetPosition(Bbx4, Bbx5, Bbx6)

                        ' Diagnostic output only; the stored extremes are not changed.
                        Debug.Print(Abs(m_cPXMax.X - m_cPXMin.X))
                        Debug.Print(Abs(m_cPYMax.Y - m_cPYMin.Y))
                        Debug.Print(Abs(m_cPZMax.Z - m_cPZMin.Z))

                        ' New vectors, so references from earlier property reads keep their
                        ' values.
                        m_cPBound1 = New ICAOCommon.ICVector4d
                        m_cPBound2 = New ICAOCommon.ICVector4d

                        ' After a transform with rotation, all eight corners are mapped, so
                        ' cPnt1 holds the smaller and cPnt2 the larger value on each axis. Take
                        ' a box (0,0,0)-(10,20,5) turned 180 degrees about the Z axis through
                        ' the origin, with page units equal to system units: BoundPoint1 comes
                        ' out at (-10,-20,0), BoundPoint2 at (0,0,5), and DistX is 10.
                        m_cPBound1.SetPosition(m_cPXMin.X, m_cPYMin.Y, m_cPZMin.Z)
                        m_cPBound2.SetPosition(m_cPXMax.X, m_cPYMax.Y, m_cPZMax.Z)
                        CalculateBoundingBox = True
                        Exit Function
                    End If

                ElseIf (m_cIZElement.Type = ICADApi.eZElementType.Z_ELEMENT_FACET_PART) Then

                    ' Facet parts have no body; their box is the union of the boxes of their poly
                    ' meshes.
                    Dim cIZFacePart As ICADApi.IZFacetPart
                    cIZFacePart = CType(m_cIZElement, ICADApi.IZFacetPart)
                    Dim cPL As Object = Nothing
                    ' GetPolyMeshes fills cPL through its argument. If cPL is still Nothing
                    ' afterwards, the branch ends without a result and the function returns False.
                    cIZFacePart.GetPolyMeshes(cPL)
                    If (cPL Is Nothing = False) Then
                        Dim cPolyMesh As ICADApi.IZPolyMesh
                        Dim dXMin As Double
                        Dim dYMin As Double
                        Dim dZMin As Double
                        Dim dXMax As Double
                        Dim dYMax As Double
                        Dim dZMax As Double

                        ' cPL is an untyped object, so its length and indexing are resolved at run
                        ' time. With an empty mesh array the loop does not run and the box stays
                        ' at (0,0,0)-(0,0,0).
                        For l As Integer = 0 To cPL.length - 1
                            cPolyMesh = cPL(l)
                            cPolyMesh.GetBoundingBox(dXMin, dYMin, dZMin, dXMax, dYMax, dZMax)
                            ' The first mesh seeds the running box and later meshes only widen it.
                            ' Meshes (0,0,0)-(2,2,2) and (1,-1,0)-(3,1,4) merge to
                            ' (0,-1,0)-(3,2,4). Seeding from the first mesh keeps a mesh lying
                            ' wholly away from the origin from being stretched back to it.
                            If (l = 0) Then
                                sBoxX1 = dXMin
                                sBoxY1 = dYMin
                                sBoxZ1 = dZMin
                                sBoxX2 = dXMax
                                sBoxY2 = dYMax
                                sBoxZ2 = dZMax
                            Else
                                If (dXMin < sBoxX1) Then
                                    sBoxX1 = dXMin
                                End If
                                If (dYMin < sBoxY1) Then
                                    sBoxY1 = dYMin
                                End If
                                If (dZMin < sBoxZ1) Then
                                    sBoxZ1 = dZMin
                                End If
                                If (dXMax > sBoxX2) Then
                                    sBoxX2 = dXMax
                                End If
                                If (dYMax > sBoxY2) Then
                                    sBoxY2 = dYMax
                                End If
                                If (dZMax > sBoxZ2) Then
                                    sBoxZ2 = dZMax
                                End If
                            End If
                        Next

                        ' i have to transform the element in the global 
                        ' coordinates if needed

                        Dim m_IZSceneEle = CType(m_cIZElement, ICADApi.IZSceneElement)
                        Dim m_MathMtrx As ICADApi.IZMathMatrix
                        ' Same handling as the body branch: the to-global transform is fetched
                        ' every time but applied only for global coordinates.
                        m_MathMtrx = m_IZSceneEle.GetTransformToGlobal()

                        Dim FPoint1(2) As Double
                        Dim cPnt1 As ICADApi.IZMathPoint
                        Dim cPnt2 As ICADApi.IZMathPoint
                        Dim cIZMathUtility As ICADApi.IZMathUtility = m_cIZElement.Application
                        cPnt1 = cIZMathUtility.CreateMathPoint(FPoint1)
                        cPnt2 = cIZMathUtility.CreateMathPoint(FPoint1)

                        ' The merged mesh box becomes the two corners that transformBoxCorners and
                        ' the unit conversion expect.
                        cPnt1.X = sBoxX1
                        cPnt1.Y = sBoxY1
                        cPnt1.Z = sBoxZ1
                        cPnt2.X = sBoxX2
                        cPnt2.Y = sBoxY2
                        cPnt2.Z = sBoxZ2

                        If m_bUseGlobalCoordinates Then
                            transformBoxCorners(cIZMathUtility, m_MathMtrx, cPnt1, cPnt2)
                        End If

                        Dim Bbx1 As Double = oGARSAVIKUnits.ConvertUnits(Nothing, cPnt1.X, GARSAVIKUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, GARSAVIKUnits.ICUnit.UNIT_PAGEUNITS)
                        Dim Bbx2 As Double = oGARSAVIKUnits.ConvertUnits(Nothing, cPnt1.Y, GARSAVIKUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, GARSAVIKUnits.ICUnit.UNIT_PAGEUNITS)
                        Dim Bbx3 As Double = oGARSAVIKUnits.ConvertUnits(Nothing, cPnt1.Z, GARSAVIKUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, GARSAVIKUnits.ICUnit.UNIT_PAGEUNITS)
                        Dim Bbx4 As Double = oGARSAVIKUnits.ConvertUnits(Nothing, cPnt2.X, GARSAVIKUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, GARSAVIKUnits.ICUnit.UNIT_PAGEUNITS)
                        Dim Bbx5 As Double = oGARSAVIKUnits.ConvertUnits(Nothing, cPnt2.Y, GARSAVIKUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, GARSAVIKUnits.ICUnit.UNIT_PAGEUNITS)
                        Dim Bbx6 As Double = oGARSAVIKUnits.ConvertUnits(Nothing, cPnt2.Z, GARSAVIKUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, GARSAVIKUnits.ICUnit.UNIT_PAGEUNITS)

                        ' Same extreme layout as the body branch, so the bounds below equal the
                        ' two converted corners.
                        m_cPXMin.SetPosition(Bbx1, Bbx2, Bbx3)
                        m_cPXMax.SetPosition(Bbx4, Bbx2, Bbx3)
                        m_cPYMin.SetPosition(Bbx1, Bbx2, Bbx3)
                        m_cPYMax.SetPosition(Bbx1, Bbx5, Bbx3)
                        m_cPZMin.SetPosition(Bbx1, Bbx2, Bbx3)
                        m_cPZMax.SetPosition(Bbx4, Bbx5, Bbx6)

                        Debug.Print(Abs(m_cPXMax.X - m_cPXMin.X))
                        Debug.Print(Abs(m_cPYMax.Y - m_cPYMin.Y))
                        Debug.Print(Abs(m_cPZMax.Z - m_cPZMin.Z))

                        m_cPBound1 = New ICAOCommon.ICVector4d
                        m_cPBound2 = New ICAOCommon.ICVector4d

                        ' Without a transform and with equal units, the merged box
                        ' (0,-1,0)-(3,2,4) gives BoundPoint1 (0,-1,0), BoundPoint2 (3,2,4), DistX
                        ' 3, DistY 3 and DistZ 4.
                        m_cPBound1.SetPosition(m_cPXMin.X, m_cPYMin.Y, m_cPZMin.Z)
                        m_cPBound2.SetPosition(m_cPXMax.X, m_cPYMax.Y, m_cPZMax.Z)
                        CalculateBoundingBox = True
                        Exit Function
                    End If
                Else
                    ' Any other element type is not handled and returns the False set at the
                    ' start.
                    Exit Function
                End If

            Catch ex As Exception
                ' Exceptions from body, mesh, transform or unit calls all end here as False. The
                ' six extremes may already have been replaced by new vectors by then.
                CalculateBoundingBox = False
            End Try
        End If

    End Function

    ''' <summary>
    ''' Recursively widens the six shared extremes with the parts below cIZelem. Parts and
    ''' sheet-metal parts contribute the eight corners of their body box, and facet parts the eight
    ''' corners of their merged mesh box. Assemblies and unknown elements recurse into each child,
    ''' and other types add nothing. Each corner is mapped through m_cICTransMtrx, which
    ''' CalculateBoundingBox sets before the first call.
    ''' </summary>
    Private Sub calcAssemblyBoundingBox(ByVal cIZelem As ICADApi.IZElement)
        ' A Nothing element is ignored and adds no corners.
        If (Not cIZelem Is Nothing) Then
            '****************************************
            '*                                      *
            '*  NAME : calcAssemblyBoundingBox      *
            '*  INPUT: Type = ICADApi.IZElement     *
            '*  OUTPUT: -                           *
            '*                                      *
            '****************************************
            If ((cIZelem.Type = ICADApi.eZElementType.Z_ELEMENT_PART) Or _
                (cIZelem.Type = ICADApi.eZElementType.Z_ELEMENT_SHEETMETAL_PART)) Then
                Dim cIZPart As ICADApi.IZPart
                Dim cIZBody As ICADApi.IZBody

                cIZPart = CType(cIZelem, ICADApi.IZPart)
                cIZBody = Nothing
                ' A body that cannot be read is treated as absent, so that part is skipped and the
                ' rest of the walk goes on.
                Try
                    cIZBody = cIZPart.GetBody(True)
                Catch ex As Exception
                End Try

                If Not cIZBody Is Nothing Then
                    ' Errors while reading the box or mapping corners are swallowed too. The
                    ' extremes then keep whatever earlier parts contributed.
                    Try
                        Dim bb As Object
                        ' bb is indexed without a Nothing check, so a missing box throws on the
                        ' first index and the Catch skips the part.
                        bb = cIZBody.GetBoundingBox

                        Dim cPoint1 As ICAOCommon.ICVector4d
                        Dim cPoint2 As ICAOCommon.ICVector4d
                        Dim cPoint3 As ICAOCommon.ICVector4d
                        Dim cPoint4 As ICAOCommon.ICVector4d
                        Dim cPoint5 As ICAOCommon.ICVector4d
                        Dim cPoint6 As ICAOCommon.ICVector4d
                        Dim cPoint7 As ICAOCommon.ICVector4d
                        Dim cPoint8 As ICAOCommon.ICVector4d
                        Dim dXc As Double
                        Dim dYc As Double
                        Dim dZc As Double
                        cPoint1 = New ICAOCommon.ICVector4d
                        cPoint2 = New ICAOCommon.ICVector4d
                        cPoint3 = New ICAOCommon.ICVector4d
                        cPoint4 = New ICAOCommon.ICVector4d
                        cPoint5 = New ICAOCommon.ICVector4d
                        cPoint6 = New ICAOCommon.ICVector4d
                        cPoint7 = New ICAOCommon.ICVector4d
                        cPoint8 = New ICAOCommon.ICVector4d

                        Dim cICMtrxGlobal As ICAOCommon.ICMatrix4d
                        Dim cICMtrxParent As ICAOCommon.ICMatrix4d
                        Dim cICTransfMtrx As ICAOCommon.ICMatrix4d

                        ' Both matrices are read once per part and shared by all eight corners
                        ' below. cICMtrxParent is modified by each SetTranslation call.
                        cICMtrxGlobal = GetICMtrxTransformToGlobal(cIZelem)
                        cICMtrxParent = GetICMtrxTransformToParent(cIZelem)

                        ' point1
                        cICMtrxParent.SetTranslation(bb(0), bb(1), bb(2), False)
                        ' The corner is placed as the translation of the to-parent matrix,
                        ' multiplied with the to-global matrix, and the product's translation is
                        ' read back as the corner's position. m_cICTransMtrx then maps that
                        ' position into the frame the assembly branch set up.
                        cICTransfMtrx = cICMtrxParent.MultiplyByMatrix(cICMtrxGlobal)
                        cICTransfMtrx.GetTranslation(dXc, dYc, dZc)
                        cPoint1.SetPosition(dXc, dYc, dZc)
                        cPoint1 = m_cICTransMtrx.MultiplyByPoint(cPoint1)

                        ' point2
                        cICMtrxParent.SetTranslation(bb(0), bb(4), bb(2), False)
                        ' Corner 2 uses the low X and Z indices with the high Y index. Corners 1
                        ' to 4 form the low-Z face and 5 to 8 repeat them on the high-Z face,
                        ' covering all eight combinations of indices 0 or 3, 1 or 4, and 2 or 5.
                        cICTransfMtrx = cICMtrxParent.MultiplyByMatrix(cICMtrxGlobal)
                        cICTransfMtrx.GetTranslation(dXc, dYc, dZc)
                        cPoint2.SetPosition(dXc, dYc, dZc)
                        cPoint2 = m_cICTransMtrx.MultiplyByPoint(cPoint2)

                        ' point3
                        cICMtrxParent.SetTranslation(bb(3), bb(4), bb(2), False)
                        cICTransfMtrx = cICMtrxParent.MultiplyByMatrix(cICMtrxGlobal)
                        cICTransfMtrx.GetTranslation(dXc, dYc, dZc)
                        cPoint3.SetPosition(dXc, dYc, dZc)
                        cPoint3 = m_cICTransMtrx.MultiplyByPoint(cPoint3)

                        ' point4
                        cICMtrxParent.SetTranslation(bb(3), bb(1), bb(2), False)
                        cICTransfMtrx = cICMtrxParent.MultiplyByMatrix(cICMtrxGlobal)
                        cICTransfMtrx.GetTranslation(dXc, dYc, dZc)
                        cPoint4.SetPosition(dXc, dYc, dZc)
                        cPoint4 = m_cICTransMtrx.MultiplyByPoint(cPoint4)

                        ' point5
                        cICMtrxParent.SetTranslation(bb(0), bb(1), bb(5), False)
                        cICTransfMtrx = cICMtrxParent.MultiplyByMatrix(cICMtrxGlobal)
                        cICTransfMtrx.GetTranslation(dXc, dYc, dZc)
                        cPoint5.SetPosition(dXc, dYc, dZc)
                        cPoint5 = m_cICTransMtrx.MultiplyByPoint(cPoint5)

                        ' point6
                        cICMtrxParent.SetTranslation(bb(0), bb(4), bb(5), False)
                        cICTransfMtrx = cICMtrxParent.MultiplyByMatrix(cICMtrxGlobal)
                        cICTransfMtrx.GetTranslation(dXc, dYc, dZc)
                        cPoint6.SetPosition(dXc, dYc, dZc)
                        cPoint6 = m_cICTransMtrx.MultiplyByPoint(cPoint6)

                        ' point7
                        cICMtrxParent.SetTranslation(bb(3), bb(4), bb(5), False)
                        cICTransfMtrx = cICMtrxParent.MultiplyByMatrix(cICMtrxGlobal)
                        cICTransfMtrx.GetTranslation(dXc, dYc, dZc)
                        cPoint7.SetPosition(dXc, dYc, dZc)
                        cPoint7 = m_cICTransMtrx.MultiplyByPoint(cPoint7)

                        ' point8
                        cICMtrxParent.SetTranslation(bb(3), bb(1), bb(5), False)
                        cICTransfMtrx = cICMtrxParent.MultiplyByMatrix(cICMtrxGlobal)
                        cICTransfMtrx.GetTranslation(dXc, dYc, dZc)
                        cPoint8.SetPosition(dXc, dYc, dZc)
                        cPoint8 = m_cICTransMtrx.MultiplyByPoint(cPoint8)
                        Dim cPointN As ICAOCommon.ICVector4d

                        cPointN = New ICAOCommon.ICVector4d
                        ' Passing the current extreme as the ninth point makes each update a
                        ' running minimum or maximum across parts. When the extreme is still
                        ' Nothing, the helper creates the field, so the SetPosition on the next
                        ' line always has a target.
                        cPointN = getMinXPoint(cPoint1, cPoint2, cPoint3, cPoint4, cPoint5, cPoint6, cPoint7, cPoint8, m_cPXMin)
                        ' Only coordinates are copied into the field, never the reference, so the
                        ' field does not alias one of the local corner points.
                        m_cPXMin.SetPosition(cPointN.X, cPointN.Y, cPointN.Z)
                        cPointN = GetMaxXPoint(cPoint1, cPoint2, cPoint3, cPoint4, cPoint5, cPoint6, cPoint7, cPoint8, m_cPXMax)
                        m_cPXMax.SetPosition(cPointN.X, cPointN.Y, cPointN.Z)
                        cPointN = getMinYPoint(cPoint1, cPoint2, cPoint3, cPoint4, cPoint5, cPoint6, cPoint7, cPoint8, m_cPYMin)
                        m_cPYMin.SetPosition(cPointN.X, cPointN.Y, cPointN.Z)
                        cPointN = GetMaxYPoint(cPoint1, cPoint2, cPoint3, cPoint4, cPoint5, cPoint6, cPoint7, cPoint8, m_cPYMax)
                        m_cPYMax.SetPosition(cPointN.X, cPointN.Y, cPointN.Z)
                        cPointN = getMinZPoint(cPoint1, cPoint2, cPoint3, cPoint4, cPoint5, cPoint6, cPoint7, cPoint8, m_cPZMin)
                        m_cPZMin.SetPosition(cPointN.X, cPointN.Y, cPointN.Z)
                        cPointN = GetMaxZPoint(cPoint1, cPoint2, cPoint3, cPoint4, cPoint5, cPoint6, cPoint7, cPoint8, m_cPZMax)
                        m_cPZMax.SetPosition(cPointN.X, cPointN.Y, cPointN.Z)
                    Catch ex As Exception
                    End Try
                End If
            ElseIf (cIZelem.Type = ICADApi.eZElementType.Z_ELEMENT_FACET_PART) Then
                ' Facet parts follow the body route, but from the merged box of their meshes; any
                ' error skips this part.
                Try
                    Dim cPoint1 As ICAOCommon.ICVector4d
                    Dim cPoint2 As ICAOCommon.ICVector4d
                    Dim cPoint3 As ICAOCommon.ICVector4d
                    Dim cPoint4 As ICAOCommon.ICVector4d
                    Dim cPoint5 As ICAOCommon.ICVector4d
                    Dim cPoint6 As ICAOCommon.ICVector4d
                    Dim cPoint7 As ICAOCommon.ICVector4d
                    Dim cPoint8 As ICAOCommon.ICVector4d
                    Dim dXc As Double
                    Dim dYc As Double
                    Dim dZc As Double
                    cPoint1 = New ICAOCommon.ICVector4d
                    cPoint2 = New ICAOCommon.ICVector4d
                    cPoint3 = New ICAOCommon.ICVector4d
                    cPoint4 = New ICAOCommon.ICVector4d
                    cPoint5 = New ICAOCommon.ICVector4d
                    cPoint6 = New ICAOCommon.ICVector4d
                    cPoint7 = New ICAOCommon.ICVector4d
                    cPoint8 = New ICAOCommon.ICVector4d

                    Dim cICMtrxGlobal As ICAOCommon.ICMatrix4d
                    Dim cICMtrxParent As ICAOCommon.ICMatrix4d
                    Dim cICTransfMtrx As ICAOCommon.ICMatrix4d

                    cICMtrxGlobal = GetICMtrxTransformToGlobal(cIZelem)
                    cICMtrxParent = GetICMtrxTransformToParent(cIZelem)

                    Dim cIZFacetPart As ICADApi.IZFacetPart = cIZelem
                    Dim cPoly As Object = Nothing

                    ' When no meshes are returned, the loop below is skipped and the six box
                    ' values keep their default 0. The eight corners then all sit at the element's
                    ' local origin and still take part in the extremes.
                    cIZFacetPart.GetPolyMeshes(cPoly)

                    Dim sBoxX1 As Double
                    Dim sBoxY1 As Double
                    Dim sBoxZ1 As Double
                    Dim sBoxX2 As Double
                    Dim sBoxY2 As Double
                    Dim sBoxZ2 As Double

                    Dim cPolyMesh As ICADApi.IZPolyMesh
                    Dim X1 As Double
                    Dim Y1 As Double
                    Dim Z1 As Double
                    Dim X2 As Double
                    Dim Y2 As Double
                    Dim Z2 As Double

                    ' Same merge as in CalculateBoundingBox: the first mesh seeds the box and
                    ' later ones only widen it.
                    If (Not cPoly Is Nothing) Then
                        For l As Integer = 0 To cPoly.length() - 1
                            cPolyMesh = cPoly(l)
                            cPolyMesh.GetBoundingBox(X1, Y1, Z1, X2, Y2, Z2)
                            If (l = 0) Then
                                sBoxX1 = X1
                                sBoxY1 = Y1
                                sBoxZ1 = Z1
                                sBoxX2 = X2
                                sBoxY2 = Y2
                                sBoxZ2 = Z2
                            Else
                                If (X1 < sBoxX1) Then
                                    sBoxX1 = X1
                                End If
                                If (Y1 < sBoxY1) Then
                                    sBoxY1 = Y1
                                End If
                                If (Z1 < sBoxZ1) Then
                                    sBoxZ1 = Z1
                                End If
                                If (X2 > sBoxX2) Then
                                    sBoxX2 = X2
                                End If
                                If (Y2 > sBoxY2) Then
                                    sBoxY2 = Y2
                                End If
                                If (Z2 > sBoxZ2) Then
                                    sBoxZ2 = Z2
                                End If
                            End If
                        Next
                    End If

                    ' point1
                    cICMtrxParent.SetTranslation(sBoxX1, sBoxY1, sBoxZ1, False)
                    ' Corners are enumerated in the same order as in the body branch, with sBoxX1
                    ' and sBoxX2 in place of bb(0) and bb(3), and likewise for Y and Z.
                    cICTransfMtrx = cICMtrxParent.MultiplyByMatrix(cICMtrxGlobal)
                    cICTransfMtrx.GetTranslation(dXc, dYc, dZc)
                    cPoint1.SetPosition(dXc, dYc, dZc)
                    cPoint1 = m_cICTransMtrx.MultiplyByPoint(cPoint1)

                    ' point2
                    cICMtrxParent.SetTranslation(sBoxX1, sBoxY2, sBoxZ1, False)
                    cICTransfMtrx = cICMtrxParent.MultiplyByMatrix(cICMtrxGlobal)
                    cICTransfMtrx.GetTranslation(dXc, dYc, dZc)
                    cPoint2.SetPosition(dXc, dYc, dZc)
                    cPoint2 = m_cICTransMtrx.MultiplyByPoint(cPoint2)

                    ' point3
                    cICMtrxParent.SetTranslation(sBoxX2, sBoxY2, sBoxZ1, False)
                    cICTransfMtrx = cICMtrxParent.MultiplyByMatrix(cICMtrxGlobal)
                    cICTransfMtrx.GetTranslation(dXc, dYc, dZc)
                    cPoint3.SetPosition(dXc, dYc, dZc)
                    cPoint3 = m_cICTransMtrx.MultiplyByPoint(cPoint3)

                    ' point4
                    cICMtrxParent.SetTranslation(sBoxX2, sBoxY1, sBoxZ1, False)
                    cICTransfMtrx = cICMtrxParent.MultiplyByMatrix(cICMtrxGlobal)
                    cICTransfMtrx.GetTranslation(dXc, dYc, dZc)
                    cPoint4.SetPosition(dXc, dYc, dZc)
                    cPoint4 = m_cICTransMtrx.MultiplyByPoint(cPoint4)

                    ' point5
                    cICMtrxParent.SetTranslation(sBoxX1, sBoxY1, sBoxZ2, False)
                    cICTransfMtrx = cICMtrxParent.MultiplyByMatrix(cICMtrxGlobal)
                    cICTransfMtrx.GetTranslation(dXc, dYc, dZc)
                    cPoint5.SetPosition(dXc, dYc, dZc)
                    cPoint5 = m_cICTransMtrx.MultiplyByPoint(cPoint5)

                    ' point6
                    cICMtrxParent.SetTranslation(sBoxX1, sBoxY2, sBoxZ2, False)
                    cICTransfMtrx = cICMtrxParent.MultiplyByMatrix(cICMtrxGlobal)
                    cICTransfMtrx.GetTranslation(dXc, dYc, dZc)
                    cPoint6.SetPosition(dXc, dYc, dZc)
                    cPoint6 = m_cICTransMtrx.MultiplyByPoint(cPoint6)

                    ' point7
                    cICMtrxParent.SetTranslation(sBoxX2, sBoxY2, sBoxZ2, False)
                    cICTransfMtrx = cICMtrxParent.MultiplyByMatrix(cICMtrxGlobal)
                    cICTransfMtrx.GetTranslation(dXc, dYc, dZc)
                    cPoint7.SetPosition(dXc, dYc, dZc)
                    cPoint7 = m_cICTransMtrx.MultiplyByPoint(cPoint7)

                    ' point8
                    cICMtrxParent.SetTranslation(sBoxX2, sBoxY1, sBoxZ2, False)
                    cICTransfMtrx = cICMtrxParent.MultiplyByMatrix(cICMtrxGlobal)
                    cICTransfMtrx.GetTranslation(dXc, dYc, dZc)
                    cPoint8.SetPosition(dXc, dYc, dZc)
                    cPoint8 = m_cICTransMtrx.MultiplyByPoint(cPoint8)

                    Dim cPointN As ICAOCommon.ICVector4d

                    cPointN = New ICAOCommon.ICVector4d
                    ' Same running-extreme update as the body branch.
                    cPointN = getMinXPoint(cPoint1, cPoint2, cPoint3, cPoint4, cPoint5, cPoint6, cPoint7, cPoint8, m_cPXMin)
                    m_cPXMin.SetPosition(cPointN.X, cPointN.Y, cPointN.Z)
                    cPointN = GetMaxXPoint(cPoint1, cPoint2, cPoint3, cPoint4, cPoint5, cPoint6, cPoint7, cPoint8, m_cPXMax)
                    m_cPXMax.SetPosition(cPointN.X, cPointN.Y, cPointN.Z)
                    cPointN = getMinYPoint(cPoint1, cPoint2, cPoint3, cPoint4, cPoint5, cPoint6, cPoint7, cPoint8, m_cPYMin)
                    m_cPYMin.SetPosition(cPointN.X, cPointN.Y, cPointN.Z)
                    cPointN = GetMaxYPoint(cPoint1, cPoint2, cPoint3, cPoint4, cPoint5, cPoint6, cPoint7, cPoint8, m_cPYMax)
                    m_cPYMax.SetPosition(cPointN.X, cPointN.Y, cPointN.Z)
                    cPointN = getMinZPoint(cPoint1, cPoint2, cPoint3, cPoint4, cPoint5, cPoint6, cPoint7, cPoint8, m_cPZMin)
                    m_cPZMin.SetPosition(cPointN.X, cPointN.Y, cPointN.Z)
                    cPointN = GetMaxZPoint(cPoint1, cPoint2, cPoint3, cPoint4, cPoint5, cPoint6, cPoint7, cPoint8, m_cPZMax)
                    m_cPZMax.SetPosition(cPointN.X, cPointN.Y, cPointN.Z)
                Catch ex As Exception
                End Try
            ElseIf ((cIZelem.Type = ICADApi.eZElementType.Z_ELEMENT_ASSEMBLY) Or _
                    (cIZelem.Type = ICADApi.eZElementType.Z_ELEMENT_UNKNOWN)) Then
                ' Children are iterated on the parent: GetFirstChild starts the sequence and
                ' GetNextChild advances it until it returns Nothing, with a full recursive walk of
                ' each child in between.
                Dim cIZelemChild As ICADApi.IZElement
                cIZelemChild = cIZelem.GetFirstChild
                Do Until cIZelemChild Is Nothing
                    ' The recursion reaches parts at any depth of nested assemblies or unknown
                    ' elements.
                    calcAssemblyBoundingBox(cIZelemChild)
                    cIZelemChild = cIZelem.GetNextChild
                Loop
            End If
        End If
    End Sub

    ''' <summary>
    ''' Maps the eight corners of the box spanned by cPnt1 and cPnt2 through cMtrx, then stores
    ''' the smallest mapped values in cPnt1 and the largest in cPnt2.
    ''' </summary>
    Private Sub transformBoxCorners(ByVal cIZMathUtility As ICADApi.IZMathUtility, _
        ByVal cMtrx As ICADApi.IZMathMatrix, _
        ByVal cPnt1 As ICADApi.IZMathPoint, _
        ByVal cPnt2 As ICADApi.IZMathPoint)
        ' The input corners are copied first because cPnt1 and cPnt2 are overwritten as the
        ' running minimum and maximum while corners are still being built from them.
        Dim adX() As Double = {cPnt1.X, cPnt2.X}
        Dim adY() As Double = {cPnt1.Y, cPnt2.Y}
        Dim adZ() As Double = {cPnt1.Z, cPnt2.Z}
        ' bFirst seeds both results from the first mapped corner, so no sentinel value is needed.
        Dim bFirst As Boolean = True
        For ix As Integer = 0 To 1
            For iy As Integer = 0 To 1
                For iz As Integer = 0 To 1
                    ' ix, iy and iz each pick the low or high value on one axis, giving eight
                    ' corners. For (0,0,0)-(10,20,5) the corners run from (0,0,0) and (0,0,5) up
                    ' to (10,20,5).
                    Dim cCorner As ICADApi.IZMathPoint = cIZMathUtility.CreateMathPoint(New Double() {adX(ix), adY(iy), adZ(iz)})
                    ' TransformBy changes the point it is called on. Each pass builds a fresh
                    ' corner, so the inputs are not touched.
                    cCorner.TransformBy(cMtrx)
                    If bFirst Then
                        cPnt1.X = cCorner.X
                        cPnt1.Y = cCorner.Y
                        cPnt1.Z = cCorner.Z
                        cPnt2.X = cCorner.X
                        cPnt2.Y = cCorner.Y
                        cPnt2.Z = cCorner.Z
                        bFirst = False
                    Else
                        cPnt1.X = Min(cPnt1.X, cCorner.X)
                        cPnt1.Y = Min(cPnt1.Y, cCorner.Y)
                        cPnt1.Z = Min(cPnt1.Z, cCorner.Z)
                        cPnt2.X = Max(cPnt2.X, cCorner.X)
                        cPnt2.Y = Max(cPnt2.Y, cCorner.Y)
                        cPnt2.Z = Max(cPnt2.Z, cCorner.Z)
                    End If
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Returns whichever of p1 to p8, or p9 if set, has the smallest X. Only a strictly smaller
    ''' value replaces the current choice, so ties keep the earlier point: X values 3, 1, 1 pick p2.
    ''' p9 is the running extreme from earlier parts.
    ''' </summary>
    Private Function getMinXPoint(ByVal p1 As ICAOCommon.ICVector4d, _
        ByVal p2 As ICAOCommon.ICVector4d, _
        ByVal p3 As ICAOCommon.ICVector4d, _
        ByVal p4 As ICAOCommon.ICVector4d, _
        ByVal p5 As ICAOCommon.ICVector4d, _
        ByVal p6 As ICAOCommon.ICVector4d, _
        ByVal p7 As ICAOCommon.ICVector4d, _
        ByVal p8 As ICAOCommon.ICVector4d, _
        ByVal p9 As ICAOCommon.ICVector4d) As ICAOCommon.ICVector4d

        Dim XC As Double
        Dim cPoint As ICAOCommon.ICVector4d
        cPoint = p1

        XC = p1.X

        If XC > p2.X Then
            XC = p2.X
            cPoint = p2
        End If
        If XC > p3.X Then
            XC = p3.X
            cPoint = p3
        End If
        If XC > p4.X Then
            XC = p4.X
            cPoint = p4
        End If
        If XC > p5.X Then
            XC = p5.X
            cPoint = p5
        End If
        If XC > p6.X Then
            XC = p6.X
            cPoint = p6
        End If
        If XC > p7.X Then
            XC = p7.X
            cPoint = p7
        End If
        If XC > p8.X Then
            XC = p8.X
            cPoint = p8
        End If

        ' When no part has set the extreme yet, m_cPXMin is created here for the caller to fill,
        ' and the result is one of p1 to p8.
        If p9 Is Nothing Then
            m_cPXMin = New ICAOCommon.ICVector4d
        Else
            If XC > p9.X Then
                XC = p9.X
                cPoint = p9
            End If
        End If
        Return cPoint
    End Function

    ''' <summary>
    ''' Same running minimum on Y: Y values -1, 4, -1 pick p1, because the later -1 is not strictly
    ''' smaller.
    ''' </summary>
    Private Function getMinYPoint(ByVal p1 As ICAOCommon.ICVector4d, _
       ByVal p2 As ICAOCommon.ICVector4d, _
        ByVal p3 As ICAOCommon.ICVector4d, _
        ByVal p4 As ICAOCommon.ICVector4d, _
        ByVal p5 As ICAOCommon.ICVector4d, _
        ByVal p6 As ICAOCommon.ICVector4d, _
        ByVal p7 As ICAOCommon.ICVector4d, _
        ByVal p8 As ICAOCommon.ICVector4d, _
        ByVal p9 As ICAOCommon.ICVector4d) As ICAOCommon.ICVector4d

        Dim YC As Double
        Dim cPoint As ICAOCommon.ICVector4d
        cPoint = p1

        YC = p1.Y

        If YC > p2.Y Then
            YC = p2.Y
            cPoint = p2
        End If
        If YC > p3.Y Then
            YC = p3.Y
            cPoint = p3
        End If
        If YC > p4.Y Then
            YC = p4.Y
            cPoint = p4
        End If
        If YC > p5.Y Then
            YC = p5.Y
            cPoint = p5
        End If
        If YC > p6.Y Then
            YC = p6.Y
            cPoint = p6
        End If
        If YC > p7.Y Then
            YC = p7.Y
            cPoint = p7
        End If
        If YC > p8.Y Then
            YC = p8.Y
            cPoint = p8
        End If
        ' On the first part of a walk, this creates m_cPYMin for the caller to fill.
        If p9 Is Nothing Then
            m_cPYMin = New ICAOCommon.ICVector4d
        Else
            If YC > p9.Y Then
                YC = p9.Y
                cPoint = p9
            End If
        End If
        Return cPoint
    End Function

    ''' <summary>
    ''' Same running minimum on Z, with strict comparison, so the earliest point with the lowest Z
    ''' wins.
    ''' </summary>
    Private Function getMinZPoint(ByVal p1 As ICAOCommon.ICVector4d, _
        ByVal p2 As ICAOCommon.ICVector4d, _
        ByVal p3 As ICAOCommon.ICVector4d, _
        ByVal p4 As ICAOCommon.ICVector4d, _
        ByVal p5 As ICAOCommon.ICVector4d, _
        ByVal p6 As ICAOCommon.ICVector4d, _
        ByVal p7 As ICAOCommon.ICVector4d, _
        ByVal p8 As ICAOCommon.ICVector4d, _
        ByVal p9 As ICAOCommon.ICVector4d) As ICAOCommon.ICVector4d

        Dim ZC As Double
        Dim cPoint As ICAOCommon.ICVector4d
        cPoint = p1

        ZC = p1.Z

        If ZC > p2.Z Then
            ZC = p2.Z
            cPoint = p2
        End If
        If ZC > p3.Z Then
            ZC = p3.Z
            cPoint = p3
        End If
        If ZC > p4.Z Then
            ZC = p4.Z
            cPoint = p4
        End If
        If ZC > p5.Z Then
            ZC = p5.Z
            cPoint = p5
        End If
        If ZC > p6.Z Then
            ZC = p6.Z
            cPoint = p6
        End If
        If ZC > p7.Z Then
            ZC = p7.Z
            cPoint = p7
        End If
        If ZC > p8.Z Then
            ZC = p8.Z
            cPoint = p8
        End If

        ' On the first part of a walk, this creates m_cPZMin for the caller to fill.
        If p9 Is Nothing Then
            m_cPZMin = New ICAOCommon.ICVector4d
        Else
            If ZC > p9.Z Then
                ZC = p9.Z
                cPoint = p9
            End If
        End If
        Return cPoint
    End Function

    ''' <summary>
    ''' getMinXPoint with the comparison reversed: the largest X wins and ties keep the earlier
    ''' point, so X values 2, 7, 7, 5 pick p2.
    ''' </summary>
    Private Function GetMaxXPoint(ByVal p1 As ICAOCommon.ICVector4d, _
     ByVal p2 As ICAOCommon.ICVector4d, _
     ByVal p3 As ICAOCommon.ICVector4d, _
     ByVal p4 As ICAOCommon.ICVector4d, _
     ByVal p5 As ICAOCommon.ICVector4d, _
     ByVal p6 As ICAOCommon.ICVector4d, _
     ByVal p7 As ICAOCommon.ICVector4d, _
     ByVal p8 As ICAOCommon.ICVector4d, _
     ByVal p9 As ICAOCommon.ICVector4d) As ICAOCommon.ICVector4d

        Dim XC As Double
        Dim cPoint As ICAOCommon.ICVector4d
        cPoint = p1
        XC = p1.X

        If XC < p2.X Then
            XC = p2.X
            cPoint = p2
        End If
        If XC < p3.X Then
            XC = p3.X
            cPoint = p3
        End If
        If XC < p4.X Then
            XC = p4.X
            cPoint = p4
        End If
        If XC < p5.X Then
            XC = p5.X
            cPoint = p5
        End If
        If XC < p6.X Then
            XC = p6.X
            cPoint = p6
        End If
        If XC < p7.X Then
            XC = p7.X
            cPoint = p7
        End If
        If XC < p8.X Then
            XC = p8.X
            cPoint = p8
        End If
        ' The stored maximum is considered last, so a new part replaces it only when one of its
        ' corners has a strictly larger X. When it is Nothing, m_cPXMax is created for the caller
        ' to fill.
        If p9 Is Nothing Then
            m_cPXMax = New ICAOCommon.ICVector4d
        Else
            If XC < p9.X Then
                XC = p9.X
                cPoint = p9
            End If
        End If
        Return cPoint
    End Function

    ''' <summary>
    ''' Running maximum on Y with the same strict comparison and the same creation of m_cPYMax on
    ''' the first part.
    ''' </summary>
    Private Function GetMaxYPoint(ByVal p1 As ICAOCommon.ICVector4d, _
        ByVal p2 As ICAOCommon.ICVector4d, _
 ByVal p3 As ICAOCommon.ICVector4d, _
 ByVal p4 As ICAOCommon.ICVector4d, _
 ByVal p5 As ICAOCommon.ICVector4d, _
 ByVal p6 As ICAOCommon.ICVector4d, _
 ByVal p7 As ICAOCommon.ICVector4d, _
 ByVal p8 As ICAOCommon.ICVector4d, _
 ByVal p9 As ICAOCommon.ICVector4d) As ICAOCommon.ICVector4d

        Dim YC As Double
        Dim cPoint As ICAOCommon.ICVector4d
        cPoint = p1
        YC = p1.Y

        If YC < p2.Y Then
            YC = p2.Y
            cPoint = p2
        End If
        If YC < p3.Y Then
            YC = p3.Y
            cPoint = p3
        End If
        If YC < p4.Y Then
            YC = p4.Y
            cPoint = p4
        End If
        If YC < p5.Y Then
            YC = p5.Y
            cPoint = p5
        End If
        If YC < p6.Y Then
            YC = p6.Y
            cPoint = p6
        End If
        If YC < p7.Y Then
            YC = p7.Y
            cPoint = p7
        End If
        If YC < p8.Y Then
            YC = p8.Y
            cPoint = p8
        End If

        ' A Nothing ninth point means no earlier part has set the Y maximum yet.
        If p9 Is Nothing Then
            m_cPYMax = New ICAOCommon.ICVector4d
        Else
            If YC < p9.Y Then
                YC = p9.Y
                cPoint = p9
            End If
        End If
        Return cPoint
    End Function

    ''' <summary>
    ''' Running maximum on Z: Z values 0, 5, 3 pick p2, and m_cPZMax is created when the ninth point
    ''' is Nothing.
    ''' </summary>
    Private Function GetMaxZPoint(ByVal p1 As ICAOCommon.ICVector4d, _
         ByVal p2 As ICAOCommon.ICVector4d, _
 ByVal p3 As ICAOCommon.ICVector4d, _
 ByVal p4 As ICAOCommon.ICVector4d, _
 ByVal p5 As ICAOCommon.ICVector4d, _
 ByVal p6 As ICAOCommon.ICVector4d, _
 ByVal p7 As ICAOCommon.ICVector4d, _
 ByVal p8 As ICAOCommon.ICVector4d, _
 ByVal p9 As ICAOCommon.ICVector4d) As ICAOCommon.ICVector4d

        Dim ZC As Double

        Dim cPoint As ICAOCommon.ICVector4d
        cPoint = p1
        ZC = p1.Z

        If ZC < p2.Z Then
            ZC = p2.Z
            cPoint = p2
        End If
        If ZC < p3.Z Then
            ZC = p3.Z
            cPoint = p3
        End If
        If ZC < p4.Z Then
            ZC = p4.Z
            cPoint = p4
        End If
        If ZC < p5.Z Then
            ZC = p5.Z
            cPoint = p5
        End If
        If ZC < p6.Z Then
            ZC = p6.Z
            cPoint = p6
        End If
        If ZC < p7.Z Then
            ZC = p7.Z
            cPoint = p7
        End If
        If ZC < p8.Z Then
            ZC = p8.Z
            cPoint = p8
        End If

        ' The stored Z maximum wins only if nothing among the eight new corners exceeds it.
        If p9 Is Nothing Then
            m_cPZMax = New ICAOCommon.ICVector4d
        Else
            If ZC < p9.Z Then
                ZC = p9.Z
                cPoint = p9
            End If
        End If
        Return cPoint
    End Function

    ''' <summary>
    ''' Copies the element's transform to global from IronCAD's 16-value Data array into an
    ''' ICMatrix4d, row by row: Data(4*r+c) goes to Value(r,c), so Data(7) lands in row 1, column 3.
    ''' calcAssemblyBoundingBox needs this form for its multiply and translation calls.
    ''' </summary>
    Private Function GetICMtrxTransformToGlobal(ByVal cIZElement As ICADApi.IZElement) As ICAOCommon.ICMatrix4d
        Dim cIcMtrx As New ICAOCommon.ICMatrix4d
        Dim adRC(0 To 15) As Double
        Dim m_IZSceneEle = CType(cIZElement, ICADApi.IZSceneElement)
        Dim m_MathMtrx As ICADApi.IZMathMatrix
        m_MathMtrx = m_IZSceneEle.GetTransformToGlobal()
        Dim oGARSAVIKUnits As New GARSAVIKUnits(cIZElement)
        Dim Vect As Object
        ' Data is an untyped object and must hold at least 16 values; a shorter array throws on
        ' the first missing index.
        Vect = m_MathMtrx.Data
        cIcMtrx.Value(0, 0) = Vect(0)
        cIcMtrx.Value(0, 1) = Vect(1)
        cIcMtrx.Value(0, 2) = Vect(2)
        cIcMtrx.Value(0, 3) = Vect(3)
        cIcMtrx.Value(1, 0) = Vect(4)
        cIcMtrx.Value(1, 1) = Vect(5)
        cIcMtrx.Value(1, 2) = Vect(6)
        cIcMtrx.Value(1, 3) = Vect(7)
        cIcMtrx.Value(2, 0) = Vect(8)
        cIcMtrx.Value(2, 1) = Vect(9)
        cIcMtrx.Value(2, 2) = Vect(10)
        cIcMtrx.Value(2, 3) = Vect(11)
        cIcMtrx.Value(3, 0) = Vect(12)
        cIcMtrx.Value(3, 1) = Vect(13)
        cIcMtrx.Value(3, 2) = Vect(14)
        cIcMtrx.Value(3, 3) = Vect(15)
        Return cIcMtrx
    End Function

    ''' <summary>
    ''' Same row-by-row copy, but of the element's transform to its parent. The assembly branch
    ''' chains these for the ancestors, and each part corner is placed in one as its translation.
    ''' </summary>
    Private Function GetICMtrxTransformToParent(ByVal cIZElement As ICADApi.IZElement) As ICAOCommon.ICMatrix4d
        Dim cIcMtrx As New ICAOCommon.ICMatrix4d
        Dim adRC(0 To 15) As Double
        Dim m_IZSceneEle = CType(cIZElement, ICADApi.IZSceneElement)
        Dim m_MathMtrx As ICADApi.IZMathMatrix
        m_MathMtrx = m_IZSceneEle.GetTransformToParent()
        Dim oGARSAVIKUnits As New GARSAVIKUnits(cIZElement)
        Dim Vect As Object
        Vect = m_MathMtrx.Data
        cIcMtrx.Value(0, 0) = Vect(0)
        cIcMtrx.Value(0, 1) = Vect(1)
        cIcMtrx.Value(0, 2) = Vect(2)
        cIcMtrx.Value(0, 3) = Vect(3)
        cIcMtrx.Value(1, 0) = Vect(4)
        cIcMtrx.Value(1, 1) = Vect(5)
        cIcMtrx.Value(1, 2) = Vect(6)
        cIcMtrx.Value(1, 3) = Vect(7)
        cIcMtrx.Value(2, 0) = Vect(8)
        cIcMtrx.Value(2, 1) = Vect(9)
        cIcMtrx.Value(2, 2) = Vect(10)
        cIcMtrx.Value(2, 3) = Vect(11)
        cIcMtrx.Value(3, 0) = Vect(12)
        cIcMtrx.Value(3, 1) = Vect(13)
        cIcMtrx.Value(3, 2) = Vect(14)
        cIcMtrx.Value(3, 3) = Vect(15)
        Return cIcMtrx
    End Function

    ''' <summary>
    ''' Same row-by-row copy, applied to the element's position transform.
    ''' </summary>
    Private Function GetICMtrxPositionTransform(ByVal cIZElement As ICADApi.IZElement) As ICAOCommon.ICMatrix4d
        Dim cIcMtrx As New ICAOCommon.ICMatrix4d
        Dim adRC(0 To 15) As Double
        Dim m_IZSceneEle = CType(cIZElement, ICADApi.IZSceneElement)
        Dim m_MathMtrx As ICADApi.IZMathMatrix
        m_MathMtrx = m_IZSceneEle.GetPositionTransform()
        Dim oGARSAVIKUnits As New GARSAVIKUnits(cIZElement)
        Dim Vect As Object
        Vect = m_MathMtrx.Data
        cIcMtrx.Value(0, 0) = Vect(0)
        cIcMtrx.Value(0, 1) = Vect(1)
        cIcMtrx.Value(0, 2) = Vect(2)
        cIcMtrx.Value(0, 3) = Vect(3)
        cIcMtrx.Value(1, 0) = Vect(4)
        cIcMtrx.Value(1, 1) = Vect(5)
        cIcMtrx.Value(1, 2) = Vect(6)
        cIcMtrx.Value(1, 3) = Vect(7)
        cIcMtrx.Value(2, 0) = Vect(8)
        cIcMtrx.Value(2, 1) = Vect(9)
        cIcMtrx.Value(2, 2) = Vect(10)
        cIcMtrx.Value(2, 3) = Vect(11)
        cIcMtrx.Value(3, 0) = Vect(12)
        cIcMtrx.Value(3, 1) = Vect(13)
        cIcMtrx.Value(3, 2) = Vect(14)
        cIcMtrx.Value(3, 3) = Vect(15)
        Return cIcMtrx
    End Function
End Class
