Imports GARSAVIKMain.Base

Partial Public Class IPROSteels

#Region "Declarations"

    ' Enumerated types
#Region " Steel Types "

    ''' <summary>
    ''' Values start at 1; 0 is no section type.
    ''' </summary>
    Public Enum SteelTypes
        PROF_TYPE_HE = 1
        PROF_TYPE_IPN = 2
        PROF_TYPE_UPN = 3
        PROF_TYPE_L = 4
        PROF_TYPE_T = 5
        PROF_TYPE_TARR = 6
        PROF_TYPE_TUBO = 7
        PROF_TYPE_CAVRETT = 8
        PROF_TYPE_CAVQUADRO = 9
        PROF_TYPE_PIATTO = 10
        PROF_TYPE_TONDO = 11
        PROF_TYPE_QUADRO = 12
        PROF_TYPE_OMEGA = 13
        PROF_TYPE_C = 14
        PROF_TYPE_LF = 15
        PROF_TYPE_Z = 16
        PROF_TYPE_U = 17
        PROF_TYPE_TUBOPEN = 18
        PROF_TYPE_UPE = 19
        ' The names the library rib compares with the section type. A rib stands beside the web of the
        ' I sections (IShape HE, IShapeRnd IPN with its rounded flange toes). UPN and L are refused: their
        ' LRib is the whole flange B, so the rib's L (LRib + A/2) would run past it; so are the flat and
        ' the round bar. The HE-B, HE-M and IPE series are no types of their own here (HE and IPN hold
        ' them), so those names match no section.
        IShape = PROF_TYPE_HE
        IShapeRnd = PROF_TYPE_IPN
        Trave_L = PROF_TYPE_L
        UPN = PROF_TYPE_UPN
        RubberFlat = PROF_TYPE_PIATTO
        RaggioS = PROF_TYPE_TONDO
        Trave_HE_B = 0
        Trave_HE_M = 0
        Trave_IPE = 0
    End Enum

#End Region

#End Region
    Private Sub SetSteelFinish(ByVal objShape As Object, ByVal icolor As Integer)

        ' A missing shape is ignored.
        If Not objShape Is Nothing Then
            'Imposta il colore della Finish (se presente)
            Dim objFCollection As Object = objShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triShapeFinish)
            Dim objF As Object
            If objFCollection.Count = 0 Then
                ' A shape with no finish gets one added, so the color is always applied.
                objF = objFCollection.Add
            Else
                ' Only the first finish gets the color; any further finishes keep theirs.
                objF = objFCollection.Item(1)
            End If
            objF.SurfaceFinish.SurfaceColor = icolor
            ' Refresh so the new color is shown.
            objShape.Update()
        End If

    End Sub


    Private Sub ResetSteelFinish(ByVal objShape As Object)

        Dim objF As New ICAOCommon.ICSurfaceFinish
        ' The shape is attached before AssignDefaults so the defaults go to its finish.
        objF.Shape = objShape
        objF.AssignDefaults()
        objF = Nothing
        objShape.update()

    End Sub

End Class
