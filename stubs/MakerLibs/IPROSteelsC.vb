' Stand-in for the maker's IPROSteelsC library (custom steels): re-reads a custom steel's size box.
Namespace IPROSteelsC

    ''' <summary>
    ''' Custom steel shape. Updating re-reads the size box and writes nothing.
    ''' </summary>
    Public Class IPROSteelsC

        Private m_objShape As Object
        Private m_dblHeight As Double
        Private m_dblLength As Double
        Private m_dblWidth As Double

        Public Sub New(ByVal objShape As Object)
            m_objShape = objShape
        End Sub

        Public Sub updateSteelInformation(ByVal objShape As Object)
            m_objShape = objShape
            Dim objType As Object = ICAOCommon.EyeEnumValue("EyeShapeComponentTypes", "triSizeBox")
            If objShape Is Nothing OrElse objType Is Nothing Then Exit Sub
            Dim objBox As Object = objShape.Components(objType).Item(1)
            m_dblHeight = CDbl(objBox.Variable(ICAOCommon.EyeEnumValue("EyeSizeboxComponentVariables", "triHeight")).Value)
            m_dblLength = CDbl(objBox.Variable(ICAOCommon.EyeEnumValue("EyeSizeboxComponentVariables", "triLength")).Value)
            m_dblWidth = CDbl(objBox.Variable(ICAOCommon.EyeEnumValue("EyeSizeboxComponentVariables", "triWidth")).Value)
        End Sub

    End Class

End Namespace
