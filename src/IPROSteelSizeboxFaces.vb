' Finds the local bounding box of a part element's body and derives from it a start and end point
' on the box's Z centre line plus four lateral faces, one per X and Y side. Every derived point is
' moved to global coordinates with the element's transform and then converted from system length
' units to page units. CalculateBoundingBoxFaces must return True before the properties or
' GetMininalFaceDist are used; until then the face slots and the start and end points hold
' Nothing. GetMininalFaceDist compares face midpoints of this box with another box's faces to find
' the closest pair.
Option Strict Off
Option Explicit On

Imports System
Imports Ascent.Steels
Imports interop.IPROCompSupport

Imports interop.IPROComputation
Imports interop.ICApiIronCAD

Public Class IPROSteelSizeboxFaces

  ''' <summary>
  ''' One side of the box, held as two diagonally opposite corners, so MidPoint gives the face
  ''' centre; for example, corners (0,0,0) and (10,0,4) give (5,0,2).
  ''' </summary>
  Public Class LateralSteelFace

    Private m_cPtBound1 As New ICAOCommon.ICVector4d
    Private m_cPtBound2 As New ICAOCommon.ICVector4d

    Public ReadOnly Property BoundPoint1() As ICAOCommon.ICVector4d
      Get
        Return m_cPtBound1
      End Get
    End Property
    Public ReadOnly Property BoundPoint2() As ICAOCommon.ICVector4d
      Get
        Return m_cPtBound2
      End Get
    End Property
    Public ReadOnly Property MidPoint() As ICAOCommon.ICVector4d
      Get
        Dim cMidPt As New ICAOCommon.ICVector4d
        cMidPt.SetPosition((m_cPtBound1.X + m_cPtBound2.X) / 2, (m_cPtBound1.Y + m_cPtBound2.Y) / 2, (m_cPtBound1.Z + m_cPtBound2.Z) / 2)
        Return cMidPt
      End Get
    End Property
  End Class

  Private m_cIZElement As IZElement
  ''' <summary>
  ''' Slots 0 to 3 hold the Ymin, Xmin, Ymax and Xmax faces, in the order CalculateBoundingBoxFaces
  ''' fills them.
  ''' </summary>
  Private m_cSteelFaces(3) As LateralSteelFace
  Private m_cPtStart As ICAOCommon.ICVector4d
  Private m_cPtEnd As ICAOCommon.ICVector4d
  Public ReadOnly Property LateralSteelFaces() As LateralSteelFace()
    Get
      Return m_cSteelFaces
    End Get
  End Property

  Public Sub New(ByVal cIZElm As IZElement)
    m_cIZElement = cIZElm
  End Sub
  Public ReadOnly Property SteelStart() As ICAOCommon.ICVector4d
    Get
      Return m_cPtStart
    End Get
  End Property
  Public ReadOnly Property SteelEnd() As ICAOCommon.ICVector4d
    Get
      Return m_cPtEnd
    End Get
  End Property
  Public Function CalculateBoundingBoxFaces() As Boolean
    ' Non-part elements return False at once; a body with no bounding box also ends with False,
    ' the Boolean default, because the If block is skipped.
    If m_cIZElement.Type <> eZElementType.Z_ELEMENT_PART Then Return False
    Dim units As New IPROUnits(m_cIZElement)

    Dim cPart As IZPart
    cPart = m_cIZElement

    Dim cZBody As IZBody
    cZBody = cPart.GetBody(True)

    Dim dBoundingBox As Object

    ' Indices 0 to 2 are read as the minimum corner and 3 to 5 as the maximum corner.
    dBoundingBox = cZBody.GetBoundingBox

    If Not IsNothing(dBoundingBox) Then
      m_cSteelFaces(0) = New LateralSteelFace
      m_cSteelFaces(1) = New LateralSteelFace
      m_cSteelFaces(2) = New LateralSteelFace
      m_cSteelFaces(3) = New LateralSteelFace
      m_cPtStart = New ICAOCommon.ICVector4d
      m_cPtEnd = New ICAOCommon.ICVector4d

      Dim cSceneElm As IZSceneElement = m_cIZElement
      Dim cMatrix As IZMathMatrix = cSceneElm.GetTransformToGlobal()

      Dim Points(2) As Double
      Dim cMathUtils As IZMathUtility = m_cIZElement.Application()
      ' Points is a three-element zero array used only to create the two points, whose coordinates
      ' are overwritten just below.
      Dim cPoint1 As IZMathPoint = cMathUtils.CreateMathPoint(Points)
      Dim cPoint2 As IZMathPoint = cMathUtils.CreateMathPoint(Points)

      cPoint1.X = dBoundingBox(0)
      cPoint1.Y = dBoundingBox(1)
      cPoint1.Z = dBoundingBox(2)

      cPoint2.X = dBoundingBox(3)
      cPoint2.Y = dBoundingBox(4)
      cPoint2.Z = dBoundingBox(5)

      ' cPt and cPt1 are reused for every derived point, and all three coordinates are set each
      ' time, so nothing carries over between points.
      Dim cPt As New ZMathPoint
      Dim cPt1 As New ZMathPoint
      ' The start point is the centre of the min-Z face and the end point, set next, is the centre
      ' of the max-Z face. Each point is transformed while still in local system units and only
      ' then converted.
      cPt.X = (cPoint1.X + cPoint2.X) / 2
      cPt.Y = (cPoint1.Y + cPoint2.Y) / 2
      cPt.Z = cPoint1.Z
      cPt.TransformBy(cMatrix)
      ConvertPointLength(cPt)
      m_cPtStart.SetPosition(cPt.X, cPt.Y, cPt.Z)

      cPt.X = (cPoint1.X + cPoint2.X) / 2
      cPt.Y = (cPoint1.Y + cPoint2.Y) / 2
      cPt.Z = cPoint2.Z
      cPt.TransformBy(cMatrix)
      ConvertPointLength(cPt)
      m_cPtEnd.SetPosition(cPt.X, cPt.Y, cPt.Z)

      'Y = Ymin
      cPt.X = cPoint1.X
      cPt.Y = cPoint1.Y
      cPt.Z = cPoint1.Z
      cPt1.X = cPoint2.X
      cPt1.Y = cPoint1.Y
      cPt1.Z = cPoint2.Z
      cPt.TransformBy(cMatrix)
      cPt1.TransformBy(cMatrix)
      ConvertPointLength(cPt)
      ConvertPointLength(cPt1)
      ' Each face keeps the corner at the minimum of the other two axes and the corner at their
      ' maximum, so the two bound points are diagonal.
      m_cSteelFaces(0).BoundPoint1.SetPosition(cPt.X, cPt.Y, cPt.Z)
      m_cSteelFaces(0).BoundPoint2.SetPosition(cPt1.X, cPt1.Y, cPt1.Z)

      'X = Xmin
      cPt.X = cPoint1.X
      cPt.Y = cPoint1.Y
      cPt.Z = cPoint1.Z
      cPt1.X = cPoint1.X
      cPt1.Y = cPoint2.Y
      cPt1.Z = cPoint2.Z
      cPt.TransformBy(cMatrix)
      cPt1.TransformBy(cMatrix)
      ConvertPointLength(cPt)
      ConvertPointLength(cPt1)
      m_cSteelFaces(1).BoundPoint1.SetPosition(cPt.X, cPt.Y, cPt.Z)
      m_cSteelFaces(1).BoundPoint2.SetPosition(cPt1.X, cPt1.Y, cPt1.Z)

      'Y = Ymax
      cPt.X = cPoint1.X
      cPt.Y = cPoint2.Y
      cPt.Z = cPoint1.Z
      cPt1.X = cPoint2.X
      cPt1.Y = cPoint2.Y
      cPt1.Z = cPoint2.Z
      cPt.TransformBy(cMatrix)
      cPt1.TransformBy(cMatrix)
      ConvertPointLength(cPt)
      ConvertPointLength(cPt1)
      m_cSteelFaces(2).BoundPoint1.SetPosition(cPt.X, cPt.Y, cPt.Z)
      m_cSteelFaces(2).BoundPoint2.SetPosition(cPt1.X, cPt1.Y, cPt1.Z)

      'X = Xmax
      cPt.X = cPoint2.X
      cPt.Y = cPoint1.Y
      cPt.Z = cPoint1.Z
      cPt1.X = cPoint2.X
      cPt1.Y = cPoint2.Y
      cPt1.Z = cPoint2.Z
      cPt.TransformBy(cMatrix)
      cPt1.TransformBy(cMatrix)
      ConvertPointLength(cPt)
      ConvertPointLength(cPt1)
      m_cSteelFaces(3).BoundPoint1.SetPosition(cPt.X, cPt.Y, cPt.Z)
      m_cSteelFaces(3).BoundPoint2.SetPosition(cPt1.X, cPt1.Y, cPt1.Z)
      Return True
    End If
  End Function
  ''' <summary>
  ''' Checks all 16 pairs of this box's faces against the given faces. Because the test is strict, a
  ''' tie keeps the first pair found. Both arrays need four filled entries. iId1 and iId2 stay
  ''' unchanged if no distance falls below 1.0E+16.
  ''' </summary>
  Public Function GetMininalFaceDist(ByVal cSteelFaces() As LateralSteelFace, ByRef iId1 As Integer, ByRef iId2 As Integer) As Double
    Dim dTmp As Double
    Dim dMin As Double = 1.0E+16
    For i As Integer = 0 To 3
      For j As Integer = 0 To 3
        dTmp = CalcPointDistance(m_cSteelFaces(i).MidPoint, cSteelFaces(j).MidPoint)
        If dTmp < dMin Then
          iId1 = i
          iId2 = j
          dMin = dTmp
        End If
      Next j
    Next i
    Return dMin
  End Function
  Private Sub ConvertPointLength(ByRef cIZPt As ZMathPoint)
    ' A new IPROUnits is built on each call. Each coordinate is converted in place through the
    ' ByRef point.
    Dim units As New IPROUnits(m_cIZElement)
    cIZPt.X = units.ConvertUnits(Nothing, cIZPt.X, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, IPROUnits.ICUnit.UNIT_PAGEUNITS)
    cIZPt.Y = units.ConvertUnits(Nothing, cIZPt.Y, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, IPROUnits.ICUnit.UNIT_PAGEUNITS)
    cIZPt.Z = units.ConvertUnits(Nothing, cIZPt.Z, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, IPROUnits.ICUnit.UNIT_PAGEUNITS)
  End Sub
End Class
