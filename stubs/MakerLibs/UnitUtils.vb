' Stand-in for the maker's ICAOCommon library: UnitUtils (unit conversion against the page's document units) and the lngSTEELType codes.
Namespace ICAOCommon

    ''' <summary>
    ''' Profile family codes stored on steel parts (the order of the add-in's steel types).
    ''' </summary>
    Public Enum lngSTEELType
        iIPNH = 1
        iIPNIpe = 2
        iIPNC = 3
        iIPNL = 4
        iIPNT = 5
        iIPNTArrotondato = 6
        iIPNPiattino = 7
        iIPNQuadra = 8
        iIPNRound = 9
        iIPNGrating = 10
        iIPNLatchGridBox = 11
        iIPNFiberGlass = 12
        iIPNPipeGrating = 13
        iIPNU = 14
        iIPNLInv = 15
        iIPNI = 16
        iIPNUInvV = 17
        iIPNUInv = 18
        iIPNCArrotond = 19
    End Enum

    ''' <summary>
    ''' Converts values between units. Page units are the length and angle units of the page's
    ''' document; system units are metres and radians.
    ''' </summary>
    Public Class UnitUtils

        ''' <summary>
        ''' Unit codes. Callers name the page role (7) and the system role (11) in several ways;
        ''' the other names are the real units they spell.
        ''' </summary>
        Public Enum ICUnit
            UNDEFINED = 0
            UNIT_UNDEFINED = 0

            UNIT_MILLIMETERS = 1
            UNIT_MILLIMETER = 1
            MILLIMETERS = 1
            IN_MM = 1
            Millimetre = 1
            icMM = 1
            icMilleW = 1

            UNIT_CENTIMETERS = 2
            cm = 2
            icCentimeters = 2
            icuCentimeters = 2
            icCM = 2

            UNIT_METERS = 3
            Metre = 3
            icuMeters = 3

            UNIT_INCHES = 4
            INCHES = 4
            icInch = 4

            UNIT_FEET = 5
            FEET = 5

            UNIT_YARDS = 6

            ' Page (document) length units.
            UNIT_PAGEUNITS = 7
            mm = 7
            icMillimeters = 7
            icUnit_Millimeters = 7
            icuSmallDistance = 7
            Z_IC_INCH = 7
            cmm = 7
            Meter = 7
            cICUAngleRadians = 7

            UNIT_PAGEANGLEUNITS = 8
            UNIT_DEGREES = 9
            UNIT_RADIANS = 10

            ' System length units (metres).
            UNIT_SYSTEM_LENGTH_UNITS = 11
            m = 11
            icInches = 11
            icUnit_Inches = 11
            icuLargeDistance = 11
            Z_IC_MILLIMETER = 11
            cin = 11
            mUnitPage = 11
            cICUDistanceMeters = 11

            UNIT_SYSTEM_ANGLE_UNITS = 12
            UNIT_SYSTEM_AREA_UNITS = 13
        End Enum

        Private m_objPage As Object

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The page used when ConvertUnits gets Nothing.
        ''' </summary>
        Public Property Page() As Object
            Get
                Return m_objPage
            End Get
            Set(ByVal value As Object)
                m_objPage = value
            End Set
        End Property

        ''' <summary>
        ''' Returns dblValue * scale(from) / scale(to), each scale taking the unit to metres or
        ''' radians. Without a page the document is taken as millimetres and degrees.
        ''' </summary>
        Public Function ConvertUnits(ByVal objPage As Object, ByVal dblValue As Double, ByVal iFromUnit As ICUnit, ByVal iToUnit As ICUnit) As Double
            If iFromUnit = iToUnit Then Return dblValue
            If objPage Is Nothing Then objPage = m_objPage
            Dim dPageLength As Double = 0.001
            Dim dPageAngle As Double = Math.PI / 180.0
            If CInt(iFromUnit) = 7 OrElse CInt(iToUnit) = 7 OrElse CInt(iFromUnit) = 8 OrElse CInt(iToUnit) = 8 Then
                ReadPageUnits(objPage, dPageLength, dPageAngle)
            End If
            Return dblValue * Scale(iFromUnit, dPageLength, dPageAngle) / Scale(iToUnit, dPageLength, dPageAngle)
        End Function

        Private Shared Function Scale(ByVal iUnit As ICUnit, ByVal dPageLength As Double, ByVal dPageAngle As Double) As Double
            Select Case CInt(iUnit)
                Case 0, 1 : Return 0.001
                Case 2 : Return 0.01
                Case 3 : Return 1.0
                Case 4 : Return 0.0254
                Case 5 : Return 0.3048
                Case 6 : Return 0.9144
                Case 7 : Return dPageLength
                Case 8 : Return dPageAngle
                Case 9 : Return Math.PI / 180.0
                Case Else : Return 1.0
            End Select
        End Function

        ''' <summary>
        ''' Reads page.Application.ZIronCADApp.ActiveDoc LengthUnit and AngleUnit; what cannot be
        ''' read keeps its default.
        ''' </summary>
        Private Shared Sub ReadPageUnits(ByVal objPage As Object, ByRef dLength As Double, ByRef dAngle As Double)
            If objPage Is Nothing Then Exit Sub
            Dim objDoc As Object = Nothing
            Try
                Dim objApp As Object = Nothing
                Try
                    objApp = objPage.Application.ZIronCADApp
                Catch ex As Exception
                End Try
                If objApp Is Nothing Then objApp = objPage.Application.ZInovateApp
                objDoc = objApp.ActiveDoc
            Catch ex As Exception
            End Try
            If objDoc Is Nothing Then Exit Sub
            Try
                Select Case CObj(objDoc.LengthUnit).ToString()
                    Case "Z_MILLERMETER" : dLength = 0.001
                    Case "Z_CENTIMETER" : dLength = 0.01
                    Case "Z_METER" : dLength = 1.0
                    Case "Z_INCH" : dLength = 0.0254
                    Case "Z_FOOT" : dLength = 0.3048
                    Case "Z_YARD" : dLength = 0.9144
                End Select
            Catch ex As Exception
            End Try
            Try
                Select Case CObj(objDoc.AngleUnit).ToString()
                    Case "Z_DEGREE" : dAngle = Math.PI / 180.0
                    Case "Z_RADIAN" : dAngle = 1.0
                End Select
            Catch ex As Exception
            End Try
        End Sub

    End Class

End Namespace
