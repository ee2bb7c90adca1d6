' Converts BXF values into SolidWorks units: lengths go through the file's Schema.Unit into
' meters, and angles go from degrees or radians into radians. Coordinates and vectors are
' converted component by component, while direction vectors are left unscaled and only normalized.
' CreateImportContext builds one translator per BXF file from its header, and DefaultTranslator
' assumes millimeters and degrees.
Imports System
Imports System.Runtime.InteropServices
Imports Evvovo.Cape.IO
Imports Evvovo.Cape.Util
Imports Evvovo.Cape.SolidWorks.Util
Imports SW = SolidWorks.Interop.sldworks

Namespace Util

    Public Class UnitTranslator
        Implements IUnitTranslator

        Public Shared ReadOnly DefaultTranslator As New UnitTranslator(Schema.Unit.MM, Schema.AngularUnitType.Degree)
        Private ReadOnly _unitOffset As Schema.Unit
        Private ReadOnly _angleUnitType As Schema.AngularUnitType

        Public Sub New(ByVal unitOffset As Schema.Unit, ByVal angleUnitType As Schema.AngularUnitType)
            ' A null unit is rejected here, but the angle unit is checked only when an angle is
            ' translated.
            If unitOffset Is Nothing Then Throw New ArgumentNullException("unitOffset")
            _unitOffset = unitOffset
            _angleUnitType = angleUnitType
        End Sub

        Public Function TranslateToSwx(value As Double) As Double Implements IUnitTranslator.TranslateToSwx
            Return _unitOffset.ToMeter(value)
        End Function

        ''' <summary>
        ''' With scale False the coordinates are copied unchanged, which TranslateToSwxUnitVector
        ''' uses for directions that need no length conversion.
        ''' </summary>
        Protected Overridable Function TranslateToSwx(coords As Coordinates, scale As Boolean) As Coordinates
            If scale Then
                Return New Coordinates(TranslateToSwx(coords.X), _
                    TranslateToSwx(coords.Y), TranslateToSwx(coords.Z))
            Else
                Return New Coordinates(coords.X, coords.Y, coords.Z)
            End If
        End Function

        Public Function TranslateToSwx(coords As Coordinates) As Coordinates Implements IUnitTranslator.TranslateToSwx
            Return TranslateToSwx(coords, True)
        End Function

        Public Function TranslateToSwx(coords As Coordinates2D) As Coordinates2D Implements IUnitTranslator.TranslateToSwx
            Return New Coordinates2D(TranslateToSwx(coords.X), TranslateToSwx(coords.Y))
        End Function

        Public Function TranslateToSwxVector(ByVal ctx As SwxContext, ByVal coords As Coordinates, ByVal scale As Boolean) As SW.MathVector
            If ctx Is Nothing Then Throw New ArgumentNullException("ctx")
            Dim translated As Coordinates = TranslateToSwx(coords, scale)
            Return ctx.Math.CreateVector(translated.ToArray())
        End Function

        Public Function TranslateToSwxUnitVector(ByVal ctx As SwxContext, ByVal coords As Coordinates) As SW.MathVector
            If ctx Is Nothing Then Throw New ArgumentNullException("ctx")
            Dim vector = TranslateToSwxVector(ctx, coords, False)
            ' This is an exact comparison: any length other than exactly 1, e.g. (0,0,2) with
            ' length 2, is replaced by its normalized form (0,0,1), and the original COM vector is
            ' released.
            If vector.GetLength() <> 1 Then
                Dim newVector As SW.MathVector = vector.Normalise()
                Marshal.ReleaseComObject(vector)
                vector = newVector
            End If

            Return vector
        End Function

        Public Overridable Function TranslateAngleToSwx(ByVal angle As Double) As Double Implements IUnitTranslator.TranslateAngleToSwx
            Select Case _angleUnitType
                Case Schema.AngularUnitType.Degree
                    ' For example, 180 degrees becomes π radians.
                    Return MathUtils.DegreeToRadian(angle)

                Case Schema.AngularUnitType.Radians
                    Return angle

                Case Else
                    ' Any other enum value is rejected rather than passed through.
                    Throw New InvalidOperationException("Unsupported angle unit type.")
            End Select
        End Function

    End Class

End Namespace
