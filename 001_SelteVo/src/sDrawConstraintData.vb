Option Strict Off
Option Explicit On

''' <summary>
''' How a drawn point is held while drawing in the editor: the constraint, the snap angle in degrees
''' and the snap steps along X, Y and along the line.
''' </summary>
Public Structure sDrawConstraintData
    Public ConstraintType As GrDrawContraintTypes
    Public Angle As Double
    Public StepX As Double
    Public StepY As Double
    Public StepLength As Double

    Public Sub New(ByVal inType As GrDrawContraintTypes, ByVal inAngle As Double, ByVal inStepX As Double, ByVal inStepY As Double, ByVal inStepLength As Double)
        ConstraintType = inType
        Angle = inAngle
        StepX = inStepX
        StepY = inStepY
        StepLength = inStepLength
    End Sub
End Structure
