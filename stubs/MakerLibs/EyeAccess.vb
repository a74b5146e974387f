' Stand-in helper for the maker libraries' own access to IronCAD's Eye object model (late-bound, no interop reference).
Namespace ICAOCommon

    ''' <summary>
    ''' The fixed Eye enum values both sides use (shared contract), and late-bound readers of the
    ''' position and anchor components. Values are page units and degrees.
    ''' </summary>
    Friend Module EyeAccess

        ' EyeShapeComponentTypes
        Friend Const triHistory As Integer = 0
        Friend Const triPosition As Integer = 3
        Friend Const triAnchor As Integer = 4
        ' EyePositionAndAnchorComponentVariables
        Friend Const triX As Integer = 0
        Friend Const triY As Integer = 1
        Friend Const triZ As Integer = 2
        Friend Const triRotX As Integer = 3
        Friend Const triRotY As Integer = 4
        Friend Const triRotZ As Integer = 5
        Friend Const triRotAngle As Integer = 6
        Friend Const triMirror As Integer = 7

        ''' <summary>
        ''' Finds a member of an IronCADCOMInterop enum that has no fixed value in the contract, by
        ''' name, among the loaded assemblies. Nothing when the enum is not loaded.
        ''' </summary>
        Friend Function EyeEnumValue(ByVal strEnum As String, ByVal strMember As String) As Object
            For Each objAsm As System.Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies()
                Try
                    Dim t As Type = objAsm.GetType("IronCADCOMInterop." & strEnum, False, True)
                    If t IsNot Nothing AndAlso t.IsEnum Then Return [Enum].Parse(t, strMember, True)
                Catch ex As Exception
                End Try
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Rotation(axis, angle) then Translation(X, Y, Z) built from the shape's position
        ''' (triPosition) or anchor (triAnchor) component. A shape without that component, or
        ''' whose component cannot be read, gives the identity.
        ''' </summary>
        Friend Function ComponentMatrix(ByVal objShape As Object, ByVal iComponent As Integer) As ICMatrix4d
            Dim cMtx As New ICMatrix4d
            If objShape Is Nothing Then Return cMtx
            Try
                Dim objComps As Object = objShape.Components(iComponent)
                If objComps Is Nothing OrElse CInt(objComps.Count) < 1 Then Return cMtx
                Dim objComp As Object = objComps.Item(1)
                Dim cAxis As New ICVector4d
                cAxis.SetPosition(VarValue(objComp, triRotX), VarValue(objComp, triRotY), VarValue(objComp, triRotZ))
                cMtx.SetRotationAboutArbitraryAxis(cAxis, VarValue(objComp, triRotAngle))
                cMtx.SetTranslation(VarValue(objComp, triX), VarValue(objComp, triY), VarValue(objComp, triZ))
            Catch ex As Exception
            End Try
            Return cMtx
        End Function

        Private Function VarValue(ByVal objComp As Object, ByVal iVar As Integer) As Double
            Dim objVal As Object = objComp.Variable(iVar).Value
            If objVal Is Nothing OrElse IsDBNull(objVal) Then Return 0
            Return CDbl(objVal)
        End Function

    End Module

End Namespace
