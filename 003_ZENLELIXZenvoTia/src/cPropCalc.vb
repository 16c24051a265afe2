''' <summary>
''' This class holds the API to <see cref="modPropCalc" /> Functions
''' </summary>
Public Class cPropCalc

   ''' <summary>
   ''' Calculate the section properties of the polygon list and rebar list
   ''' </summary>
   ''' <param name="BaseMaterialE">Modulus of Elasticity</param>
   ''' <param name="BaseMaterialG">Shear Modulus</param>
   ''' <param name="BaseMaterialUnitWeight">Unit weight of "Base" material</param>
   ''' <param name="PolygonList">List of <see cref="cPropCalcPoly"/>.  These polygons should NOT be set for reinforcing.</param>
   ''' <param name="RebarList">List of <see cref="cPropCalcRebar"/> representing rebar</param>
   ''' <param name="Properties">Calculated section properties <see cref="cPropCalcResult"/></param>
   ''' <param name="MinimumSectionThickness">Minimum thickness to be considered of the input section</param>
   ''' <param name="ShearAreaCalculationNeeded">Set as TRUE if Shear Areas are to be calculated<para>Additional processing time is required to calculate shear areas</para></param>
   ''' <param name="TorsionCalculationNeeded">Set to TRUE if Torsionl constant is to be calculated<para>Additional processing time is required to calculate Torsional Constant</para></param>
   ''' <param name="PipeMaterialG"></param>
   ''' <param name="PipeFillMaterialG"></param>
   ''' <param name="PipeDiameter"></param>
   ''' <param name="PipeThickness"></param>
   ''' <returns>True: Calculation Successful</returns>
   ''' <remarks>Section property calculation only.<para>Use .sdb files to add predefined section shapes and properties.  Using .sdb requires SAP API.</para></remarks>
   Public Shared Function CalculateProperty(BaseMaterialE As Double, BaseMaterialG As Double, BaseMaterialUnitWeight As Double, ByRef PolygonList As List(Of cPropCalcPoly), ByRef RebarList As List(Of cPropCalcRebar), ByRef Properties As cPropCalcResult, MinimumSectionThickness As Double, ShearAreaCalculationNeeded As Boolean, TorsionCalculationNeeded As Boolean, PipeMaterialG As Double, PipeFillMaterialG As Double, PipeDiameter As Double, PipeThickness As Double) As Boolean

      'Calculate property using modPropCalc.CalcFrameProp function
      Dim expandedPolygonList = ExpandPolygons(PolygonList)
      ' Fillets are turned into plain vertices before CalcFrameProp sees the polygons. The
      ' rebar list and every other argument pass through unchanged.
      Return CalcFrameProp(BaseMaterialE, BaseMaterialG, BaseMaterialUnitWeight, expandedPolygonList, RebarList, Properties, MinimumSectionThickness, ShearAreaCalculationNeeded, TorsionCalculationNeeded, PipeMaterialG, PipeFillMaterialG, PipeDiameter, PipeThickness, 0)

   End Function

   ''' <summary>
   ''' Calculate the section properties of the polygon list
   ''' </summary>
   ''' <param name="BaseMaterialE">Modulus of Elasticity</param>
   ''' <param name="BaseMaterialG">Shear Modulus</param>
   ''' <param name="BaseMaterialUnitWeight">Unit weight of "Base" material</param>
   ''' <param name="PolygonList">List of <see cref="cPropCalcPoly"/>.  These polygons should NOT be set for reinforcing.</param>
   ''' <param name="Properties">Calculated section properties <see cref="cPropCalcResult"/></param>
   ''' <param name="MinimumSectionThickness">Minimum thickness to be considered of the input section</param>
   ''' <param name="ShearAreaCalculationNeeded">Set as TRUE if Shear Areas are to be calculated<para>Additional processing time is required to calculate shear areas</para></param>
   ''' <param name="TorsionCalculationNeeded">Set to TRUE if Torsionl constant is to be calculated<para>Additional processing time is required to calculate Torsional Constant</para></param>
   ''' <param name="PipeMaterialG"></param>
   ''' <param name="PipeFillMaterialG"></param>
   ''' <param name="PipeDiameter"></param>
   ''' <param name="PipeThickness"></param>
   ''' <returns>True: Calculation Successful</returns>
   ''' <remarks>Section property calculation only.<para>Use .sdb files to add predefined section shapes and properties.  Using .sdb requires SAP API.</para></remarks>
   Public Shared Function CalculateProperty(BaseMaterialE As Double, BaseMaterialG As Double, BaseMaterialUnitWeight As Double, ByRef PolygonList As List(Of cPropCalcPoly), ByRef Properties As cPropCalcResult, MinimumSectionThickness As Double, ShearAreaCalculationNeeded As Boolean, TorsionCalculationNeeded As Boolean, PipeMaterialG As Double, PipeFillMaterialG As Double, PipeDiameter As Double, PipeThickness As Double) As Boolean

      ' A fresh empty rebar list is made on each call, so nothing is shared between calls
      ' through the ByRef argument.
      Return CalculateProperty(BaseMaterialE, BaseMaterialG, BaseMaterialUnitWeight, PolygonList, New List(Of cPropCalcRebar), Properties, MinimumSectionThickness, ShearAreaCalculationNeeded, TorsionCalculationNeeded, PipeMaterialG, PipeFillMaterialG, PipeDiameter, PipeThickness)

   End Function

   ''' <summary>
   ''' Calculate the section properties of the polygon list and rebar list
   ''' </summary>
   ''' <param name="BaseMaterialE">Modulus of Elasticity</param>
   ''' <param name="BaseMaterialG">Shear Modulus</param>
   ''' <param name="BaseMaterialUnitWeight">Unit weight of "Base" material</param>
   ''' <param name="PolygonList">List of <see cref="cPropCalcPoly"/>.  These polygons should NOT be set for reinforcing.</param>
   ''' <param name="RebarList">List of <see cref="cPropCalcRebar"/> representing rebar</param>
   ''' <param name="Properties">Calculated section properties <see cref="cPropCalcResult"/></param>
   ''' <param name="MinimumSectionThickness">Minimum thickness to be considered of the input section</param>
   ''' <param name="ShearAreaCalculationNeeded">Set as TRUE if Shear Areas are to be calculated<para>Additional processing time is required to calculate shear areas</para></param>
   ''' <param name="TorsionCalculationNeeded">Set to TRUE if Torsionl constant is to be calculated<para>Additional processing time is required to calculate Torsional Constant</para></param>
   ''' <returns>True: Calculation Successful</returns>
   ''' <remarks>Section property calculation only.<para>Use .sdb files to add predefined section shapes and properties.  Using .sdb requires SAP API.</para></remarks>
   Public Shared Function CalculateProperty(BaseMaterialE As Double, BaseMaterialG As Double, BaseMaterialUnitWeight As Double, ByRef PolygonList As List(Of cPropCalcPoly), ByRef RebarList As List(Of cPropCalcRebar), ByRef Properties As cPropCalcResult, MinimumSectionThickness As Double, ShearAreaCalculationNeeded As Boolean, TorsionCalculationNeeded As Boolean) As Boolean

      ' Pipe G, fill G, diameter and thickness all go in as 0.
      Return CalculateProperty(BaseMaterialE, BaseMaterialG, BaseMaterialUnitWeight, PolygonList, RebarList, Properties, MinimumSectionThickness, ShearAreaCalculationNeeded, TorsionCalculationNeeded, 0, 0, 0, 0)

   End Function

   ''' <summary>
   ''' Calculate the section properties of the polygon list
   ''' </summary>
   ''' <param name="BaseMaterialE">Modulus of Elasticity</param>
   ''' <param name="BaseMaterialG">Shear Modulus</param>
   ''' <param name="BaseMaterialUnitWeight">Unit weight of "Base" material</param>
   ''' <param name="PolygonList">List of <see cref="cPropCalcPoly"/>.  These polygons should NOT be set for reinforcing.</param>
   ''' <param name="Properties">Calculated section properties <see cref="cPropCalcResult"/></param>
   ''' <param name="MinimumSectionThickness">Minimum thickness to be considered of the input section</param>
   ''' <param name="ShearAreaCalculationNeeded">Set as TRUE if Shear Areas are to be calculated<para>Additional processing time is required to calculate shear areas</para></param>
   ''' <param name="TorsionCalculationNeeded">Set to TRUE if Torsionl constant is to be calculated<para>Additional processing time is required to calculate Torsional Constant</para></param>
   ''' <returns>True: Calculation Successful</returns>
   ''' <remarks>Section property calculation only.<para>Use .sdb files to add predefined section shapes and properties.  Using .sdb requires SAP API.</para></remarks>
   Public Shared Function CalculateProperty(BaseMaterialE As Double, BaseMaterialG As Double, BaseMaterialUnitWeight As Double, ByRef PolygonList As List(Of cPropCalcPoly), ByRef Properties As cPropCalcResult, MinimumSectionThickness As Double, ShearAreaCalculationNeeded As Boolean, TorsionCalculationNeeded As Boolean) As Boolean

      ' This overload supplies no rebar and zero pipe values, and goes straight to the full
      ' overload.
      Return CalculateProperty(BaseMaterialE, BaseMaterialG, BaseMaterialUnitWeight, PolygonList, New List(Of cPropCalcRebar), Properties, MinimumSectionThickness, ShearAreaCalculationNeeded, TorsionCalculationNeeded, 0, 0, 0, 0)

   End Function

   ''' <summary>
   ''' Calculate the section properties of the polygon list and rebar list
   ''' </summary>
   ''' <param name="BaseMaterialE">Modulus of Elasticity</param>
   ''' <param name="BaseMaterialG">Shear Modulus</param>
   ''' <param name="BaseMaterialUnitWeight">Unit weight of "Base" material</param>
   ''' <param name="PolygonList">List of <see cref="cPropCalcPoly"/>.  These polygons should NOT be set for reinforcing.</param>
   ''' <param name="RebarList">List of <see cref="cPropCalcRebar"/> representing rebar</param>
   ''' <param name="Properties">Calculated section properties <see cref="cPropCalcResult"/></param>
   ''' <param name="MinimumSectionThickness">Minimum thickness to be considered of the input section</param>
   ''' <returns>True: Calculation Successful</returns>
   ''' <remarks>Section property calculation only.<para>Use .sdb files to add predefined section shapes and properties.  Using .sdb requires SAP API.</para>Shear Area and Torsion calculations are performed.</remarks>
   Public Shared Function CalculateProperty(BaseMaterialE As Double, BaseMaterialG As Double, BaseMaterialUnitWeight As Double, ByRef PolygonList As List(Of cPropCalcPoly), ByRef RebarList As List(Of cPropCalcRebar), ByRef Properties As cPropCalcResult, MinimumSectionThickness As Double) As Boolean

      ' This overload and the one below always compute shear areas and torsion, which costs the
      ' extra processing time noted above.
      Return CalculateProperty(BaseMaterialE, BaseMaterialG, BaseMaterialUnitWeight, PolygonList, RebarList, Properties, MinimumSectionThickness, True, True, 0, 0, 0, 0)

   End Function

   ''' <summary>
   ''' Calculate the section properties of the polygon list
   ''' </summary>
   ''' <param name="BaseMaterialE">Modulus of Elasticity</param>
   ''' <param name="BaseMaterialG">Shear Modulus</param>
   ''' <param name="BaseMaterialUnitWeight">Unit weight of "Base" material</param>
   ''' <param name="PolygonList">List of <see cref="cPropCalcPoly"/>.  These polygons should NOT be set for reinforcing.</param>
   ''' <param name="Properties">Calculated section properties <see cref="cPropCalcResult"/></param>
   ''' <param name="MinimumSectionThickness">Minimum thickness to be considered of the input section</param>
   ''' <returns>True: Calculation Successful</returns>
   ''' <remarks>Section property calculation only.<para>Use .sdb files to add predefined section shapes and properties.  Using .sdb requires SAP API.</para>Shear Area and Torsion calculations are performed.</remarks>
   Public Shared Function CalculateProperty(BaseMaterialE As Double, BaseMaterialG As Double, BaseMaterialUnitWeight As Double, ByRef PolygonList As List(Of cPropCalcPoly), ByRef Properties As cPropCalcResult, MinimumSectionThickness As Double) As Boolean

      Return CalculateProperty(BaseMaterialE, BaseMaterialG, BaseMaterialUnitWeight, PolygonList, New List(Of cPropCalcRebar), Properties, MinimumSectionThickness, True, True, 0, 0, 0, 0)

   End Function

   ''' <summary>
   ''' Calculate the section properties of the polygon list and rebar list
   ''' </summary>
   ''' <param name="BaseMaterialE">Modulus of Elasticity</param>
   ''' <param name="BaseMaterialG">Shear Modulus</param>
   ''' <param name="PolygonList">List of <see cref="cPropCalcPoly"/>.  These polygons should NOT be set for reinforcing.</param>
   ''' <param name="RebarList">List of <see cref="cPropCalcRebar"/> representing rebar</param>
   ''' <param name="Properties">Calculated section properties <see cref="cPropCalcResult"/></param>
   ''' <param name="MinimumSectionThickness">Minimum thickness to be considered of the input section</param>
   ''' <param name="ShearAreaCalculationNeeded">Set as TRUE if Shear Areas are to be calculated<para>Additional processing time is required to calculate shear areas</para></param>
   ''' <param name="TorsionCalculationNeeded">Set to TRUE if Torsionl constant is to be calculated<para>Additional processing time is required to calculate Torsional Constant</para></param>
   ''' <param name="PipeMaterialG"></param>
   ''' <param name="PipeFillMaterialG"></param>
   ''' <param name="PipeDiameter"></param>
   ''' <param name="PipeThickness"></param>
   ''' <returns>True: Calculation Successful</returns>
   ''' <remarks>Section property calculation only.<para>Use .sdb files to add predefined section shapes and properties.  Using .sdb requires SAP API.</para></remarks>
   Public Shared Function CalculateProperty(BaseMaterialE As Double, BaseMaterialG As Double, ByRef PolygonList As List(Of cPropCalcPoly), ByRef RebarList As List(Of cPropCalcRebar), ByRef Properties As cPropCalcResult, MinimumSectionThickness As Double, ShearAreaCalculationNeeded As Boolean, TorsionCalculationNeeded As Boolean, PipeMaterialG As Double, PipeFillMaterialG As Double, PipeDiameter As Double, PipeThickness As Double) As Boolean
      ' Every overload without a unit weight ends in this call, so BaseMaterialUnitWeight is
      ' always 0 on that path.
      Return CalculateProperty(BaseMaterialE, BaseMaterialG, 0, PolygonList, RebarList, Properties, MinimumSectionThickness, ShearAreaCalculationNeeded, TorsionCalculationNeeded, PipeMaterialG, PipeFillMaterialG, PipeDiameter, PipeThickness)
   End Function


   ''' <summary>
   ''' Calculate the section properties of the polygon list
   ''' </summary>
   ''' <param name="BaseMaterialE">Modulus of Elasticity</param>
   ''' <param name="BaseMaterialG">Shear Modulus</param>
   ''' <param name="PolygonList">List of <see cref="cPropCalcPoly"/>.  These polygons should NOT be set for reinforcing.</param>
   ''' <param name="Properties">Calculated section properties <see cref="cPropCalcResult"/></param>
   ''' <param name="MinimumSectionThickness">Minimum thickness to be considered of the input section</param>
   ''' <param name="ShearAreaCalculationNeeded">Set as TRUE if Shear Areas are to be calculated<para>Additional processing time is required to calculate shear areas</para></param>
   ''' <param name="TorsionCalculationNeeded">Set to TRUE if Torsionl constant is to be calculated<para>Additional processing time is required to calculate Torsional Constant</para></param>
   ''' <param name="PipeMaterialG"></param>
   ''' <param name="PipeFillMaterialG"></param>
   ''' <param name="PipeDiameter"></param>
   ''' <param name="PipeThickness"></param>
   ''' <returns>True: Calculation Successful</returns>
   ''' <remarks>Section property calculation only.<para>Use .sdb files to add predefined section shapes and properties.  Using .sdb requires SAP API.</para></remarks>
   Public Shared Function CalculateProperty(BaseMaterialE As Double, BaseMaterialG As Double, ByRef PolygonList As List(Of cPropCalcPoly), ByRef Properties As cPropCalcResult, MinimumSectionThickness As Double, ShearAreaCalculationNeeded As Boolean, TorsionCalculationNeeded As Boolean, PipeMaterialG As Double, PipeFillMaterialG As Double, PipeDiameter As Double, PipeThickness As Double) As Boolean

      ' This overload supplies an empty rebar list, then continues through the overload that
      ' sets unit weight to 0.
      Return CalculateProperty(BaseMaterialE, BaseMaterialG, PolygonList, New List(Of cPropCalcRebar), Properties, MinimumSectionThickness, ShearAreaCalculationNeeded, TorsionCalculationNeeded, PipeMaterialG, PipeFillMaterialG, PipeDiameter, PipeThickness)

   End Function

   ''' <summary>
   ''' Calculate the section properties of the polygon list and rebar list
   ''' </summary>
   ''' <param name="BaseMaterialE">Modulus of Elasticity</param>
   ''' <param name="BaseMaterialG">Shear Modulus</param>
   ''' <param name="PolygonList">List of <see cref="cPropCalcPoly"/>.  These polygons should NOT be set for reinforcing.</param>
   ''' <param name="RebarList">List of <see cref="cPropCalcRebar"/> representing rebar</param>
   ''' <param name="Properties">Calculated section properties <see cref="cPropCalcResult"/></param>
   ''' <param name="MinimumSectionThickness">Minimum thickness to be considered of the input section</param>
   ''' <param name="ShearAreaCalculationNeeded">Set as TRUE if Shear Areas are to be calculated<para>Additional processing time is required to calculate shear areas</para></param>
   ''' <param name="TorsionCalculationNeeded">Set to TRUE if Torsionl constant is to be calculated<para>Additional processing time is required to calculate Torsional Constant</para></param>
   ''' <returns>True: Calculation Successful</returns>
   ''' <remarks>Section property calculation only.<para>Use .sdb files to add predefined section shapes and properties.  Using .sdb requires SAP API.</para></remarks>
   Public Shared Function CalculateProperty(BaseMaterialE As Double, BaseMaterialG As Double, ByRef PolygonList As List(Of cPropCalcPoly), ByRef RebarList As List(Of cPropCalcRebar), ByRef Properties As cPropCalcResult, MinimumSectionThickness As Double, ShearAreaCalculationNeeded As Boolean, TorsionCalculationNeeded As Boolean) As Boolean

      Return CalculateProperty(BaseMaterialE, BaseMaterialG, PolygonList, RebarList, Properties, MinimumSectionThickness, ShearAreaCalculationNeeded, TorsionCalculationNeeded, 0, 0, 0, 0)

   End Function

   ''' <summary>
   ''' Calculate the section properties of the polygon list
   ''' </summary>
   ''' <param name="BaseMaterialE">Modulus of Elasticity</param>
   ''' <param name="BaseMaterialG">Shear Modulus</param>
   ''' <param name="PolygonList">List of <see cref="cPropCalcPoly"/>.  These polygons should NOT be set for reinforcing.</param>
   ''' <param name="Properties">Calculated section properties <see cref="cPropCalcResult"/></param>
   ''' <param name="MinimumSectionThickness">Minimum thickness to be considered of the input section</param>
   ''' <param name="ShearAreaCalculationNeeded">Set as TRUE if Shear Areas are to be calculated<para>Additional processing time is required to calculate shear areas</para></param>
   ''' <param name="TorsionCalculationNeeded">Set to TRUE if Torsionl constant is to be calculated<para>Additional processing time is required to calculate Torsional Constant</para></param>
   ''' <returns>True: Calculation Successful</returns>
   ''' <remarks>Section property calculation only.<para>Use .sdb files to add predefined section shapes and properties.  Using .sdb requires SAP API.</para></remarks>
   Public Shared Function CalculateProperty(BaseMaterialE As Double, BaseMaterialG As Double, ByRef PolygonList As List(Of cPropCalcPoly), ByRef Properties As cPropCalcResult, MinimumSectionThickness As Double, ShearAreaCalculationNeeded As Boolean, TorsionCalculationNeeded As Boolean) As Boolean

      Return CalculateProperty(BaseMaterialE, BaseMaterialG, PolygonList, New List(Of cPropCalcRebar), Properties, MinimumSectionThickness, ShearAreaCalculationNeeded, TorsionCalculationNeeded, 0, 0, 0, 0)

   End Function

   ''' <summary>
   ''' Calculate the section properties of the polygon list and rebar list
   ''' </summary>
   ''' <param name="BaseMaterialE">Modulus of Elasticity</param>
   ''' <param name="BaseMaterialG">Shear Modulus</param>
   ''' <param name="PolygonList">List of <see cref="cPropCalcPoly"/>.  These polygons should NOT be set for reinforcing.</param>
   ''' <param name="RebarList">List of <see cref="cPropCalcRebar"/> representing rebar</param>
   ''' <param name="Properties">Calculated section properties <see cref="cPropCalcResult"/></param>
   ''' <param name="MinimumSectionThickness">Minimum thickness to be considered of the input section</param>
   ''' <returns>True: Calculation Successful</returns>
   ''' <remarks>Section property calculation only.<para>Use .sdb files to add predefined section shapes and properties.  Using .sdb requires SAP API.</para>Shear Area and Torsion calculations are performed.</remarks>
   Public Shared Function CalculateProperty(BaseMaterialE As Double, BaseMaterialG As Double, ByRef PolygonList As List(Of cPropCalcPoly), ByRef RebarList As List(Of cPropCalcRebar), ByRef Properties As cPropCalcResult, MinimumSectionThickness As Double) As Boolean

      ' Shear areas and torsion are always on here, with unit weight 0 and zero pipe values.
      Return CalculateProperty(BaseMaterialE, BaseMaterialG, PolygonList, RebarList, Properties, MinimumSectionThickness, True, True, 0, 0, 0, 0)

   End Function

   ''' <summary>
   ''' Calculate the section properties of the polygon list
   ''' </summary>
   ''' <param name="BaseMaterialE">Modulus of Elasticity</param>
   ''' <param name="BaseMaterialG">Shear Modulus</param>
   ''' <param name="PolygonList">List of <see cref="cPropCalcPoly"/>.  These polygons should NOT be set for reinforcing.</param>
   ''' <param name="Properties">Calculated section properties <see cref="cPropCalcResult"/></param>
   ''' <param name="MinimumSectionThickness">Minimum thickness to be considered of the input section</param>
   ''' <returns>True: Calculation Successful</returns>
   ''' <remarks>Section property calculation only.<para>Use .sdb files to add predefined section shapes and properties.  Using .sdb requires SAP API.</para>Shear Area and Torsion calculations are performed.</remarks>
   Public Shared Function CalculateProperty(BaseMaterialE As Double, BaseMaterialG As Double, ByRef PolygonList As List(Of cPropCalcPoly), ByRef Properties As cPropCalcResult, MinimumSectionThickness As Double) As Boolean

      Return CalculateProperty(BaseMaterialE, BaseMaterialG, PolygonList, New List(Of cPropCalcRebar), Properties, MinimumSectionThickness, True, True, 0, 0, 0, 0)

   End Function


   ''' <summary>
   ''' Calculate the principal inertias from section properties
   ''' </summary>
   ''' <param name="i33"></param>
   ''' <param name="i22"></param>
   ''' <param name="i23"></param>
   ''' <param name="imax"></param>
   ''' <param name="imin"></param>
   ''' <param name="alpha"></param>
   ''' <remarks></remarks>
   Public Shared Sub GetSectionPrincipalInertias(i33 As Double, i22 As Double, i23 As Double, ByRef imax As Double, ByRef imin As Double, ByRef alpha As Double)

      modPropCalc.GetSectionPrincipalInertias(i33, i22, i23, imax, imin, alpha)

   End Sub

   ''' <summary>
   ''' Expands polygons to resolve any closed radius polygon that may be contained within PolygonList
   ''' </summary>
   ''' <param name="PolygonList"></param>
   ''' <returns>List of <see cref="cPropCalcPoly" /></returns>
   ''' <remarks></remarks>
   Private Shared Function ExpandPolygons(PolygonList As List(Of cPropCalcPoly)) As List(Of cPropCalcPoly)

      'Return original list if it is empty
      If PolygonList.Count = 0 Then Return PolygonList

      ' This flag lets the common case, where every corner is sharp, return early without
      ' copying anything. An empty list has already been returned as it came in.
      Dim HasFillet As Boolean = False

      'Assume all polygons without radii
      Dim containsFillet(PolygonList.Count - 1) As Boolean

      'Evaluate each poly in PolygonList to see if any contain a closed radius (fillet)
      For polyIndex = 0 To PolygonList.Count - 1
         For Each p In PolygonList(polyIndex).Points
            ' Only a strictly positive radius counts as a fillet. A polygon whose radii are all
            ' zero or negative is not expanded and keeps its points as given. Exit For leaves
            ' just the inner point loop, so scanning goes on with the next polygon.
            If p.Radius > 0 Then
               HasFillet = True
               containsFillet(polyIndex) = True
               Exit For
            End If
         Next
      Next

      'Return original list if no closed radius is contained within PolygonList
      If Not HasFillet Then Return PolygonList

      ' Once any polygon has a fillet, every polygon goes into a new list, and polygons without
      ' fillets are cloned too. The calculation then works only on copies. When no polygon has
      ' a fillet, the caller's own list and polygon objects are passed on instead.
      Dim ExpandedPolygons As New List(Of cPropCalcPoly)

      'Loop through each polygon in PolygonList and create an expanded list of all polygon pointss
      For polyIndex = 0 To PolygonList.Count - 1

         ' Filleted polygons are rebuilt from the expanded coordinates. All others are cloned
         ' with their points exactly as given.
         If containsFillet(polyIndex) Then

            'Create arrays to hold poly x, y and radius
            Dim numberOfPointsExpanded As Integer
            ' This count is also what PolyXYExpandFillets is given, so the arrays below must be
            ' sized from it.
            Dim numberOfPoints As Integer = PolygonList(polyIndex).Points.Count
            Dim xOriginal(), yOriginal(), radiusOriginal() As Double
            xOriginal = Nothing
            yOriginal = Nothing
            radiusOriginal = Nothing

            'Resolve radius 
            Dim xExpanded(), yExpanded() As Double
            ' These are left Nothing here. The expanded coordinates and the expanded count read
            ' afterwards come only from PolyXYExpandFillets.
            xExpanded = Nothing
            yExpanded = Nothing
            Dim Index(), i As Integer
            Index = Nothing

            'Initialize arrays
            ReDim xOriginal(numberOfPoints)
            ReDim yOriginal(numberOfPoints)
            ReDim radiusOriginal(numberOfPoints)

            ' The arrays are one-based. They hold numberOfPoints + 1 slots, slot 0 stays 0, and
            ' point i goes into slot i + 1. This is the layout PolyXYExpandFillets receives.
            ' For a four-point polygon, slots 1 to 4 are filled and slot 0 is unused.
            For i = 0 To PolygonList(polyIndex).Points.Count - 1
               xOriginal(i + 1) = PolygonList(polyIndex).Points(i).X
               yOriginal(i + 1) = PolygonList(polyIndex).Points(i).Y
               radiusOriginal(i + 1) = PolygonList(polyIndex).Points(i).Radius
            Next

            'Get resolved fillet coordinates
            PolyXYExpandFillets(xOriginal, yOriginal, radiusOriginal, numberOfPoints, xExpanded, yExpanded, Index, numberOfPointsExpanded, 0)

            ' The clone keeps the material E, G, unit weight and CalculatedArea of the source
            ' polygon. Only its points are replaced below.
            Dim expandedPoly = PolygonList(polyIndex).Clone

            'Clear all points
            expandedPoly.Points.Clear()

            'update polygons' points
            For i = 1 To numberOfPointsExpanded
               ' Slots 1 to numberOfPointsExpanded of the expanded arrays are read. New points
               ' keep the default Radius of 0, so an expanded polygon carries no fillets and
               ' would pass through this method unchanged a second time.
               Dim newPoint = New cPropCalcPolyPoint
               newPoint.X = xExpanded(i)
               newPoint.Y = yExpanded(i)
               expandedPoly.Points.Add(newPoint)
            Next

            'Add to list
            ExpandedPolygons.Add(expandedPoly)
         Else

            'Polygon does not have filleted corners. Add original to list
            ExpandedPolygons.Add(PolygonList(polyIndex).Clone)

         End If
      Next polyIndex

      'Return expanded list of polygons
      Return ExpandedPolygons

   End Function

   ''' <summary>
   ''' This is a sample run with one sharp-cornered 24 by 36 rectangle with corners (0,0),
   ''' (0,36), (24,36) and (24,0). Because no corner has a radius, ExpandPolygons returns the
   ''' list unchanged. Through the overload chain it runs with unit weight 0, no rebar, zero pipe
   ''' values, a minimum thickness of 36, and both shear and torsion turned on. The polygon's E
   ''' and G equal the base values.
   ''' </summary>
   Public Shared Function CalcPropTest() As cPropCalcResult
      Dim modulusE As Double = 29000000
      Dim modulusG As Double = 11000000
      Dim pt As cPropCalcPolyPoint = Nothing
      Dim poly As cPropCalcPoly = Nothing
      Dim ret As Boolean

      Dim ps As New List(Of cPropCalcPoly)
      Dim res As New cPropCalcResult

      poly = New cPropCalcPoly
      poly.MaterialE = 29000000
      poly.MaterialG = 11000000

      pt = New cPropCalcPolyPoint
      pt.X = 0
      pt.Y = 0
      pt.Radius = 0
      poly.Points.Add(pt)

      pt = New cPropCalcPolyPoint
      pt.X = 0
      pt.Y = 36
      pt.Radius = 0
      poly.Points.Add(pt)

      pt = New cPropCalcPolyPoint
      pt.X = 24
      pt.Y = 36
      pt.Radius = 0
      poly.Points.Add(pt)

      pt = New cPropCalcPolyPoint
      pt.X = 24
      pt.Y = 0
      pt.Radius = 0
      poly.Points.Add(pt)
      ps.Add(poly)

      ' This resolves to the overload taking E, G, polygons, result, thickness and the two
      ' flags. For a solid rectangle the textbook values are an area of 24 × 36 = 864 and
      ' centroidal inertias of 24·36³/12 = 93312 and 36·24³/12 = 41472 about its two centroidal
      ' axes.
      ret = cPropCalc.CalculateProperty(modulusE, modulusG, ps, res, 36, True, True)
      Return res
   End Function

