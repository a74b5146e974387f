' Builds and sizes the parametric parts of a steel stair inside the assembly m_cIZAssStairs: the
' lateral stringers held in m_cIZLateralDx and m_cIZLateralSx, a template step, its linked copies
' and a landing. Lengths pass through IPROUnits.ConvertUnits from page units to system length
' units before being written to named model parameters, while the lateral angle is written
' directly in radians. SetLateralWidth stores the lateral width in m_dSteelL, which CreateStep,
' PlaceStep and ApplyParamsToStep later read to narrow and shift the steps, so the width must be
' set before any step is built. CreateStep must run before CopyStepElement, because it fills
' m_cIZStepElement, the element that every copy links to. Errors from the CAD API are caught and
' ignored, so a missing parameter or file leaves the model unchanged instead of raising.
Imports Infragistics.Win.UltraWinListView
Imports IPRO.Library.Data
Imports Infragistics.Win
Imports System.Runtime.InteropServices

Imports interop

Imports cx = ICAO.cx_ICAOCommon
Imports pEx = IPROMain
Imports pDLg = Profilati.IPRODialogMgr
Imports pCom = IPROSteelsC


Partial Public Class IPROSteelStairs


    '------------------------------------------------------------------------------------------------------------
    Public Sub SetLateralWidth(ByVal dVal As Double)
        ' Both lateral elements receive the same value, each inside its own Try, so a failure on
        ' the first lateral does not stop the second from being updated; a lateral that is Nothing
        ' is simply skipped.
        If m_cIZLateralDx IsNot Nothing Then
            Dim objUTMain As New IPROUnits(m_cIZLateralDx)
            Dim cIZSceEle As ICApiIronCAD.IZSceneElement
            cIZSceEle = m_cIZLateralDx
            Try
                Dim cIZParMgr As ICApiIronCAD.IZParameterMgr
                cIZParMgr = cIZSceEle.ParameterMgr
                Dim cIZParam As ICApiIronCAD.IZParameter
                ' A model without a "Width" parameter is left untouched, with no error raised.
                cIZParam = cIZParMgr.GetParameterByName("Width")
                If cIZParam IsNot Nothing Then
                    Dim objWidth
                    objWidth = _
                        objUTMain.ConvertUnits(Nothing, dVal, _
                                               IPROUnits.ICUnit.UNIT_PAGEUNITS, _
                                               IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                    cIZParam.Value = objWidth
                End If
            Catch ex As Exception
            End Try
        End If

        ' Same steps as above, applied to the second lateral element.
        If m_cIZLateralSx IsNot Nothing Then
            Dim objUTMain As New IPROUnits(m_cIZLateralSx)
            Dim cIZSceEle As ICApiIronCAD.IZSceneElement
            cIZSceEle = m_cIZLateralSx
            Try
                Dim cIZParMgr As ICApiIronCAD.IZParameterMgr
                cIZParMgr = cIZSceEle.ParameterMgr
                Dim cIZParam As ICApiIronCAD.IZParameter
                cIZParam = cIZParMgr.GetParameterByName("Width")
                If cIZParam IsNot Nothing Then
                    Dim objWidth
                    objWidth = _
                        objUTMain.ConvertUnits(Nothing, dVal, _
                                               IPROUnits.ICUnit.UNIT_PAGEUNITS, _
                                               IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                    cIZParam.Value = objWidth
                End If
            Catch ex As Exception
            End Try
        End If
        ' Stored even when neither lateral exists, because the step width and X offset are derived
        ' from it later; for example, a stair width of 800 with m_dSteelL = 50 and both
        ' m_iPosition and m_iPlacement at 0 gives steps 700 wide.
        m_dSteelL = dVal
    End Sub


    ''' <summary>
    ''' Same per-lateral pattern as SetLateralWidth, applied to the "Thickness" parameter; unlike
    ''' the width, the value is not kept in a field, so no step calculation depends on it.
    ''' </summary>
    Public Sub SetLateralThickness(ByVal dVal As Double)
        If m_cIZLateralDx IsNot Nothing Then
            Dim objUTMain As New IPROUnits(m_cIZLateralDx)
            Dim cIZSceEle As ICApiIronCAD.IZSceneElement
            cIZSceEle = m_cIZLateralDx
            Try
                Dim cIZParMgr As ICApiIronCAD.IZParameterMgr
                cIZParMgr = cIZSceEle.ParameterMgr
                Dim cIZParam As ICApiIronCAD.IZParameter
                cIZParam = cIZParMgr.GetParameterByName("Thickness")
                If cIZParam IsNot Nothing Then
                    Dim objThickness
                    objThickness = _
                        objUTMain.ConvertUnits(Nothing, dVal, _
                                               IPROUnits.ICUnit.UNIT_PAGEUNITS, _
                                               IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                    cIZParam.Value = objThickness
                End If
            Catch ex As Exception
            End Try
        End If

        If m_cIZLateralSx IsNot Nothing Then
            Dim objUTMain As New IPROUnits(m_cIZLateralSx)
            Dim cIZSceEle As ICApiIronCAD.IZSceneElement
            cIZSceEle = m_cIZLateralSx
            Try
                Dim cIZParMgr As ICApiIronCAD.IZParameterMgr
                cIZParMgr = cIZSceEle.ParameterMgr
                Dim cIZParam As ICApiIronCAD.IZParameter
                cIZParam = cIZParMgr.GetParameterByName("Thickness")
                If cIZParam IsNot Nothing Then
                    Dim objThickness
                    objThickness = _
                        objUTMain.ConvertUnits(Nothing, dVal, _
                                               IPROUnits.ICUnit.UNIT_PAGEUNITS, _
                                               IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                    cIZParam.Value = objThickness
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Writes the "C" parameter to both laterals using the same conversion and independent error
    ''' handling as the other setters.
    ''' </summary>
    Public Sub SetLateralFlangeC(ByVal dVal As Double)
        If m_cIZLateralDx IsNot Nothing Then
            Dim objUTMain As New IPROUnits(m_cIZLateralDx)
            Dim cIZSceEle As ICApiIronCAD.IZSceneElement
            cIZSceEle = m_cIZLateralDx
            Try
                Dim cIZParMgr As ICApiIronCAD.IZParameterMgr
                cIZParMgr = cIZSceEle.ParameterMgr
                Dim cIZParam As ICApiIronCAD.IZParameter
                cIZParam = cIZParMgr.GetParameterByName("C")
                If cIZParam IsNot Nothing Then
                    Dim objC
                    objC = _
                        objUTMain.ConvertUnits(Nothing, dVal, _
                                               IPROUnits.ICUnit.UNIT_PAGEUNITS, _
                                               IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                    cIZParam.Value = objC
                End If
            Catch ex As Exception
            End Try
        End If

        If m_cIZLateralSx IsNot Nothing Then
            Dim objUTMain As New IPROUnits(m_cIZLateralSx)
            Dim cIZSceEle As ICApiIronCAD.IZSceneElement
            cIZSceEle = m_cIZLateralSx
            Try
                Dim cIZParMgr As ICApiIronCAD.IZParameterMgr
                cIZParMgr = cIZSceEle.ParameterMgr
                Dim cIZParam As ICApiIronCAD.IZParameter
                cIZParam = cIZParMgr.GetParameterByName("C")
                If cIZParam IsNot Nothing Then
                    Dim objC
                    objC = _
                        objUTMain.ConvertUnits(Nothing, dVal, _
                                               IPROUnits.ICUnit.UNIT_PAGEUNITS, _
                                               IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                    cIZParam.Value = objC
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Writes the converted value to the "Length" parameter of each lateral; a lateral whose model
    ''' lacks that parameter keeps its current length.
    ''' </summary>
    Private Sub SetLateralLength(ByVal dVal As Double)
        If m_cIZLateralDx IsNot Nothing Then
            Dim objUTMain As New IPROUnits(m_cIZLateralDx)
            Dim cIZSceEle As ICApiIronCAD.IZSceneElement
            cIZSceEle = m_cIZLateralDx
            Try
                Dim cIZParMgr As ICApiIronCAD.IZParameterMgr
                cIZParMgr = cIZSceEle.ParameterMgr
                Dim cIZParam As ICApiIronCAD.IZParameter
                cIZParam = cIZParMgr.GetParameterByName("Length")
                If cIZParam IsNot Nothing Then
                    Dim objWidth
                    objWidth = _
                        objUTMain.ConvertUnits(Nothing, dVal, _
                                               IPROUnits.ICUnit.UNIT_PAGEUNITS, _
                                               IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                    cIZParam.Value = objWidth
                End If
            Catch ex As Exception
            End Try
        End If

        If m_cIZLateralSx IsNot Nothing Then
            Dim objUTMain As New IPROUnits(m_cIZLateralSx)
            Dim cIZSceEle As ICApiIronCAD.IZSceneElement
            cIZSceEle = m_cIZLateralSx
            Try
                Dim cIZParMgr As ICApiIronCAD.IZParameterMgr
                cIZParMgr = cIZSceEle.ParameterMgr
                Dim cIZParam As ICApiIronCAD.IZParameter
                cIZParam = cIZParMgr.GetParameterByName("Length")
                If cIZParam IsNot Nothing Then
                    Dim objWidth
                    objWidth = _
                        objUTMain.ConvertUnits(Nothing, dVal, _
                                               IPROUnits.ICUnit.UNIT_PAGEUNITS, _
                                               IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                    cIZParam.Value = objWidth
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Writes the complement of the stair angle, in radians, to both laterals; with
    ''' m_dblStairsAngle = 35 the value is (90 - 35) * PI / 180 ≈ 0.960.
    ''' </summary>
    Private Sub SetLateralAngle()
        Dim dblStairAngleRad As Double = (90.0 - m_dblStairsAngle) * Math.PI / 180.0

        If m_cIZLateralDx IsNot Nothing Then
            Dim objUTMain As New IPROUnits(m_cIZLateralDx)
            Dim cIZSceEle As ICApiIronCAD.IZSceneElement
            cIZSceEle = m_cIZLateralDx
            Try
                Dim cIZParMgr As ICApiIronCAD.IZParameterMgr
                cIZParMgr = cIZSceEle.ParameterMgr
                Dim cIZParam As ICApiIronCAD.IZParameter
                cIZParam = cIZParMgr.GetParameterByName("Angle")
                If cIZParam IsNot Nothing Then
                    ' The angle goes in without ConvertUnits, since that conversion is applied
                    ' only to lengths here.
                    cIZParam.Value = dblStairAngleRad
                End If
            Catch ex As Exception
            End Try
        End If

        If m_cIZLateralSx IsNot Nothing Then
            Dim objUTMain As New IPROUnits(m_cIZLateralSx)
            Dim cIZSceEle As ICApiIronCAD.IZSceneElement
            cIZSceEle = m_cIZLateralSx
            Try
                Dim cIZParMgr As ICApiIronCAD.IZParameterMgr
                cIZParMgr = cIZSceEle.ParameterMgr
                Dim cIZParam As ICApiIronCAD.IZParameter
                cIZParam = cIZParMgr.GetParameterByName("Angle")
                If cIZParam IsNot Nothing Then
                    cIZParam.Value = dblStairAngleRad
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Copies the overall stair length and height (m_dblStairsLength and m_dblStairsHeight) into
    ''' the "StairLength" and "StairHeight" parameters of each lateral.
    ''' </summary>
    Public Sub SetLateralStairValues()
        If m_cIZLateralDx IsNot Nothing Then
            Dim objUTMain As New IPROUnits(m_cIZLateralDx)
            Dim cIZSceEle As ICApiIronCAD.IZSceneElement
            cIZSceEle = m_cIZLateralDx

            Try
                Dim cIZParMgr As ICApiIronCAD.IZParameterMgr
                cIZParMgr = cIZSceEle.ParameterMgr
                Dim cIZParam As ICApiIronCAD.IZParameter
                cIZParam = cIZParMgr.GetParameterByName("StairLength")
                If cIZParam IsNot Nothing Then
                    Dim objWidth
                    objWidth = _
                        objUTMain.ConvertUnits(Nothing, m_dblStairsLength, _
                                               IPROUnits.ICUnit.UNIT_PAGEUNITS, _
                                               IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                    cIZParam.Value = objWidth
                End If
            Catch ex As Exception
            End Try

            ' A separate Try means a failure while writing StairLength does not prevent
            ' StairHeight from being written.
            Try
                Dim cIZParMgr As ICApiIronCAD.IZParameterMgr
                cIZParMgr = cIZSceEle.ParameterMgr
                Dim cIZParam As ICApiIronCAD.IZParameter
                cIZParam = cIZParMgr.GetParameterByName("StairHeight")
                If cIZParam IsNot Nothing Then
                    Dim objWidth
                    objWidth = _
                        objUTMain.ConvertUnits(Nothing, m_dblStairsHeight, _
                                               IPROUnits.ICUnit.UNIT_PAGEUNITS, _
                                               IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                    cIZParam.Value = objWidth
                End If
            Catch ex As Exception
            End Try
        End If

        ' Same two parameters, written to the second lateral.
        If m_cIZLateralSx IsNot Nothing Then
            Dim objUTMain As New IPROUnits(m_cIZLateralSx)
            Dim cIZSceEle As ICApiIronCAD.IZSceneElement
            cIZSceEle = m_cIZLateralSx

            Try
                Dim cIZParMgr As ICApiIronCAD.IZParameterMgr
                cIZParMgr = cIZSceEle.ParameterMgr
                Dim cIZParam As ICApiIronCAD.IZParameter
                cIZParam = cIZParMgr.GetParameterByName("StairLength")
                If cIZParam IsNot Nothing Then
                    Dim objWidth
                    objWidth = _
                        objUTMain.ConvertUnits(Nothing, m_dblStairsLength, _
                                               IPROUnits.ICUnit.UNIT_PAGEUNITS, _
                                               IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                    cIZParam.Value = objWidth
                End If
            Catch ex As Exception
            End Try

            Try
                Dim cIZParMgr As ICApiIronCAD.IZParameterMgr
                cIZParMgr = cIZSceEle.ParameterMgr
                Dim cIZParam As ICApiIronCAD.IZParameter
                cIZParam = cIZParMgr.GetParameterByName("StairHeight")
                If cIZParam IsNot Nothing Then
                    Dim objWidth
                    objWidth = _
                        objUTMain.ConvertUnits(Nothing, m_dblStairsHeight, _
                                               IPROUnits.ICUnit.UNIT_PAGEUNITS, _
                                               IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                    cIZParam.Value = objWidth
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Loads the lateral model named m_strModelLateral from the stairs lateral folder into the
    ''' stairs assembly and returns the new element, or Nothing when the file is missing or the
    ''' insert throws.
    ''' </summary>
    Private Function InsertLateral() As ICApiIronCAD.IZElement
        Dim cIZBaseAppSetups As ICApiIronCAD.IZBaseAppSetups
        ' Reset before loading, so the flag always describes the most recently inserted lateral
        ' and stays False when no file is loaded.
        m_bFrontLateralModel = False
        cIZBaseAppSetups = m_cIZBaseApp
        ' SilentMode is switched on through the application setups interface before the external
        ' file is added.
        cIZBaseAppSetups.SilentMode = True
        Dim strLibraryPath As String = Utils.GetStairsLateralFolder()
        ' The path is a plain concatenation, so GetStairsLateralFolder must return a folder path
        ' that already ends with its separator.
        Dim strLateralPath As String = strLibraryPath & m_strModelLateral & ".ics"
        If System.IO.File.Exists(strLateralPath) Then
            Try
                Dim cIZAss As ICApiIronCAD.IZAssembly
                cIZAss = m_cIZAssStairs
                Dim cIZElementL As ICApiIronCAD.IZElement
                cIZElementL = cIZAss.AddChildFromExternalFile(strLateralPath, False)
                Dim cIZSceeneElement As ICApiIronCAD.IZSceneElement
                cIZSceeneElement = cIZElementL
                Try
                    Dim cIZParmMgr As ICApiIronCAD.IZParameterMgr
                    cIZParmMgr = cIZSceeneElement.ParameterMgr
                    Dim cIZParm As ICApiIronCAD.IZParameter
                    ' A "FrontalModel" parameter with a value above zero marks the lateral as a
                    ' frontal model; a missing parameter or a read error leaves the flag False.
                    cIZParm = cIZParmMgr.GetParameterByName("FrontalModel")
                    If cIZParm IsNot Nothing Then
                        If cIZParm.Value > 0.0 Then
                            m_bFrontLateralModel = True
                        End If
                    End If
                Catch ex As Exception

                End Try

                ' The element is returned even if reading FrontalModel failed, because that error
                ' is caught by the inner Try.
                Return cIZElementL
            Catch ex As Exception
            End Try
        End If
    End Function

    ''' <summary>
    ''' Loads the step model named m_strModelStepName and keeps it in m_cIZStepElement as the
    ''' template for every step; returns True only when the element was added, otherwise the default
    ''' False.
    ''' </summary>
    Private Function InsertStep() As Boolean
        Dim bReturn As Boolean
        Dim cIZBaseAppSetups As ICApiIronCAD.IZBaseAppSetups
        cIZBaseAppSetups = m_cIZBaseApp
        cIZBaseAppSetups.SilentMode = True
        Dim strLibraryPath As String = Utils.GetStairsStepsFolder()
        Dim strStepPath As String = strLibraryPath & m_strModelStepName & ".ics"
        If System.IO.File.Exists(strStepPath) Then
            Try
                Dim cIZAss As ICApiIronCAD.IZAssembly
                cIZAss = m_cIZAssStairs
                m_cIZStepElement = cIZAss.AddChildFromExternalFile(strStepPath, False)
                bReturn = True
            Catch ex As Exception
            End Try
        End If
        Return bReturn
    End Function

    ''' <summary>
    ''' Same loading pattern as InsertStep, for the landing model named m_strModelLanding, storing
    ''' the result in m_cIZLandingElm.
    ''' </summary>
    Private Function InsertLanding() As Boolean
        Dim bReturn As Boolean
        Dim cIZBaseAppSetups As ICApiIronCAD.IZBaseAppSetups
        cIZBaseAppSetups = m_cIZBaseApp
        cIZBaseAppSetups.SilentMode = True
        Dim strLibraryPath As String = Utils.GetStairsLandingFolder()
        Dim strLandingPath As String = strLibraryPath & m_strModelLanding & ".ics"
        If System.IO.File.Exists(strLandingPath) Then
            Try
                Dim cIZAss As ICApiIronCAD.IZAssembly
                cIZAss = m_cIZAssStairs
                m_cIZLandingElm = cIZAss.AddChildFromExternalFile(strLandingPath, False)
                bReturn = True
            Catch ex As Exception
            End Try
        End If
        Return bReturn
    End Function

    ''' <summary>
    ''' Inserts the template step, sizes its Width, Depth and Thickness, tags it with the
    ''' "IPROSteelStairsStep" attribute set and refreshes the page; it returns False only when
    ''' InsertStep fails, so parameter or attribute errors still yield True.
    ''' </summary>
    Private Function CreateStep() As Boolean
        Dim bReturn As Boolean
        If InsertStep() = True Then
            'Perché rimane solo lo scalino allora prendo tutta la larghezza della scala
            Dim dblTotStepWidth As Double = m_dblStairsWidth
            ' Step width rule: with m_iPosition = 0 the step loses two lateral widths when
            ' m_iPlacement = 0 and one when it is not 0; any other position keeps the full stair
            ' width. ApplyParamsToStep repeats this rule for each copy.
            If m_iPosition = 0 Then
                If m_iPlacement = 0 Then
                    dblTotStepWidth = dblTotStepWidth - (m_dSteelL * 2)
                Else
                    dblTotStepWidth = dblTotStepWidth - (m_dSteelL)
                End If
            End If
            ' Here the converter is built from the scene document, whereas the lateral setters
            ' build it from each lateral element.
            Dim objUT As New IPROUnits(m_cIZSceneDoc)
            Dim cIZSceEle As ICApiIronCAD.IZSceneElement
            cIZSceEle = m_cIZStepElement
            Dim cIZParMgr As ICApiIronCAD.IZParameterMgr
            Dim cIZParam As ICApiIronCAD.IZParameter
            Dim cIZParamD As ICApiIronCAD.IZParameter
            Dim cIZParamT As ICApiIronCAD.IZParameter
            ' All three parameters share one Try, so an exception while setting Width skips Depth
            ' and Thickness.
            Try
                cIZParMgr = cIZSceEle.ParameterMgr
                cIZParam = cIZParMgr.GetParameterByName("Width")
                cIZParamD = cIZParMgr.GetParameterByName("Depth")
                cIZParamT = cIZParMgr.GetParameterByName("Thickness")
                If cIZParam IsNot Nothing Then
                    Dim objWidth As Double
                    objWidth = _
                        objUT.ConvertUnits(Nothing, dblTotStepWidth, _
                                           IPROUnits.ICUnit.UNIT_PAGEUNITS, _
                                           IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                    cIZParam.Value = objWidth
                End If
                If cIZParamD IsNot Nothing Then
                    Dim objWidth
                    objWidth = _
                        objUT.ConvertUnits(Nothing, m_dblStepDepth, _
                                           IPROUnits.ICUnit.UNIT_PAGEUNITS, _
                                           IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                    cIZParamD.Value = objWidth
                End If
                If cIZParamT IsNot Nothing Then
                    Dim objWidth
                    objWidth = _
                        objUT.ConvertUnits(Nothing, m_dblStepThickness, _
                                           IPROUnits.ICUnit.UNIT_PAGEUNITS, _
                                           IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                    cIZParamT.Value = objWidth
                End If
            Catch ex As Exception
            End Try

            ' Attribute creation has its own Try, so a failure here neither undoes the sizing nor
            ' changes the return value.
            Try
                Dim cIZAttMgrStair As ICApiIronCAD.IZAttributeMgr
                cIZAttMgrStair = m_cIZStepElement.AttributeMgr
                Dim cIZAttSetStepStairs As ICApiIronCAD.IZAttributeSet
                cIZAttSetStepStairs = cIZAttMgrStair.CreateAttributeSet("IPROSteelStairsStep")
            Catch ex As Exception
            End Try

            ' The page is refreshed once, after both the sizing and the tagging are done.
            m_objPage.update()
            bReturn = True
        End If
        Return bReturn
    End Function

    ''' <summary>
    ''' Makes one linked instance of the template step through CreateLinks with a count of 1 and a
    ''' newly constructed matrix, and returns the first element of the result; returns Nothing if
    ''' CreateStep has not yet set m_cIZStepElement.
    ''' </summary>
    Private Function CopyStepElement() As ICApiIronCAD.IZElement
        Dim cIZEleTemp As ICApiIronCAD.IZElement
        If m_cIZStepElement IsNot Nothing Then
            Dim cIZSv As ICApiIronCAD.IZSceneElement
            Dim cIZMtxLocal As ICApiIronCAD.ZMathMatrix
            Dim cIZEleClone As Object
            cIZSv = m_cIZStepElement
            cIZMtxLocal = New ICApiIronCAD.ZMathMatrix
            cIZEleClone = cIZSv.CreateLinks(1, cIZMtxLocal)
            cIZEleTemp = cIZEleClone(0)
        Else

        End If
        Return cIZEleTemp
    End Function
    ''' <summary>
    ''' Places a step at height dH (page units) by taking the part matrix m_cIZMtrxPart, computing
    ''' an offset in part coordinates and replacing only the translation, then applies the width and
    ''' screw offset to the step.
    ''' </summary>
    Private Sub PlaceStep(ByVal cIZStep As ICApiIronCAD.IZElement, ByVal dH As Double)
        Dim ObjUT As New IPROUnits(cIZStep)
        Dim dblX, dblY, dblZ As Double
        m_cIZMtrxPart.GetTranslation(dblX, dblY, dblZ)
        ' The X shift equals one lateral width, converted from m_dSteelL, which matches the single
        ' lateral subtracted on that side by the width rule.
        Dim dblX1 As Double = ObjUT.ConvertUnits(Nothing, m_dSteelL, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
        Dim dblX2 As Double = dblX1
        'Se è dx allora è centrato altrimenti si deve spostare nel verso "X" dello spessore dell'angolare
        If m_iPosition = 1 Or m_iPlacement = 1 Then
            dblX2 = 0
        End If

        Dim sviTemp As ICApiIronCAD.IZSceneElement
        sviTemp = cIZStep
        ' The part matrix is applied first so the step takes the part's orientation; its
        ' translation is overwritten further down.
        sviTemp.SetPositionTransform(m_cIZMtrxPart)
        Dim dblStairAngleRad As Double = 90.0 - m_dblStairsAngle
        ' Depth along the run for height dH: dH * tan(90 - angle) plus the step offset projected
        ' by 1 / sin(angle); for a 45-degree stair with dH = 200 and offset 10 this gives 200 +
        ' 14.14 = 214.14 page units before conversion.
        Dim dblY1 As Double = (dH * Math.Tan(dblStairAngleRad * Math.PI / 180.0)) + (m_dblStepOffsetDist / Math.Sin(m_dblStairsAngle * Math.PI / 180.0))
        Dim dblZ1 As Double
        dblZ1 = ObjUT.ConvertUnits(Nothing, dH, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)

        Dim dblY2 As Double = ObjUT.ConvertUnits(Nothing, dblY1, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)

        Dim cIZPointTemp As ICApiIronCAD.ZMathPoint
        Dim cIZNewMtx As ICApiIronCAD.ZMathMatrix

        cIZPointTemp = New ICApiIronCAD.ZMathPoint
        cIZNewMtx = New ICApiIronCAD.ZMathMatrix

        cIZPointTemp.X = dblX2
        cIZPointTemp.Y = dblY2
        cIZPointTemp.Z = dblZ1

        ' The offset is built in part-local coordinates and mapped through m_cIZMtrxPart to get
        ' the absolute position.
        cIZPointTemp.TransformBy(m_cIZMtrxPart)

        Dim cIZMatComponent As ICApiIronCAD.IZMathMatrix
        cIZMatComponent = sviTemp.GetPositionTransform()
        ' Only the translation is replaced, so the rotation set from the part matrix is kept.
        cIZMatComponent.SetTranslation(cIZPointTemp.X, cIZPointTemp.Y, cIZPointTemp.Z)

        sviTemp.SetPositionTransform(cIZMatComponent)

        ' The parameters are applied after positioning, so each copy gets the width and screw
        ' offset that hold at this moment.
        ApplyParamsToStep(cIZStep)

    End Sub

    ''' <summary>
    ''' Sets a step's Width from the same position and placement rule as CreateStep, reading
    ''' m_dSteelL at call time, and sets "ScrewOffset" from m_dblThicknessForScrew, then refreshes
    ''' the page.
    ''' </summary>
    Private Sub ApplyParamsToStep(ByVal cIZStepElm As ICApiIronCAD.IZElement)
        Dim ObjUT As New IPROUnits(cIZStepElm)

        Dim cIZSceEle As ICApiIronCAD.IZSceneElement
        Dim cIZParMgr As ICApiIronCAD.IZParameterMgr
        Dim cIZParam As ICApiIronCAD.IZParameter
        Dim cIZParamScrewOffset As ICApiIronCAD.IZParameter
        cIZSceEle = cIZStepElm


        Try
            Dim dblTotStepWidth As Double = m_dblStairsWidth
            If m_iPosition = 0 Then
                If m_iPlacement = 0 Then
                    dblTotStepWidth = dblTotStepWidth - (m_dSteelL * 2)
                Else
                    dblTotStepWidth = dblTotStepWidth - (m_dSteelL)
                End If
            End If
            cIZParMgr = cIZSceEle.ParameterMgr
            cIZParam = cIZParMgr.GetParameterByName("Width")
            If cIZParam IsNot Nothing Then
                Dim objWidth As Double
                objWidth = _
                    ObjUT.ConvertUnits(Nothing, dblTotStepWidth, _
                                       IPROUnits.ICUnit.UNIT_PAGEUNITS, _
                                       IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                cIZParam.Value = objWidth
            End If
            ' Shares the Try with Width, so an exception while writing Width leaves ScrewOffset
            ' unchanged.
            cIZParamScrewOffset = cIZParMgr.GetParameterByName("ScrewOffset")
            If cIZParamScrewOffset IsNot Nothing Then
                Dim objOffset As Double
                objOffset = _
                    ObjUT.ConvertUnits(Nothing, m_dblThicknessForScrew, _
                                       IPROUnits.ICUnit.UNIT_PAGEUNITS, _
                                       IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                cIZParamScrewOffset.Value = objOffset
            End If
        Catch ex As Exception
        End Try
        ' Runs outside the Try, so the page refreshes even when a parameter assignment failed.
        m_objPage.update()
    End Sub

End Class
