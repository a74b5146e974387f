' Converts measurement values between fixed length and angle units and the units currently set on
' an IronCAD scene document, and reports that document's mass and cubic length settings as factors
' or labels. Every public method takes a scene document argument and uses the stored document only
' when that argument is Nothing. The stored document comes from a constructor or the SceneDoc
' setter. Length conversions pass through meters and angle conversions through radians inside
' CalcConvertUnits.
Imports interop.ICApiIronCAD

Public Class GARSAVIKUnits
    ''' <summary>
    ''' Each length scale is the size of one unit in meters, so meters is the common base; for
    ''' example 3 ft is 3 * 0.3048 = 0.9144 m. SCALE_MM3 and SCALE_INC3 are cubic meters per cubic
    ''' millimeter and per cubic inch.
    ''' </summary>
    Public Const SCALE_MM As Double = 0.001
    Public Const SCALE_CM As Double = 0.01
    Public Const SCALE_M As Short = 1
    Public Const SCALE_IN As Double = 0.025400000000000002
    Public Const SCALE_FT As Double = 0.3048
    Public Const SCALE_YD As Double = 0.9144
    Public Const SCALE_MM3 As Double = 0.000000001
    Public Const SCALE_INC3 As Double = 0.00016387064
    ''' <summary>
    ''' Radians are the angle base: 180 * SCALE_DEG = π.
    ''' </summary>
    Public Const SCALE_DEG As Double = Math.PI / 180
    Public Const SCALE_RAD As Short = 1

    ''' <summary>
    ''' The system length and angle units are taken as already being meters and radians, so their
    ''' factor is 1.
    ''' </summary>
    Public Const SCALE_SYS_LENGTH As Short = 1
    Public Const SCALE_SYS_ANGLE As Short = 1

    ''' <summary>
    ''' Values 1-6 are fixed lengths and 9-10 are fixed angles. PAGEUNITS and PAGEANGLEUNITS follow
    ''' whatever units the scene document currently uses. The SYSTEM values are the meter/radian
    ''' base. UNIT_SYSTEM_AREA_UNITS has no case in CalcConvertUnits, so a conversion to or from it
    ''' returns 0.
    ''' </summary>
    Public Enum ICUnit
        UNIT_MILLIMETERS = 1
        UNIT_CENTIMETERS = 2
        UNIT_METERS = 3
        UNIT_INCHES = 4
        UNIT_FEET = 5
        UNIT_YARDS = 6
        UNIT_PAGEUNITS = 7
        UNIT_PAGEANGLEUNITS = 8
        UNIT_DEGREES = 9
        UNIT_RADIANS = 10

        UNIT_SYSTEM_LENGTH_UNITS = 11
        UNIT_SYSTEM_ANGLE_UNITS = 12
        UNIT_SYSTEM_AREA_UNITS = 13
    End Enum

    ''' <summary>
    ''' This is the fallback document for every method called with a Nothing document argument.
    ''' </summary>
    Private m_cIZSceneDoc As interop.ICApiIronCAD.IZSceneDoc

    ''' <summary>
    ''' Keeps the document that owns the element rather than the element itself.
    ''' </summary>
    Public Sub New(ByVal cIZElm As interop.ICApiIronCAD.IZElement)
        m_cIZSceneDoc = cIZElm.OwningDoc
    End Sub
    Public Sub New(ByVal cIZDoc As interop.ICApiIronCAD.IZSceneDoc)
        m_cIZSceneDoc = cIZDoc
    End Sub

    ''' <summary>
    ''' Leaves the document unset. Assign SceneDoc before calling any method with Nothing, otherwise
    ''' reading the document's units throws a NullReferenceException.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' The property is untyped, so the value is converted to IZSceneDoc at run time. An object that
    ''' is not a scene document fails on assignment.
    ''' </summary>
    Public WriteOnly Property SceneDoc()
        Set(ByVal value)
            m_cIZSceneDoc = value
        End Set
    End Property

    ''' <summary>
    ''' Picks the document, then delegates; the ICUnit arguments widen to the Integer parameters of
    ''' CalcConvertUnits. Example: 25.4 mm to inches gives 25.4 * 0.001 = 0.0254 m, then 0.0254 /
    ''' SCALE_IN ≈ 1.
    ''' </summary>
    Public Function ConvertUnits(ByVal cIZDocScene As interop.ICApiIronCAD.IZSceneDoc, ByVal dblValue As Double, ByVal lngFromUnits As ICUnit, ByVal lngToUnits As ICUnit) As Double
        Dim cDoc As interop.ICApiIronCAD.IZSceneDoc
        If cIZDocScene Is Nothing Then
            cDoc = m_cIZSceneDoc
        Else
            cDoc = cIZDocScene
        End If
        Dim dCov As Double = CalcConvertUnits(cDoc, dblValue, lngFromUnits, lngToUnits)

        Return dCov
    End Function
    ''' <summary>
    ''' Treats dblValue as kilograms and scales it to the document's mass unit: 2 kg with pounds set
    ''' gives 2 * 2.2046 = 4.4092. Any mass unit not listed leaves the result at 0.
    ''' </summary>
    Public Function ConvertWeightToSceneUnits(ByVal cIZDocScene As interop.ICApiIronCAD.IZSceneDoc, ByVal dblValue As Double) As Double
        Dim cDoc As interop.ICApiIronCAD.IZSceneDoc
        If cIZDocScene Is Nothing Then
            cDoc = m_cIZSceneDoc
        Else
            cDoc = cIZDocScene
        End If

        Dim dblValueConverted As Double

        Dim cDocProp As interop.ICApiIronCAD.IZSceneDocProperty
        ' The scene document is queried through its property interface to read its unit settings.
        cDocProp = cDoc
        Select Case cDocProp.MassUnit
            Case eZMassUnit.Z_GRAM
                dblValueConverted = dblValue * 1000
            Case eZMassUnit.Z_KILOGRAM
                dblValueConverted = dblValue
            Case eZMassUnit.Z_OUNCE
                dblValueConverted = dblValue * 35.274
            Case eZMassUnit.Z_POUND
                dblValueConverted = dblValue * 2.2046
        End Select

        Return dblValueConverted
    End Function
    ''' <summary>
    ''' The factors are cubic units per cubic meter of the document's length unit (1e6 cm³, 1e9 mm³,
    ''' 61024 in³, 35.315 ft³, 1.308 yd³), so dblValue is taken as cubic meters. For example, 0.002
    ''' m³ in an inch document gives 122.048. An unlisted length unit returns 0.
    ''' </summary>
    Public Function ConvertAreaToSceneUnits(ByVal cIZDocScene As interop.ICApiIronCAD.IZSceneDoc, ByVal dblValue As Double) As Double
        Dim cDoc As interop.ICApiIronCAD.IZSceneDoc
        If cIZDocScene Is Nothing Then
            cDoc = m_cIZSceneDoc
        Else
            cDoc = cIZDocScene
        End If

        Dim dblValueConverted As Double

        Dim cDocProp As interop.ICApiIronCAD.IZSceneDocProperty
        cDocProp = cDoc
        Select Case cDocProp.LengthUnit
            Case eZLengthUnit.Z_CENTIMETER
                dblValueConverted = dblValue * 1e+6
            Case eZLengthUnit.Z_FOOT
                dblValueConverted = dblValue * 35.315
            Case eZLengthUnit.Z_INCH
                dblValueConverted = dblValue * 61024
            Case eZLengthUnit.Z_METER
                dblValueConverted = dblValue
            Case eZLengthUnit.Z_MILLERMETER
                dblValueConverted = dblValue * 1e+9
            Case eZLengthUnit.Z_YARD
                dblValueConverted = dblValue * 1.308
        End Select

        Return dblValueConverted
    End Function

    ''' <summary>
    ''' The label matches the cubic unit that ConvertAreaToSceneUnits converts into for the same
    ''' document. An unlisted length unit gives an empty string.
    ''' </summary>
    Public Function GetCurrentVolumeUnit(ByVal cIZDocScene As interop.ICApiIronCAD.IZSceneDoc) As String
        Dim strRetVal As String = ""
        Dim cDoc As interop.ICApiIronCAD.IZSceneDoc

        If cIZDocScene Is Nothing Then
            cDoc = m_cIZSceneDoc
        Else
            cDoc = cIZDocScene
        End If

        Dim cDocProp As interop.ICApiIronCAD.IZSceneDocProperty
        cDocProp = cDoc
        Select Case cDocProp.LengthUnit
            Case eZLengthUnit.Z_CENTIMETER
                strRetVal = "cm³"
            Case eZLengthUnit.Z_FOOT
                strRetVal = "ft³"
            Case eZLengthUnit.Z_INCH
                strRetVal = "inc³"
            Case eZLengthUnit.Z_METER
                strRetVal = "m³"
            Case eZLengthUnit.Z_MILLERMETER
                strRetVal = "mm³"
            Case eZLengthUnit.Z_YARD
                strRetVal = "yd³"
        End Select
        Return strRetVal
    End Function
    ''' <summary>
    ''' The label matches the unit ConvertWeightToSceneUnits scales to. An unlisted mass unit gives
    ''' an empty string.
    ''' </summary>
    Public Function GetCurrentWeightUnit(ByVal cIZDocScene As interop.ICApiIronCAD.IZSceneDoc) As String
        Dim strRetVal As String = ""
        Dim cDoc As interop.ICApiIronCAD.IZSceneDoc

        If cIZDocScene Is Nothing Then
            cDoc = m_cIZSceneDoc
        Else
            cDoc = cIZDocScene
        End If

        Dim cDocProp As interop.ICApiIronCAD.IZSceneDocProperty
        cDocProp = cDoc
        Select Case cDocProp.MassUnit
            Case eZMassUnit.Z_GRAM
                strRetVal = "g"
            Case eZMassUnit.Z_KILOGRAM
                strRetVal = "kg"
            Case eZMassUnit.Z_OUNCE
                strRetVal = "oz"
            Case eZMassUnit.Z_POUND
                strRetVal = "lb"
        End Select
        Return strRetVal
    End Function

    ''' <summary>
    ''' Works in two stages: the source unit is scaled into the base (meters or radians), then
    ''' divided by the target unit's scale. Length and angle use separate accumulators that start at
    ''' 0, so converting a length unit to an angle unit, or the reverse, returns 0.
    ''' </summary>
    Private Function CalcConvertUnits(ByVal cIZDocScene As interop.ICApiIronCAD.IZSceneDoc, ByVal dblValue As Double, ByVal lngFromUnits As Integer, ByVal lngToUnits As Integer) As Double
        Dim dblTemp As Double
        Dim dblResultLinear As Double
        Dim dblResultAngle As Double

        Dim dScaleSystemAngle As Double
        Dim dScaleSystemLength As Double

        dblResultLinear = 0.0
        dblResultAngle = 0.0

        ' Construttore per Unita di Sistema
        Dim cDocProp As interop.ICApiIronCAD.IZSceneDocProperty
        ' The document's own units must be read first because the PAGE unit cases depend on them.
        cDocProp = cIZDocScene

        ' Length Unit
        Select Case cDocProp.LengthUnit
            ' The document length unit is expressed in meters per unit. If no case matches, the
            ' scale stays 0 and a PAGEUNITS target divides by zero, giving Infinity or NaN.
            Case eZLengthUnit.Z_CENTIMETER
                dScaleSystemLength = SCALE_CM
            Case eZLengthUnit.Z_FOOT
                dScaleSystemLength = SCALE_FT
            Case eZLengthUnit.Z_INCH
                dScaleSystemLength = SCALE_IN
            Case eZLengthUnit.Z_METER
                dScaleSystemLength = SCALE_M
            Case eZLengthUnit.Z_MILLERMETER
                dScaleSystemLength = SCALE_MM
            Case eZLengthUnit.Z_YARD
                dScaleSystemLength = SCALE_YD
        End Select
        ' Angle Unit
        Select Case cDocProp.AngleUnit
            ' The document angle unit is expressed in radians per unit. Degrees give π/180 and
            ' radians give 1.
            Case eZAngleUnit.Z_DEGREE
                dScaleSystemAngle = SCALE_DEG
            Case eZAngleUnit.Z_RADIAN
                dScaleSystemAngle = SCALE_RAD
        End Select

        ' Stage one, into the base unit. Example: 5 page units in a centimeter document gives 5 *
        ' 0.01 = 0.05 m.
        Select Case lngFromUnits
            Case ICUnit.UNIT_MILLIMETERS
                dblResultLinear = dblValue * SCALE_MM
            Case ICUnit.UNIT_CENTIMETERS
                dblResultLinear = dblValue * SCALE_CM
            Case ICUnit.UNIT_METERS
                dblResultLinear = dblValue * SCALE_M
            Case ICUnit.UNIT_INCHES
                dblResultLinear = dblValue * SCALE_IN
            Case ICUnit.UNIT_FEET
                dblResultLinear = dblValue * SCALE_FT
            Case ICUnit.UNIT_YARDS
                dblResultLinear = dblValue * SCALE_YD
            Case ICUnit.UNIT_PAGEUNITS
                dblResultLinear = dblValue * dScaleSystemLength
            Case ICUnit.UNIT_SYSTEM_LENGTH_UNITS
                dblResultLinear = dblValue * SCALE_SYS_LENGTH
            '*****************************************************************************************
            Case ICUnit.UNIT_PAGEANGLEUNITS
                ' Page angles use the document angle scale, so 90 in a degree document becomes
                ' 1.5708 rad.
                dblResultAngle = dblValue * dScaleSystemAngle
            Case ICUnit.UNIT_DEGREES
                dblResultAngle = dblValue * SCALE_DEG
            Case ICUnit.UNIT_RADIANS
                dblResultAngle = dblValue * SCALE_SYS_ANGLE
            Case ICUnit.UNIT_SYSTEM_ANGLE_UNITS
                dblResultAngle = dblValue * SCALE_SYS_ANGLE
        End Select

        ' Stage two, out of the base unit. Continuing the example, 0.05 m to millimeters gives
        ' 0.05 / 0.001 = 50. Also, 1.5708 rad to degrees gives back 90.
        Select Case lngToUnits
            Case ICUnit.UNIT_MILLIMETERS
                dblTemp = dblResultLinear / SCALE_MM
            Case ICUnit.UNIT_CENTIMETERS
                dblTemp = dblResultLinear / SCALE_CM
            Case ICUnit.UNIT_METERS
                dblTemp = dblResultLinear / SCALE_M
            Case ICUnit.UNIT_INCHES
                dblTemp = dblResultLinear / SCALE_IN
            Case ICUnit.UNIT_FEET
                dblTemp = dblResultLinear / SCALE_FT
            Case ICUnit.UNIT_YARDS
                dblTemp = dblResultLinear / SCALE_YD
            Case ICUnit.UNIT_PAGEUNITS
                dblTemp = dblResultLinear / dScaleSystemLength
            Case ICUnit.UNIT_SYSTEM_LENGTH_UNITS
                dblTemp = dblResultLinear / SCALE_SYS_LENGTH
            Case ICUnit.UNIT_PAGEANGLEUNITS
                dblTemp = dblResultAngle / dScaleSystemAngle
            Case ICUnit.UNIT_DEGREES
                dblTemp = dblResultAngle / SCALE_DEG
            Case ICUnit.UNIT_RADIANS
                dblTemp = dblResultAngle / SCALE_SYS_ANGLE
            Case ICUnit.UNIT_SYSTEM_ANGLE_UNITS
                dblTemp = dblResultAngle / SCALE_SYS_ANGLE
        End Select

        ' An unmatched target unit returns 0 because dblTemp was never assigned.
        Return dblTemp

    End Function
End Class
