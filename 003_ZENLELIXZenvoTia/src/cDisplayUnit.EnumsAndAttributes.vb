Option Strict On
Option Explicit On
Imports ZENLELIX.ZenvoTia.ModelBase

#Region " cDisplayUnit"

Partial Public Class cDisplayUnit
  Inherits cModelBase

  ''' <summary>
  ''' The unit choices are held as plain Integers, not as the enum types used by the cDisplayUnit
  ''' properties. Any integer can be stored here, and nothing in the structure checks it against
  ''' those enums.
  ''' </summary>
  Public Structure sDisplayUnit
    Public UnitType As Integer
    Public Length As Integer
    Public Force As Integer
    Public Temperature As Integer
    Public LengthSpecial As Integer
    Public SpecialUnitName As Integer
    Public NumberDecimalPlaces As Integer
    ' number of decimal places
    Public NumberSignificantFigures As Integer
    Public ZeroTolerance As Double
    'tolerance for printing zero in a table, less than this and prints zero
    Public Function Initialize() As Boolean
      ' 140 is eType.Text, so a freshly initialized unit shows as regular text. All the other
      ' fields are zero, including ZeroTolerance, so no printed value is rounded to zero.
      UnitType = eType.Text
      Length = 0
      Force = 0
      Temperature = 0
      LengthSpecial = 0
      SpecialUnitName = 0
      NumberDecimalPlaces = 0
      NumberSignificantFigures = 0
      ZeroTolerance = 0.0
      Return True
    End Function
    ''' <summary>
    ''' The structure already copies by value on assignment. This copies the same nine fields one
    ''' by one into the implicit return variable. A field added to the structure must also be
    ''' added here, or the clone leaves it at zero.
    ''' </summary>
    Public Function Clone() As sDisplayUnit
      Clone.UnitType = UnitType
      Clone.Length = Length
      Clone.Force = Force
      Clone.Temperature = Temperature
      Clone.LengthSpecial = LengthSpecial
      Clone.SpecialUnitName = SpecialUnitName
      Clone.NumberDecimalPlaces = NumberDecimalPlaces
      Clone.NumberSignificantFigures = NumberSignificantFigures
      Clone.ZeroTolerance = ZeroTolerance
    End Function
  End Structure

  Partial Public Class UnitsItemName

    '''<summary>
    ''' Gets the Mass Units names for length and ForceUnits Units
    '''</summary>
    Overloads Public Shared Function MassOverL2(MyLengthUnit As cUnits.eLength, MyForceUnit As cUnits.eForce, Optional SpecialUnitName As Integer = 0) As String
      Dim MassOverL2Name As String = ""
      ' Only a positive SpecialUnitName is considered. The default of 0 and negative values
      ' always produce the generic force-based name.
      If SpecialUnitName > 0 Then
        Select Case MyLengthUnit
          Case cUnits.eLength.m
            Select Case MyForceUnit
              Case cUnits.eForce.N
                ' Only the pair metres and newtons has a special name, and only special number 1
                ' is recognised. Any other number falls back to the generic name.
                Select Case SpecialUnitName
                  Case 1
                    MassOverL2Name = "kg/m2"
                End Select
            End Select
        End Select
      End If
      ' An empty name means no special case matched. This covers SpecialUnitName of zero or
      ' less, any other length or force, and any special number other than 1. Mass is force
      ' times s2 over length, so mass per area is F-s2/L3. With kN and m this gives "kN-s2/m3",
      ' assuming those are the enum descriptions.
      If MassOverL2Name = "" Then _
          MassOverL2Name = cEnumTypeConverter.GetEnumDescription(MyForceUnit, False) _
                          & "-s2/" & cEnumTypeConverter.GetEnumDescription(MyLengthUnit, False) & "3"
      Return MassOverL2Name
    End Function

    '''<summary>
    ''' Gets the Mass Units names for length and ForceUnits Units
    '''</summary>
    Overloads Public Shared Function MassOverL3(MyLengthUnit As cUnits.eLength, MyForceUnit As cUnits.eForce, Optional SpecialUnitName As Integer = 0) As String
      Dim MassOverL3Name As String = ""
      If SpecialUnitName > 0 Then
        Select Case MyLengthUnit
          Case cUnits.eLength.m
            Select Case MyForceUnit
              Case cUnits.eForce.N
                Select Case SpecialUnitName
                  Case 1
                    MassOverL3Name = "kg/m3"
                End Select
            End Select
        End Select
      End If
      ' Mass per volume divides mass (F-s2/L) by L3, giving F-s2/L4. That is why the exponent
      ' here is 4, one more than the volume suggests.
      If MassOverL3Name = "" Then _
          MassOverL3Name = cEnumTypeConverter.GetEnumDescription(MyForceUnit, False) _
                          & "-s2/" & cEnumTypeConverter.GetEnumDescription(MyLengthUnit, False) & "4"
      Return MassOverL3Name
    End Function

    ''' <summary>
    ''' Rotational inertia is mass times length squared, which is (F-s2/L) times L2, giving F-L-s2
    ''' in the fallback. This method takes no special-name switch, so metres always get a named
    ''' unit for kN and N. 1 kN-s2/m is 1000 kg, one tonne, so kN gives "ton-m2" and N gives
    ''' "kg-m2".
    ''' </summary>
    Public Shared Function RotInert(MyLengthUnit As cUnits.eLength, MyForceUnit As cUnits.eForce) As String
      Dim RotInertName As String = ""
      Select Case MyLengthUnit
        Case cUnits.eLength.m
          Select Case MyForceUnit
            Case cUnits.eForce.kN
              RotInertName = "ton-m2"
            Case cUnits.eForce.N
              RotInertName = "kg-m2"
          End Select
      End Select
      If RotInertName = "" Then _
          RotInertName = cEnumTypeConverter.GetEnumDescription(MyForceUnit, False) _
                          & "-" & cEnumTypeConverter.GetEnumDescription(MyLengthUnit, False) & "-s2"
      Return RotInertName
    End Function

    '''<summary>
    ''' Gets the Unitless
    '''</summary>
    Public Overloads Shared Function Unitless() As String
      Return "Unitless"
    End Function

    '''<summary>
    ''' Gets the Angle units
    '''</summary>
    Public Overloads Shared Function Angle() As String
      Return "deg"
    End Function

    '''<summary>
    ''' Gets the rotation units
    '''</summary>
    Public Overloads Shared Function Rotation() As String
      Return "rad"
    End Function

    '''<summary>
    ''' Gets the Unitless text
    '''</summary>
    Public Overloads Shared Function Text() As String
      Return "Text"
    End Function

    ''' <summary>
    ''' This is in cycles per second. Radians per second is a separate unit category.
    ''' </summary>
    Public Overloads Shared Function Frequency() As String
      Return "cyc/sec"
    End Function

    Public Overloads Shared Function Sec() As String
      Return "sec"
    End Function
  End Class

  Partial Public Class PropertyNameSorter
    Inherits cPropertyNameSorterBase

    Public Sub New()
      ' The array order is the order handed to the sorter base class. Each name comes from a
      ' lambda over a cDisplayUnit property, so renaming a property breaks the build instead of
      ' leaving a stale string. These properties are UnitsType and LengthUnitSpecial, not the
      ' structure's UnitType and LengthSpecial.
      SortOrder = {
         GetPropertyName(Of cDisplayUnit, eType)(Function(obj) obj.UnitsType),
         GetPropertyName(Of cDisplayUnit, cUnits.eLength)(Function(obj) obj.Length),
         GetPropertyName(Of cDisplayUnit, cUnits.eForce)(Function(obj) obj.Force),
         GetPropertyName(Of cDisplayUnit, cUnits.eTemperature)(Function(obj) obj.Temperature),
         GetPropertyName(Of cDisplayUnit, eLengthSpecial)(Function(obj) obj.LengthUnitSpecial),
         GetPropertyName(Of cDisplayUnit, Integer)(Function(obj) obj.NumberDecimalPlaces),
         GetPropertyName(Of cDisplayUnit, Integer)(Function(obj) obj.NumberSignificantFigures),
         GetPropertyName(Of cDisplayUnit, Double)(Function(obj) obj.ZeroTolerance)
        }
    End Sub

  End Class

#Region " Enums "
  ''' <summary>
  ''' Enum that defines the built in units sets.
  ''' </summary>
  Public Enum eDefaultUnitsSetType As Integer
    ''' <summary>
    ''' Values start at 1 and there is no 0 member. A zero-initialized variable of this type is
    ''' therefore not one of the built-in sets.
    ''' </summary>
    <cDescription("Consistent Units")> Consistent = 1
    <cDescription("U.S. Customary")> USCustomary = 2
    <cDescription("Metric SI")> MetricSI = 3
    <cDescription("Metric MKS")> MetricMKS = 4
    ''' <summary>
    ''' This is the only set carrying a program attribute, which ties it to a single program. The
    ''' other sets have no such tag.
    ''' </summary>
    <cProg(eProg.ETABS), cDescription("Metric Micro")> MetricMicro = 5
  End Enum

  ''' <summary>
  ''' NotApplicable is 0, so a zero-initialized value means no special length unit. The other
  ''' three members are area-per-length units, matching the StructureArea and RebarAreasOverL
  ''' categories.
  ''' </summary>
  Public Enum eLengthSpecial As Integer
    <cDescription("Not Used")> NotApplicable = 0
    <cDescription("in2/ft")> in2Overft = 1
    <cDescription("mm2/m")> mm2Overm = 2
    <cDescription("cm2/m")> cm2Overm = 3
  End Enum

  ''' <summary>
  ''' Groups start at explicit values, and unnumbered members count up from the previous one. For
  ''' example, DisplTrans = 22 gives DisplRot 23, Drift 24, LengthOverRad 25 and RadOverLength 26.
  ''' Inserting or reordering a member changes the value of every later member up to the next
  ''' explicit one.
  ''' </summary>
  Public Enum eType As Integer
    ''' <summary>
    ''' Absolute distance units, e.g. elevation, coordinates
    ''' </summary>
    <cDescription("Absolute Distance")> <cEnumClassType(GetType(cUnitTypeAbsDist))> AbsDist = 3

    ''' <summary>
    ''' Relative distance units, e.g. displacement, local axes offsets
    ''' </summary>
    <cDescription("Relative Distance")> <cEnumClassType(GetType(cUnitTypeRelDist))> RelDist

    ''' <summary>
    ''' Angles
    ''' </summary>
    <cDescription("Angles")> <cEnumClassType(GetType(cUnitTypeAngles))> Angles

    ''' <summary>
    ''' Distance units squared per unit distance, i.e. for effective plate reinforcing
    ''' </summary>
    <cDescription("Structure Area")> <cEnumClassType(GetType(cUnitTypeStructureArea))> StructureArea

    ''' <summary>
    ''' Length units 
    ''' </summary>
    <cDescription("Length")> <cEnumClassType(GetType(cUnitTypeLength))> Length = 12

    ''' <summary>
    ''' Length squared units 
    ''' </summary>
    <cDescription("Area")> <cEnumClassType(GetType(cUnitTypeLength2))> Length2

    ''' <summary>
    ''' Length cubed units 
    ''' </summary>
    <cDescription("Length3")> <cEnumClassType(GetType(cUnitTypeLength3))> Length3

    ''' <summary>
    ''' Length to the 4th power units 
    ''' </summary>
    <cDescription("Length4")> <cEnumClassType(GetType(cUnitTypeLength4))> Length4

    ''' <summary>
    ''' Length to the 6th power units 
    ''' </summary>
    <cDescription("Length6")> <cEnumClassType(GetType(cUnitTypeLength6))> Length6

    ''' <summary>
    ''' Rebar Area units 
    ''' </summary>
    <cDescription("Rebar Area")> <cEnumClassType(GetType(cUnitTypeRebarAreas))> RebarAreas

    ''' <summary>
    ''' This is 18. Length = 12 and the five unnumbered members before it count up from there.
    ''' </summary>
    <cDescription("Rebar Area/Length")> <cEnumClassType(GetType(cUnitTypeRebarAreasOverL))> RebarAreasOverL

    ''' <summary>
    ''' Translational displacement units, e.g. results, dimensions
    ''' </summary>
    <cDescription("Translational Displ")> <cEnumClassType(GetType(cUnitTypeDisplTrans))> DisplTrans = 22

    ''' <summary>
    ''' Rotational displacement units, e.g. results
    ''' </summary>
    <cDescription("Rotational Displ")> <cEnumClassType(GetType(cUnitTypeDisplRot))> DisplRot

    ''' <summary>
    ''' Relative translational displacement for a member, e.g. inelastic link results
    ''' </summary>
    <cDescription("Drift")> <cEnumClassType(GetType(cUnitTypeDrift))> Drift

    ''' <summary>
    ''' Generalized displacement results like axial deformation
    ''' </summary>
    <cDescription("Gen Displ L/Rad")> <cEnumClassType(GetType(cUnitTypeLengthOverRad))> LengthOverRad

    ''' <summary>
    ''' Generalized displacement results like curvature
    ''' </summary>
    <cDescription("Gen Displ Rad/L")> <cEnumClassType(GetType(cUnitTypeRadOverLength))> RadOverLength

    ''' <summary>
    ''' Force units, e.g.results, spring value
    ''' </summary>
    <cDescription("Force")> <cEnumClassType(GetType(cUnitTypeForce))> Force = 32

    ''' <summary>
    ''' Force/Length units
    ''' </summary>
    <cDescription("Force/Length")> <cEnumClassType(GetType(cUnitTypeFOverL))> FOverL

    ''' <summary>
    ''' Force/Area units
    ''' </summary>
    <cDescription("Force/Area")> <cEnumClassType(GetType(cUnitTypeFOverL2))> FOverL2

    ''' <summary>
    ''' Moments
    ''' </summary>
    <cDescription("Moment")> <cEnumClassType(GetType(cUnitTypeMoment))> Moment

    ''' <summary>
    ''' Moments per unit length
    ''' </summary>
    <cDescription("Moment/Length")> <cEnumClassType(GetType(cUnitTypeMomentOverL))> MomentOverL

    ''' <summary>
    ''' Absolute Temperature Units
    ''' </summary>
    <cDescription("Temperature")> <cEnumClassType(GetType(cUnitTypeTempAbsolute))> TempAbsolute

    ''' <summary>
    ''' Change in Temperature Units
    ''' </summary>
    <cDescription("Temperature Change")> <cEnumClassType(GetType(cUnitTypeTempChange))> TempChange

    ''' <summary>
    ''' Temperature per unit distance
    ''' </summary>
    <cDescription("Temperature Gradient")> <cEnumClassType(GetType(cUnitTypeTempOverL))> TempOverL

    ''' <summary>
    ''' Mechanical stress units
    ''' </summary>
    <cDescription("Stress Input")> <cEnumClassType(GetType(cUnitTypeStressInput))> StressInput = 42

    ''' <summary>
    ''' Mechanical stress units
    ''' </summary>
    <cDescription("Stress Output")> <cEnumClassType(GetType(cUnitTypeStressOutput))> StressOutput

    ''' <summary>
    ''' This takes 44, following StressInput 42 and StressOutput 43.
    ''' </summary>
    <cDescription("Strain")> <cEnumClassType(GetType(cUnitTypeStrain))> Strain

    ''' <summary>
    ''' Moduli
    ''' </summary>
    <cDescription("Modulus")> <cEnumClassType(GetType(cUnitTypeModulus))> Modulus

    ''' <summary>
    ''' Coefficient of thermal expansion
    ''' </summary>
    <cDescription("Expansion")> <cEnumClassType(GetType(cUnitTypeExpansion))> Expansion

    ''' <summary>
    ''' Translational spring values
    ''' </summary>
    <cDescription("Translational Stiffness")> <cEnumClassType(GetType(cUnitTypeStiffnessTrans))> StiffnessTrans = 52

    ''' <summary>
    ''' Rotational spring values
    ''' </summary>
    <cDescription("Rotational Stiffness")> <cEnumClassType(GetType(cUnitTypeStiffnessRot))> StiffnessRot

    ''' <summary>
    ''' Coupled translational and rotational spring values
    ''' </summary>
    <cDescription("TransRot Coupled Stiff")> <cEnumClassType(GetType(cUnitTypeStiffnessTransRot))> StiffnessTransRot

    ''' <summary>
    ''' Distributed spring values
    ''' </summary>
    <cDescription("Trans Stiffness/Length")> <cEnumClassType(GetType(cUnitTypeStiffnessTransOverL))> StiffnessTransOverL

    ''' <summary>
    ''' Distributed spring values
    ''' </summary>
    <cDescription("Rot Stiffness/Length")> <cEnumClassType(GetType(cUnitTypeStiffnessRotOverL))> StiffnessRotOverL

    ''' <summary>
    ''' This takes 57, the last of the stiffness run that starts at StiffnessTrans = 52.
    ''' </summary>
    <cDescription("Trans Stiffness/Area")> <cEnumClassType(GetType(cUnitTypeStiffnessTransOverL2))> StiffnessTransOverL2

    ''' <summary>
    ''' Time period, e.g. modal periods
    ''' </summary>
    <cDescription("Period")> <cEnumClassType(GetType(cUnitTypePeriod))> Period = 62

    ''' <summary>
    ''' Frequency, e.g. modal frequencies
    ''' </summary>
    <cDescription("Frequency")> <cEnumClassType(GetType(cUnitTypeFrequency))> Frequency

    ''' <summary>
    ''' Acceleration, e.g. modal accelerations
    ''' </summary>
    <cDescription("Acceleration-Trans")> <cEnumClassType(GetType(cUnitTypeAccelTrans))> AccelTrans

    ''' <summary>
    ''' Rotational Acceleration, e.g. modal accelerations.
    ''' </summary>
    <cDescription("Acceleration-Rot")> <cEnumClassType(GetType(cUnitTypeAccelRot))> AccelRot

    ''' <summary>
    ''' Velocity, e.g. damping velocities
    ''' </summary>
    <cDescription("Velocity-Trans")> <cEnumClassType(GetType(cUnitTypeVelocityTrans))> VelocityTrans

    ''' <summary>
    ''' Rotational Velocity, e.g. damping velocities.
    ''' </summary>
    <cDescription("Velocity-Rot")> <cEnumClassType(GetType(cUnitTypeVelocityRot))> VelocityRot

    ''' <summary>
    ''' Other time quantities like ground history times
    ''' </summary>
    <cDescription("Other Time (Seconds)")> <cEnumClassType(GetType(cUnitTypeOtherTime))> OtherTime

    ''' <summary>
    ''' Seismic load input units
    ''' </summary>
    <cDescription("Mass")> <cEnumClassType(GetType(cUnitTypeMass))> Mass = 72

    ''' <summary>
    ''' Material properties
    ''' </summary>
    <cDescription("Mass/Length")> <cEnumClassType(GetType(cUnitTypeMassOverL))> MassOverL

    ''' <summary>
    ''' Material properties
    ''' </summary>
    <cDescription("Mass/Area")> <cEnumClassType(GetType(cUnitTypeMassOverL2))> MassOverL2

    ''' <summary>
    ''' Material properties
    ''' </summary>
    <cDescription("Mass/Volume")> <cEnumClassType(GetType(cUnitTypeMassOverL3))> MassOverL3

    ''' <summary>
    ''' Seismic load input units
    ''' </summary>
    <cDescription("Weight")> <cEnumClassType(GetType(cUnitTypeWeight))> Weight

    ''' <summary>
    ''' Load inputs
    ''' </summary>
    <cDescription("Weight/Area")> <cEnumClassType(GetType(cUnitTypeWeightOverL2))> WeightOverL2

    ''' <summary>
    ''' Load inputs
    ''' </summary>
    <cDescription("Weight/Volume")> <cEnumClassType(GetType(cUnitTypeWeightOverL3))> WeightOverL3

    ''' <summary>
    ''' Modal outputs
    ''' </summary>
    <cDescription("Weight*Length2")> <cEnumClassType(GetType(cUnitTypeWeightTimesL2))> WeightTimesL2

    ''' <summary>
    ''' Members from Mass = 72 onward take implicit values up to ParMassRatio = 86, directly under
    ''' WeightOverL = 87. Inserting one more member anywhere in this run pushes ParMassRatio to
    ''' 87. Visual Basic accepts the duplicate without any warning.
    ''' </summary>
    <cDescription("Rotational Inertia")> <cEnumClassType(GetType(cUnitTypeRotInert))> RotInert

    <cDescription("Length5")> <cEnumClassType(GetType(cUnitTypeLength5))> Length5

    ''' <summary>
    ''' modal participation
    ''' </summary>
    <cDescription("Modal Participation - Trans")> <cEnumClassType(GetType(cUnitTypeModParTrans))> ModParTrans

    ''' <summary>
    ''' modal participation
    ''' </summary>
    <cDescription("Modal Participation - Rot")> <cEnumClassType(GetType(cUnitTypeModParRot))> ModParRot

    ''' <summary>
    ''' modal stiffness
    ''' </summary>
    <cDescription("Modal Stiffness")> <cEnumClassType(GetType(cUnitTypeModStiff))> ModStiff

    ''' <summary>
    ''' modal mass
    ''' </summary>
    <cDescription("Modal Mass")> <cEnumClassType(GetType(cUnitTypeModMass))> ModMass

    ''' <summary>
    ''' modal mass ratio
    ''' </summary>
    <cDescription("Participation Mass Ratios")> <cEnumClassType(GetType(cUnitTypeParMassRatio))> ParMassRatio

    ''' <summary>
    ''' Member self weight
    ''' </summary>
    <cDescription("Weight/Length")> <cEnumClassType(GetType(cUnitTypeWeightOverL))> WeightOverL = 87

    ''' <summary>
    ''' Effective translational damping result
    ''' </summary>
    <cDescription("Eff Damping - Trans")> <cEnumClassType(GetType(cUnitTypeDampEffTrans))> DampEffTrans = 92

    ''' <summary>
    ''' Effective rotational damping result
    ''' </summary>
    <cDescription("Eff Damping - Rot")> <cEnumClassType(GetType(cUnitTypeDampEffRot))> DampEffRot

    ''' <summary>
    ''' Effective coupled damping result
    ''' </summary>
    <cDescription("Eff Damping - Coupled")> <cEnumClassType(GetType(cUnitTypeDampTransRot))> DampTransRot

    ''' <summary>
    ''' Nonlinear translational damping value
    ''' </summary>
    <cDescription("NL Damping - Trans")> <cEnumClassType(GetType(cUnitTypeDampNLTrans))> DampNLTrans

    ''' <summary>
    ''' Nonlinear rotational damping value
    ''' </summary>
    <cDescription("NL Damping - Rot")> <cEnumClassType(GetType(cUnitTypeDampNLRot))> DampNLRot

    ''' <summary>
    ''' Effective distributed damping result
    ''' </summary>
    <cDescription("Eff Damping - Trans/Length")> <cEnumClassType(GetType(cUnitTypeDampEffTransOverL))> DampEffTransOverL

    ''' <summary>
    ''' Effective damping result
    ''' </summary>
    <cDescription("Eff Damping - Trans/Area")> <cEnumClassType(GetType(cUnitTypeDampEffTransOverL2))> DampEffTransOverL2

    ''' <summary>
    ''' Dimensionless damping ratio
    ''' </summary>
    <cDescription("Damping Ratio")> <cEnumClassType(GetType(cUnitTypeDampRatio))> DampRatio

    ''' <summary>
    ''' The run from here ends with ReinforcementRatio at 109, just below Power = 112.
    ''' </summary>
    <cDescription("1/Length")> <cEnumClassType(GetType(cUnitTypeOneOverLength))> OneOverLength = 102

    <cDescription("1/Length2")> <cEnumClassType(GetType(cUnitTypeOneOverLength2))> OneOverLength2

    ''' <summary>
    ''' Price -- unit load cost
    ''' </summary>
    <cDescription("Price/Weight")> <cEnumClassType(GetType(cUnitTypePriceOverWeight))> PriceOverWeight

    <cDescription("Energy")> <cEnumClassType(GetType(cUnitTypeEnergy))> Energy

    <cDescription("Thermal Coefficient")> <cEnumClassType(GetType(cUnitTypeThermCoeff))> ThermCoeff

    ''' <summary>
    ''' Slider rate
    ''' </summary>
    <cDescription("Slider Rate")> <cEnumClassType(GetType(cUnitTypeSliderRate))> SliderRate

    ''' <summary>
    ''' Design Ratio
    ''' </summary>
    <cDescription("Demand Capacity Ratio")> <cEnumClassType(GetType(cUnitTypeDemandCapacityRatio))> DemandCapacityRatio

    ''' <summary>
    ''' Actual reinforcing steell area/equivalent reinforcing area required
    ''' </summary>
    <cDescription("Reinforcement Ratio")> <cEnumClassType(GetType(cUnitTypeReinforcementRatio))> ReinforcementRatio

    ''' <summary>
    ''' Watts
    ''' </summary>
    <cDescription("Power")> <cEnumClassType(GetType(cUnitTypePower))> Power = 112

    ''' <summary>
    ''' W/Temp scale
    ''' </summary>
    <cDescription("Power/Temp")> <cEnumClassType(GetType(cUnitTypePowerOverTemp))> PowerOverTemp

    ''' <summary>
    ''' W/Temp4 scale
    ''' </summary>
    <cDescription("Power/Temp4")> <cEnumClassType(GetType(cUnitTypePowerOverTemp4))> PowerOverTemp4

    ''' <summary>
    ''' W/Length scale
    ''' </summary>
    <cDescription("Power/Length")> <cEnumClassType(GetType(cUnitTypePowerOverL))> PowerOverL

    ''' <summary>
    ''' W/Length2 scale
    ''' </summary>
    <cDescription("Power/Area")> <cEnumClassType(GetType(cUnitTypePowerOverL2))> PowerOverL2

    ''' <summary>
    ''' W/Length3 scale
    ''' </summary>
    <cDescription("Power/Volume")> <cEnumClassType(GetType(cUnitTypePowerOverL3))> PowerOverL3

    ''' <summary>
    ''' W/(Temp*Length) scale
    ''' </summary>
    <cDescription("Power/(Temp*Length)")> <cEnumClassType(GetType(cUnitTypePowerOverTempL))> PowerOverTempL

    ''' <summary>
    ''' W/(Temp4*Length) scale
    ''' </summary>
    <cDescription("Power/(Temp4*Length)")> <cEnumClassType(GetType(cUnitTypePowerOverTemp4L))> PowerOverTemp4L

    ''' <summary>
    ''' W/(Temp*Length2) scale
    ''' </summary>
    <cDescription("Power/(Temp*Length2)")> <cEnumClassType(GetType(cUnitTypePowerOverTempL2))> PowerOverTempL2

    ''' <summary>
    ''' W/(Temp4*Length2) scale
    ''' </summary>
    <cDescription("Power/(Temp4*Length2)")> <cEnumClassType(GetType(cUnitTypePowerOverTemp4L2))> PowerOverTemp4L2

    ''' <summary>
    ''' J/Temp scale
    ''' </summary>
    <cDescription("Energy/Temp")> <cEnumClassType(GetType(cUnitTypeEnergyOverTemp))> EnergyOverTemp

    ''' <summary>
    ''' This takes 123, and TempOverTime follows at 124, leaving a gap before FrequencyRadPerSec =
    ''' 132.
    ''' </summary>
    <cDescription("Energy/(Temp*Length3)")> <cEnumClassType(GetType(cUnitTypeEnergyOverTempL3))> EnergyOverTempL3

    ''' <summary>
    ''' Temp/Sec scale
    ''' </summary>
    <cDescription("Temp/Sec")> <cEnumClassType(GetType(cUnitTypeTempOverTime))> TempOverTime

    ''' <summary>
    ''' This is radians per second. Cycles per second remain under Frequency = 63.
    ''' </summary>
    <cDescription("Radians/Sec")> <cEnumClassType(GetType(cUnitTypeFrequencyRadPerSec))> FrequencyRadPerSec = 132

    ''' <summary>
    ''' Eigenvalue scale
    ''' </summary>
    <cDescription("Eigenvalue")> <cEnumClassType(GetType(cUnitTypeEigenValue))> EigenValue

    ''' <summary>
    ''' for Map
    ''' </summary>
    <cDescription("km")> <cEnumClassType(GetType(cUnitTypeKm))> kM = 134

    ''' <summary>
    ''' for Map
    ''' </summary>
    <cDescription("mph")> <cEnumClassType(GetType(cUnitTypeMph))> mph

    ''' <summary>
    ''' for Map
    ''' </summary>
    <cDescription("kPa")> <cEnumClassType(GetType(cUnitTypeKpa))> kpa

    ''' <summary>
    ''' for Map
    ''' </summary>
    <cDescription("mps")> <cEnumClassType(GetType(cUnitTypeMps))> mps

    ''' <summary>
    ''' for Map
    ''' </summary>
    <cDescription("RPM")> <cEnumClassType(GetType(cUnitTypeRpm))> rpm = 138

    ''' <summary>
    ''' Regular text
    ''' </summary>
    <cDescription("Text Regular")> <cEnumClassType(GetType(cUnitTypeText))> Text = 140

    ''' <summary>
    ''' 145 leaves 141 to 144 unused after Text = 140. UnitlessInteger follows at 146.
    ''' </summary>
    <cDescription("Text Yes/No")> <cEnumClassType(GetType(cUnitTypeTextYesNo))> TextYesNo = 145

    ''' <summary>
    ''' Integer numbers
    ''' </summary>
    <cDescription("Unitless Integer")> <cEnumClassType(GetType(cUnitTypeUnitlessInteger))> UnitlessInteger

    ''' <summary>
    ''' Plain ol' real number
    ''' </summary>
    <cDescription("Unitless Double")> <cEnumClassType(GetType(cUnitTypeUnitlessDouble))> UnitlessDouble = 148

    ''' <summary>
    ''' real numbers with percent format
    ''' </summary>
    <cDescription("Unitless Percent")> <cEnumClassType(GetType(cUnitTypeUnitlessPercent))> UnitlessPercent = 150

    ''' <summary>
    ''' for Wave tool
    ''' </summary>
    <cDescription("1/sec")> <cEnumClassType(GetType(cUnitTypeUnitlessOneOverSec))> UnitlessOneOverSec

    ''' <summary>
    ''' for Wave tool
    ''' </summary>
    <cDescription("1/sec2")> <cEnumClassType(GetType(cUnitTypeUnitlessOneOverSec2))> UnitlessOneOverSec2

    ''' <summary>
    ''' psf is pinned at 153, so ft, Pa, kgOverMeter3 and m become 154 to 157. That leaves no free
    ''' value before ConvergenceTol = 158. A member added in this run collides silently.
    ''' </summary>
    <cDescription("psf")> <cEnumClassType(GetType(cUnitTypePsf))> psf = 153

    <cDescription("ft")> <cEnumClassType(GetType(cUnitTypeFt))> ft

    ''' <summary>
    ''' for stress results only
    ''' </summary>
    <cDescription("Pa")> <cEnumClassType(GetType(cUnitTypePa))> Pa

    ''' <summary>
    ''' for density material property 
    ''' </summary>
    <cDescription("kg/m3")> <cEnumClassType(GetType(cUnitTypeKgOverMeter3))> kgOverMeter3

    ''' <summary>
    ''' This takes 157, the last value before ConvergenceTol = 158.
    ''' </summary>
    <cDescription("m")> <cEnumClassType(GetType(cUnitTypeM))> m

    <cDescription("Convergence Tolerance")> <cEnumClassType(GetType(cUnitTypeConvergenceTol))> ConvergenceTol = 158

  End Enum

