Imports interop.ICApiIronCAD

''' <summary>
''' What a drop gives a new part: where it lands and the steel it was dropped over, with the attach points of the two.
''' </summary>
Public Class Placement

    ''' <summary>The shape whose history gets the new part (an assembly or the scene root).</summary>
    Public Property Parent As Object

    ''' <summary>Position of the new part in its parent, in page units; rotation axis and angle in degrees.</summary>
    Public Property VecPosition As New ICAOCommon.ICVector4d
    Public Property VecRotation As New ICAOCommon.ICVector4d
    Public Property AngleRotation As Double

    ''' <summary>The part was dropped near the start (connector side 1) or the end of the steel under it.</summary>
    Public Property AttachedToStart As Boolean
    Public Property AttachedToEnd As Boolean

    ''' <summary>0-based connector indexes of the dropped part (landing) and of the steel under it (over drop); -1 for none.</summary>
    Public Property LandingAttachPointIndex As Integer = -1
    Public Property OverDropAttachPointIndex As Integer = -1

    ''' <summary>Connector names of the attach points, written when the two parts are joined.</summary>
    Public Property LandingAttachPointName As String = ""
    Public Property OverDropAttachPointName As String = ""

    ''' <summary>The steel dropped over: its tree shape and its element; Nothing for a drop in the air.</summary>
    Public Property TShapeOverDrop As Object
    Public Property IZElementOverDrop As IZElement

    ''' <summary>The wire dropped on, the 0-based index of the edge hit and that edge's length in page units.</summary>
    Public Property WireElement As IZElement
    Public Property WireIndex As Integer
    Public Property WireLength As Double

    Public ReadOnly Property PlacedOnWire As Boolean
        Get
            Return WireElement IsNot Nothing
        End Get
    End Property

    Public Function IsWireValidForSweep() As Boolean
        Dim cIZWire As IZWire = WireElement
        Return cIZWire.ValidForSweepPath
    End Function

    ''' <summary>
    ''' The 0-based index of the element's connector with this name; -1 when it has none.
    ''' </summary>
    Public Function GetConnectorIndexByName(ByVal cIZElement As IZElement, ByVal strName As String) As Integer
        Dim cIZConnMgr As IZConnectorMgr = cIZElement
        For i As Integer = 0 To cIZConnMgr.GetConnectorsCount - 1
            If cIZConnMgr.GetConnectorNameByIndex(i) = strName Then Return i
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Places copies of the steel along the other edges of the wire it was dropped on, or along the
    ''' other curves of the 2D profile it was dropped on.
    ''' </summary>
    Public Sub PlaceSteelsOnWire(ByVal cSteel As IPROSteels)
        If WireElement.Type = eZElementType.Z_ELEMENT_PROFILE Or WireElement.Type = eZElementType.Z_ELEMENT_PROFILE_PART Then
            Call New IPROPlaceAlongProfile().PlaceSteelsOnProfile(cSteel, WireElement, WireIndex)
        Else
            Call New GARSAVIKPlaceAlongWire().PlaceSteelsOnWire(cSteel, WireElement, WireIndex)
        End If
    End Sub

End Class
