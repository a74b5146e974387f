' Applies an edge treatment to the first sweep component of a shape by setting its chamfer and
' blend variables from the shared m_dblChamferRound value: equal left and right chamfers, a blend,
' or all zero. Each setter zeroes the other variables, so at most one treatment is active, and any
' exception is swallowed. An angle helper returns a direction in radians.
Imports IronCADCOMInterop
Imports System.Math
Imports System.Windows.Forms

Partial Public Class IPROSteelEndCap

#Region "Variables"

#End Region

    Private Sub SetBevelChamfer(ByVal objIShape As Object)

        ' A failure to reach the sweep component leaves the shape unchanged with no error
        ' reported.
        Try

            With objIShape.Components(EyeShapeComponentTypes.triSweep).Item(1)

                .Variable(EyeSolidComponentVariables.triBlendSide) = 0
                .Variable(EyeSolidComponentVariables.triChamferSideLeft) = m_dblChamferRound
                .Variable(EyeSolidComponentVariables.triChamferSideRight) = m_dblChamferRound

            End With

        Catch ex As Exception

        End Try

    End Sub

    Private Sub SetBevelRound(ByVal objIShape As Object)

        Try

            With objIShape.Components(EyeShapeComponentTypes.triSweep).Item(1)

                .Variable(EyeSolidComponentVariables.triChamferSideLeft) = 0
                .Variable(EyeSolidComponentVariables.triChamferSideRight) = 0
                .Variable(EyeSolidComponentVariables.triBlendSide) = m_dblChamferRound

            End With

        Catch ex As Exception

        End Try

    End Sub

    Private Sub ClearBevels(ByVal objIShape As Object)

        Try

            With objIShape.Components(EyeShapeComponentTypes.triSweep).Item(1)

                .Variable(EyeSolidComponentVariables.triBlendSide) = 0
                .Variable(EyeSolidComponentVariables.triChamferSideLeft) = 0
                .Variable(EyeSolidComponentVariables.triChamferSideRight) = 0

            End With

        Catch ex As Exception

        End Try

    End Sub

    Private Function Atn2(ByVal X As Double, ByVal Y As Double) As Single

        ' A zero Y would make Sign(-Y) zero and force every result to 0, and would divide by zero.
        If Y = 0.0 Then Y = 0.0000000000001
        ' Gives the direction of (X, Y) in radians: X=-1, Y=1 gives -1*(-PI/4-PI/2)=3*PI/4; Y=0
        ' gives about 0 or PI.
        Atn2 = Sign(-Y) * (Sign(X) * Atan(Abs(X) / Abs(Y)) - PI / 2)

    End Function

    ' Computes the angle between two points
    Private Function CalcAngleBetweenTwoPoints(ByVal dx1 As Double, ByVal dy1 As Double, ByVal dx2 As Double, ByVal dy2 As Double) As Double

        ' The angle is measured from the first point towards the second.
        Dim dAngle As Double = Me.Atn2(dx2 - dx1, dy2 - dy1)
        Return dAngle

    End Function


End Class