#End Region

#Region "Class Attributes"

  ''' <summary>
  ''' Inside cDisplayUnit, the attribute written as cDescription resolves to this nested class.
  ''' MyType tells the base class that cDisplayUnit owns these descriptions. The next three
  ''' attributes do the same.
  ''' </summary>
  Public Class cDescriptionAttribute
    Inherits cDescriptionAttributeBase
    Public Sub New(ByVal Description As String)
      MyBase.New(Description)
    End Sub
    Protected Overrides ReadOnly Property MyType As System.Type
      Get
        Return GetType(cDisplayUnit)
      End Get
    End Property
  End Class

  Public Class cCategoryAttribute
    Inherits cCategoryAttributeBase
    Public Sub New(ByVal CategoryData As String)
      MyBase.New(CategoryData)
    End Sub
    Protected Overrides ReadOnly Property MyType As System.Type
      Get
        Return GetType(cDisplayUnit)
      End Get
    End Property
  End Class

  Public Class cDisplayNameAttribute
    Inherits cDisplayNameAttributeBase
    Public Sub New(DisplayText As String)
      MyBase.New(DisplayText)
    End Sub
    Protected Overrides ReadOnly Property MyType As System.Type
      Get
        Return GetType(cDisplayUnit)
      End Get
    End Property
  End Class

  Public Class cUserTableAttribute
    Inherits cUserTableAttributeBase
    ''' <summary>
    ''' RepeatFieldAtTableBreaks is False unless the caller asks for it.
    ''' </summary>
    Public Sub New(DefaultUserFieldName As String, ShowField As Boolean, Optional RepeatFieldAtTableBreaks As Boolean = False)
      MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
    End Sub
    Protected Overrides ReadOnly Property MyType As System.Type
      Get
        Return GetType(cDisplayUnit)
      End Get
    End Property
  End Class

#End Region


End Class

#End Region