End Class

''' <summary>
''' One region of the section, with its own material. Points are its vertices in order. A point
''' with Radius &gt; 0 marks a rounded corner, which is expanded into plain vertices before
''' calculation.
''' </summary>
Public Class cPropCalcPoly
   Public Property MaterialE As Double 'this material property is used for pier, pilaster or meshelement to exclude these countings from the total area and weight.
   Public Property MaterialG As Double
   Public Property MaterialUnitWeight As Double 'unit weight of material at the time of this polygon, in order to calculate total weight
   Public Property Points As New List(Of cPropCalcPolyPoint)
   Public Property CalculatedArea As Double

   Public Function Clone() As cPropCalcPoly
      Dim res As New cPropCalcPoly
      res.MaterialE = MaterialE
      res.MaterialG = MaterialG
      res.MaterialUnitWeight = MaterialUnitWeight
      ' The clone gets a fresh list of cloned points, so editing the clone's points never
      ' touches the source polygon.
      res.Points = New List(Of cPropCalcPolyPoint)
      For Each pt In Points
         res.Points.Add(pt.Clone)
      Next
      res.CalculatedArea = CalculatedArea
      Return res
   End Function


End Class

Public Class cPropCalcPolyPoint
   Public Property X As Double
   Public Property Y As Double
   Public Property Radius As Double

   ''' <summary>
   ''' Radius is copied too, so a cloned polygon keeps its fillets.
   ''' </summary>
   Public Function Clone() As cPropCalcPolyPoint
      Dim res As New cPropCalcPolyPoint
      res.X = X
      res.Y = Y
      res.Radius = Radius
      Return res
   End Function

