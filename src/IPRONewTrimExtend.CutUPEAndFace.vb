' Builds a channel-shaped steel section as an extruded shape under the first history component of
' a given parent, then fixes its position, size box and move behaviour before returning it. The
' profile is drawn as one closed path inside the extrude's profile, replacing any paths it already
' had. A small nested Face class holds a center point, a normal direction and a model element
' together.
Imports ICAPIIRONCADLib


Imports System.Globalization.CultureInfo


Imports IronCADCOMInterop
Imports IRONCAD.OM.CXObjects.Shapes
Imports PolygonTessellation
Imports ICAOCommon

Imports Infragistics.Win.UltraWinToolTip
Imports Infragistics.Win.UltraWinEditors
Partial Public Class IPRONewTrimExtend

    'Inserimento 04-02-2013
    'Modificato il 27/10/2014 Proof 1
    'Modificato il 28/02/2019

    'nuova funzione per creazione profilato fustellato
    Private Function CreateCutUPE(ByVal Parent As Object, ByVal dblH As Double, ByVal dblB As Double, ByVal dblA As Double, ByVal dblE As Double, ByVal dblR As Double, ByVal dblR1 As Double, ByVal dblLen As Double) As Object
        Dim HShape As Object

        HShape = Parent.Components(EyeShapeComponentTypes.triHistory).Item(1)
        HShape = Parent.Components(EyeShapeComponentTypes.triHistory).Item(1)

        Dim NewShape As Object
        ' The new extrude is added to the history component taken above, so Parent must already
        ' have at least one history component.
        NewShape = HShape.Shapes(EyeShapeTypes.triExtrudeShape).Add()
        InitializeSizebox(NewShape, dblB, dblH, dblLen)
        Dim dblX As Double, dblY As Double, dblZ As Double
        GetShapePosition(NewShape, dblX, dblY, dblZ)
        ' Keeps the Z the shape was given but zeroes X and Y, and only then locks the position.
        SetShapePosition(NewShape, 0, 0, dblZ)
        SetLockPosition(NewShape)

        SetShapeAnchorPosition(NewShape, dblH, dblB, 0)        ' Per spostare roware sul sistema cartesiano

        NewShape.name = "Steel"
        Dim Pro, oPath As Object, Sizebox
        Pro = NewShape.Components(EyeShapeComponentTypes.triProfile).Item(1)
        Dim oProfile As Object
        oProfile = Pro.Profile


        ' Uses the same (dblH, dblB) order as the anchor call above, so profile and anchor stay
        ' aligned.
        SetShapePosition(oProfile, (dblH), (dblB), 0)
        Dim i As Integer
        ' The count is read once at loop start and Item(1) is removed on each pass, so every
        ' existing path is cleared. Nothing is left for the new path to merge with.
        For i = 1 To oProfile.Components(EyeShapeComponentTypes.triPath).Count
            oProfile.Components(EyeShapeComponentTypes.triPath).Remove(oProfile.Components(EyeShapeComponentTypes.triPath).Item(1))
        Next


        oPath = oProfile.Components(EyeShapeComponentTypes.triPath).Add

        ' Closed outline: flanges of width dblB and thickness dblE, web of thickness dblA at x
        ' 0..dblA. For example, with dblH=100 and dblE=8 the top flange spans y 50 to 42.
        oPath.SetStartPoint(0, dblH / 2)
        oPath.AddLineTo(dblB, dblH / 2)
        oPath.AddLineTo(dblB, dblH / 2 - dblE)
        oPath.AddLineTo(dblA, dblH / 2 - dblE)
        oPath.AddLineTo(dblA, -dblH / 2 + dblE)
        oPath.AddLineTo(dblB, -dblH / 2 + dblE)
        oPath.AddLineTo(dblB, -dblH / 2)
        oPath.AddLineTo(0, -dblH / 2)
        oPath.AddLineTo(0, dblH / 2)

        ' Fillets are placed by index in the path just built, so changing the point order above
        ' moves them.
        oPath.AddFilletAt(1, dblR1)
        oPath.AddFilletAt(5, dblR)
        oPath.AddFilletAt(7, dblR)
        oPath.AddFilletAt(11, dblR1)

        ''Settaggio del variabile dello shape Hide Height handles
        Sizebox = NewShape.Components(EyeShapeComponentTypes.triSizeBox).Item(1)
        Sizebox.Variable(EyeSizeboxComponentVariables.triHideHeightHandles).Value = 0
        Sizebox.Variable(EyeSizeboxComponentVariables.triDisplayType).Value = EyeSizeboxDisplayTypes.triHandles

        Dim ShapeBehaviour As Object

        ' Reuses an existing UI behaviour component if there is one, so repeated calls do not
        ' stack extra components.
        If NewShape.Components(EyeShapeComponentTypes.triUIBehavior).Count = 0 Then
            ShapeBehaviour = NewShape.Components(EyeShapeComponentTypes.triUIBehavior).Add
        Else
            ShapeBehaviour = NewShape.Components(EyeShapeComponentTypes.triUIBehavior).Item(1)
        End If
        ShapeBehaviour.Variable(EyeBehaviorComponentVariables.triMoveControl).Value = EyeMoveBehaviorTypes.triNoMove 'L'oggetto verra inserito alla posizione desiderata

        ' Update rebuilds the geometry before the size box is reset to fit it.
        NewShape.Update()
        NewShape.ResetSizeBox()

        Return NewShape
    End Function

    Private Class Face
        Private m_cPtCenter As New ICVector4d
        Public ReadOnly Property Center() As ICVector4d
            Get
                Return (m_cPtCenter)
            End Get
        End Property
        Private m_cVecNormal As New ICVector4d
        Public ReadOnly Property Direction() As ICVector4d
            Get
                Return (m_cVecNormal)
            End Get
        End Property
        Private m_cIZElement As interop.ICApiIronCAD.IZElement
        Public ReadOnly Property IZElement() As interop.ICApiIronCAD.IZElement
            Get
                Return (m_cIZElement)
            End Get
        End Property

        ''' <summary>
        ''' Copies the coordinates into this object's own vectors instead of keeping the caller's
        ''' instances.
        ''' </summary>
        Public Sub New(ByVal cPtCenter As ICVector4d, ByVal cVecNormal As ICVector4d, ByVal cIZElm As interop.ICApiIronCAD.IZElement)
            m_cPtCenter.SetPosition(cPtCenter.X, cPtCenter.Y, cPtCenter.Z)
            m_cVecNormal.SetPosition(cVecNormal.X, cVecNormal.Y, cVecNormal.Z)
            m_cIZElement = cIZElm
        End Sub
    End Class

End Class