End Class

Public Class cPropCalcRebar
   Public Property X As Double
   Public Property Y As Double
   Public Property Area As Double
   ''' <summary>
   ''' MaterialE and MaterialG are fields rather than properties. Anything that lists members by
   ''' property, such as Windows Forms data binding or a PropertyGrid, does not see them.
   ''' </summary>
   Public MaterialE As Double
   Public MaterialG As Double

   Public Function Clone() As cPropCalcRebar
      Dim res As New cPropCalcRebar
      res.MaterialE = MaterialE
      res.MaterialG = MaterialG
      res.X = X
      res.Y = Y
      res.Area = Area
      Return res
   End Function
End Class

''' <summary>
''' The zero defaults apply only to a new instance. A reused result keeps whatever an earlier
''' call left in any property that a later call does not set.
''' </summary>
Public Class cPropCalcResult
   Public Property Area As Double = 0
   Public Property AreaForUnitWeight As Double = 0

   Public Property As2 As Double = 0
   Public Property As3 As Double = 0
   Public Property Torsion As Double = 0
   Public Property I22 As Double = 0
   Public Property I33 As Double = 0
   Public Property I23 As Double = 0
   Public Property Imax As Double = 0
   Public Property Imin As Double = 0
   Public Property MajorAlpha As Double = 0

   Public Property R22 As Double = 0
   Public Property R33 As Double = 0

   Public Property S22Pos As Double = 0
   Public Property S22Neg As Double = 0
   Public Property S22 As Double = 0
   Public Property S33Pos As Double = 0
   Public Property S33Neg As Double = 0
   Public Property S33 As Double = 0

   Public Property Z22 As Double = 0
   Public Property Z33 As Double = 0

   Public Property t2Off As Double = 0
   Public Property t3Off As Double = 0

   Public Property t2OffPlastic As Double = 0
   Public Property t3OffPlastic As Double = 0

End Class
