' Computes the elastic, shear, plastic and torsional properties of a composite cross-section built
' from material polygons and point rebars. CalcFrameProp moves all input to non-negative
' coordinates and triangulates each polygon. It stores every triangle and rebar as
' modulus-weighted area terms in one S_CalcProp. CalcPropCalculate sums those terms, divides by
' the base modulus, and then runs the shear-area strip method, the plastic-neutral-axis search and
' the torsion mesh solver in that order. I33, S33, Z33, As2 and t3off come from vertical (y)
' distances, and I22, S22, Z22, As3 and t2off come from horizontal (x) ones. The element arrays
' are 1-based, with slot 0 as a placeholder.
Option Strict On
Option Explicit On
Imports ZENLELIX.ZenvoTia.QuickAnalysis

Module modPropCalc
#Region " Calculations "
    ''' <summary>
    ''' Coordinate pair with an integer constraint tag. Initialize zeroes all three fields and
    ''' always returns True, and Clone copies them field by field.
    ''' </summary>
    Friend Structure S_TCPoint
        Public x As Double
        Public y As Double
        Public ConstraintNumber As Integer

        Public Function Initialize() As Boolean
            x = 0.0#
            y = 0.0#
            ConstraintNumber = 0
            Return True
        End Function

        Public Function Clone() As S_TCPoint
            Dim c As S_TCPoint
            c.x = x
            c.y = y
            c.ConstraintNumber = ConstraintNumber

            Return c
        End Function

    End Structure

    ''' <summary>
    ''' Record of point indices plus a factored G value. Initialize leaves Point with a single slot,
    ''' index 0, because ReDim Point(0) creates one element.
    ''' </summary>
    Friend Structure S_TCArea
        Public NumberPoints As Integer
        Public Point() As Integer
        Public GFactored As Double

        Public Function Initialize() As Boolean
            NumberPoints = 0
            ReDim Point(NumberPoints)
            GFactored = 0.0#
            Return True
        End Function

        ''' <summary>
        ''' Point must already be allocated, for example by Initialize, because calling Clone on a
        ''' Nothing array throws. Cloning an Integer array gives the copy its own values, so edits
        ''' to the clone's indices do not reach the source.
        ''' </summary>
        Public Function Clone() As S_TCArea
            Dim c As S_TCArea
            c.NumberPoints = NumberPoints
            c.Point = CType(Point.Clone(), Integer())
            c.GFactored = GFactored
            Return c
        End Function

    End Structure

    ''' <summary>
    ''' Edge between two point indices. Alive is cleared when FillPointConstraintNumbers finds the
    ''' same side in two elements, and CleanEdge then drops the dead edges while keeping the live
    ''' ones in order.
    ''' </summary>
    Friend Structure S_TCEdge
        Public Alive As Boolean
        Public Point1 As Integer
        Public Point2 As Integer

        Public Function Initialize() As Boolean
            Alive = False
            Point1 = 0
            Point2 = 0
            Return True
        End Function

        Public Function Clone() As S_TCEdge
            Dim c As S_TCEdge
            c.Alive = Alive
            c.Point1 = Point1
            c.Point2 = Point2
            Return c
        End Function

    End Structure

    ''' <summary>
    ''' Working point used for triangle vertices and for the clipped pieces built in
    ''' CalcPropShearArea and CalcPropZ. Radius is only reset and copied by these members.
    ''' </summary>
    Friend Structure S_CalcPropPoint
        Public x As Double
        Public y As Double
        Public Radius As Double

        Public Function Initialize() As Boolean
            x = 0.0#
            y = 0.0#
            Radius = 0.0#
            Return True
        End Function

        Public Function Clone() As S_CalcPropPoint
            Dim c As S_CalcPropPoint
            c.x = x
            c.y = y
            c.Radius = Radius
            Return c
        End Function

    End Structure

    ''' <summary>
    ''' Holds one triangle or one rebar as modulus-weighted terms. A is MaterialE times the
    ''' geometric area, Ay and Ax are first moments about the origin, and Ayy, Axx and Axy are the
    ''' parallel-axis terms. Ixx, Iyy and Ixy are the moments about the element's own centroid.
    ''' Rebars reuse the structure with only x and y set, so their Point array stays at the origin.
    ''' </summary>
    Friend Structure S_CalcPropTriangle
        ''' <summary>
        ''' Initialize sizes this 0 to 3. CalcPropAddTriangle writes vertices into slots 1 to 3, and
        ''' slot 0 stays at the origin.
        ''' </summary>
        Public Point() As S_CalcPropPoint
        ''' <summary>
        ''' Reset and copied only; neither Add routine sets it, so it stays zero.
        ''' </summary>
        Public MIndex As Integer
        ''' <summary>
        ''' Copied from the polygon or bar. CalcFrameProp divides A by it to recover the geometric
        ''' area, and the shear and plastic steps reuse it to weight the clipped pieces of a
        ''' triangle.
        ''' </summary>
        Public MaterialE As Double
        Public MaterialG As Double
        ''' <summary>
        ''' Already multiplied by MaterialE, so summing A over all elements gives the
        ''' modulus-weighted area that CalcPropCalculate later divides by the base modulus.
        ''' </summary>
        Public A As Double
        Public y As Double
        Public Ay As Double
        ''' <summary>
        ''' A times y squared. Adding Ixx to it gives the element's inertia about the horizontal
        ''' axis through the origin.
        ''' </summary>
        Public Ayy As Double
        Public Ixx As Double
        ''' <summary>
        ''' Centroid abscissa for a triangle; the bar position itself for a rebar.
        ''' </summary>
        Public x As Double
        Public Ax As Double
        Public Axx As Double
        Public Iyy As Double
        ''' <summary>
        ''' A times x times y. Paired with Ixy, it gives the element's product of inertia about the
        ''' origin.
        ''' </summary>
        Public Axy As Double
        Public Ixy As Double

        Public Function Initialize() As Boolean
            Dim I As Integer

            ' All four slots are initialized, so slot 0 holds zeros even though only slots 1 to 3
            ' receive vertices.
            ReDim Point(3)
            For I = 0 To 3
                Point(I).Initialize()
            Next I
            MIndex = 0
            MaterialE = 0.0#
            MaterialG = 0.0#
            A = 0.0#
            y = 0.0#
            Ay = 0.0#
            Ayy = 0.0#
            Ixx = 0.0#
            x = 0.0#
            Ax = 0.0#
            Axx = 0.0#
            Iyy = 0.0#
            Axy = 0.0#
            Ixy = 0.0#

            Return True
        End Function

        Public Function Clone() As S_CalcPropTriangle
            Dim c As S_CalcPropTriangle

            Dim I As Integer
            ' A fresh array is allocated for the clone instead of sharing the source's array. The
            ' source's Point must have four slots, or Point(I) throws.
            ReDim c.Point(3)
            For I = 0 To 3
                c.Point(I) = Point(I).Clone()
            Next I
            c.MIndex = MIndex
            c.MaterialE = MaterialE
            c.MaterialG = MaterialG
            c.A = A
            c.y = y
            c.Ay = Ay
            c.Ayy = Ayy
            c.Ixx = Ixx
            c.x = x
            c.Ax = Ax
            c.Axx = Axx
            c.Iyy = Iyy
            c.Axy = Axy
            c.Ixy = Ixy

            Return c
        End Function

    End Structure

    ''' <summary>
    ''' Accumulator for the whole section. Triangle and Rebar are 1-based lists whose lengths are
    ''' NumberTriangles and NumberRebars. Most of the remaining fields are results written by
    ''' CalcPropCalculate, CalcPropShearArea and CalcPropZ, with areas and inertias already divided
    ''' by the base modulus.
    ''' </summary>
    Friend Structure S_CalcProp

        Public NumberTriangles As Integer
        Public Triangle() As S_CalcPropTriangle
        ''' <summary>
        ''' Counts the negative compensating entries as well as the bars, so it can exceed the
        ''' number of input rebars.
        ''' </summary>
        Public NumberRebars As Integer
        Public Rebar() As S_CalcPropTriangle

        Public Area As Double
        Public AreaForUnitWeight As Double
        ''' <summary>
        ''' Shear areas from CalcPropShearArea. They stay zero when that step is skipped or its
        ''' integral is not positive, and they are never larger than Area.
        ''' </summary>
        Public As2 As Double
        Public As3 As Double
        Public Torsion As Double ' = J
        ''' <summary>
        ''' I33 is about the horizontal axis through the centroid, built from vertical distances.
        ''' I22 is about the vertical axis and I23 is the sign-reversed product of inertia.
        ''' </summary>
        Public I33 As Double
        Public I22 As Double
        Public I23 As Double
        ''' <summary>
        ''' Radius of gyration, the square root of the matching inertia divided by Area.
        ''' </summary>
        Public r33 As Double
        Public r22 As Double
        ''' <summary>
        ''' Elastic section moduli, the inertia divided by the distance from the centroid to each
        ''' extreme face of the extent.
        ''' </summary>
        Public S33Pos As Double
        Public S33Neg As Double
        Public S22Pos As Double
        Public S22Neg As Double
        Public Z33 As Double
        Public Z22 As Double
        ''' <summary>
        ''' Centroid in the shifted frame, measured from the minimum x and y that CalcFrameProp
        ''' subtracted.
        ''' </summary>
        Public xbar As Double
        Public ybar As Double
        ''' <summary>
        ''' Plastic neutral axis positions from CalcPropZ, in the same shifted frame.
        ''' </summary>
        Public xpna As Double
        Public ypna As Double
        ''' <summary>
        ''' Centroid offsets from the mid-point of the extent. t3off is positive when the centroid
        ''' is above mid-height, and t2off is positive when it lies left of mid-width.
        ''' </summary>
        Public t3off As Double
        Public t2off As Double
        Public t3offPlastic As Double
        Public t2offPlastic As Double
        Public t3offShearCenter As Double
        Public t2offShearCenter As Double
        Public Cw As Double

        Public Function Initialize() As Boolean
            Dim I As Integer
            NumberTriangles = 0
            ' With the count at zero, ReDim creates only the placeholder at index 0. Real
            ' triangles start at 1 and are appended with ReDim Preserve in CalcPropAddTriangle.
            ReDim Triangle(NumberTriangles)
            For I = 0 To NumberTriangles
                Triangle(I).Initialize()
            Next I

            NumberRebars = 0
            ' Same placeholder scheme for rebars. CalcPropAddRebar appends from index 1.
            ReDim Rebar(NumberRebars)
            For I = 0 To NumberRebars
                Rebar(I).Initialize()
            Next I

            Area = 0.0#
            AreaForUnitWeight = 0.0#
            As2 = 0.0#
            As3 = 0.0#
            Torsion = 0.0#
            I33 = 0.0#
            I22 = 0.0#
            I23 = 0.0#
            r33 = 0.0#
            r22 = 0.0#
            S33Pos = 0.0#
            S33Neg = 0.0#
            S22Pos = 0.0#
            S22Neg = 0.0#
            Z33 = 0.0#
            Z22 = 0.0#
            xbar = 0.0#
            ybar = 0.0#
            xpna = 0.0#
            ypna = 0.0#
            t3off = 0.0#
            t2off = 0.0#
            t3offPlastic = 0.0#
            t2offPlastic = 0.0#
            t3offShearCenter = 0.0#
            t2offShearCenter = 0.0#
            Cw = 0.0#

            Return True
        End Function

        Public Function Clone() As S_CalcProp
            Dim c As S_CalcProp

            Dim I As Integer
            c.NumberTriangles = NumberTriangles
            ' The copy loops up to the counts, so the source arrays must hold at least
            ' NumberTriangles and NumberRebars slots. They do when entries are only added through
            ' the Add routines.
            ReDim c.Triangle(c.NumberTriangles)
            For I = 0 To c.NumberTriangles
                c.Triangle(I) = Triangle(I).Clone()
            Next I

            c.NumberRebars = NumberRebars
            ReDim c.Rebar(c.NumberRebars)
            For I = 0 To c.NumberRebars
                c.Rebar(I) = Rebar(I).Clone()
            Next I

            c.Area = Area
            c.AreaForUnitWeight = AreaForUnitWeight
            c.As2 = As2
            c.As3 = As3
            c.Torsion = Torsion
            c.I33 = I33
            c.I22 = I22
            c.I23 = I23
            c.r33 = r33
            c.r22 = r22
            c.S33Pos = S33Pos
            c.S33Neg = S33Neg
            c.S22Pos = S22Pos
            c.S22Neg = S22Neg
            c.Z33 = Z33
            c.Z22 = Z22
            c.xbar = xbar
            c.ybar = ybar
            c.xpna = xpna
            c.ypna = ypna
            c.t3off = t3off
            c.t2off = t2off
            c.t3offPlastic = t3offPlastic
            c.t2offPlastic = t2offPlastic
            c.t3offShearCenter = t3offShearCenter
            c.t2offShearCenter = t2offShearCenter
            c.Cw = Cw

            Return c
        End Function

    End Structure

    ''' <summary>
    ''' Three vertex indices of one triangle returned by modPolygonXY.MakeTrianglesForPoly. They
    ''' index into the polygon's Points collection.
    ''' </summary>
    Friend Structure TYTriangles
        Public j1 As Integer
        Public j2 As Integer
        Public j3 As Integer

        Public Function Clone() As TYTriangles
            Dim c As TYTriangles
            c.j1 = j1
            c.j2 = j2
            c.j3 = j3
            Return c
        End Function

        Public Function Initialize() As Boolean
            j1 = 0
            j2 = 0
            j3 = 0
            Return True
        End Function

    End Structure
#End Region

#Region " Data Functions "
    ''' <summary>
    ''' Entry point. It shifts the input, builds the triangles and rebar entries, runs
    ''' CalcPropCalculate, and copies the results into Properties. Each polygon in PolygonList has
    ''' CalculatedArea overwritten with its geometric area, and CalcPropCalculate reads it back for
    ''' AreaForUnitWeight. When the pipe diameter, thickness and pipe G are all positive, a
    ''' generated pipe mesh replaces the polygons in the torsion step. The function returns False
    ''' only when an exception reaches its own Try block.
    ''' </summary>
    Friend Function CalcFrameProp( _
                                ByVal BaseMaterialE As Double, ByVal BaseMaterialG As Double, ByVal BaseMaterialUnitWeight As Double, _
                                ByRef PolygonList As List(Of cPropCalcPoly), ByRef RebarList As List(Of cPropCalcRebar), _
                                ByRef Properties As cPropCalcResult, _
                                ByVal MinimumSectionThickness As Double, _
                                ByVal ShearAreaCalculationNeeded As Boolean, ByVal TorsionCalculationNeeded As Boolean, _
                                ByVal PipeMaterialG As Double, ByVal PipeFillMaterialG As Double, _
                                ByVal PipeDiameter As Double, ByVal PipeThickness As Double, _
                                Optional ByVal TorsionLengthTolerance As Double = 0.0# _
                                ) As Boolean

        ' A zero or negative tolerance, including the default, becomes 0.001 times the length
        ' factor cDisplayUnit gives for an inch. The value is only used as the mesh tolerance in
        ' the torsion step.
        If TorsionLengthTolerance <= 0.0# Then
            TorsionLengthTolerance = 0.001 * cDisplayUnit.LengthFactorUnitToDB(cUnits.eLength.inch)
        End If

        Dim OneCalcProp As S_CalcProp
        Dim OnePolygon As cPropCalcPoly
        Dim OneRebar As cPropCalcRebar
        Dim NumberTriangles As Integer
        Dim MyTriangle() As TYTriangles
        Dim y0 As Double
        Dim z0 As Double
        Dim ThisPolygon As cPropCalcPoly
        Dim ThisPoint As cPropCalcPolyPoint
        Dim ThisRebar As cPropCalcRebar
        Dim MyPoly As cPropCalcPoly
        Dim MyPoint As cPropCalcPolyPoint
        Dim I As Integer
        Dim MyRebar As cPropCalcRebar

        Try

            'get offset
            y0 = 1.0E+30
            ' Both minima start at 1e30 so that any real coordinate replaces them. y0 collects the
            ' smallest X and z0 the smallest Y. With both lists empty they keep 1e30, nothing is
            ' added, and CalcPropCalculate then finds zero area.
            z0 = 1.0E+30
            'do polygons
            For Each ThisPolygon In PolygonList
                For Each ThisPoint In ThisPolygon.Points
                    If ThisPoint.X < y0 Then y0 = ThisPoint.X
                    If ThisPoint.Y < z0 Then z0 = ThisPoint.Y
                Next ThisPoint
            Next ThisPolygon
            'do rebars
            For Each ThisRebar In RebarList
                ' Rebars take part in the minimum, including those CalcPropAddRebar later rejects
                ' for non-positive area. This keeps a bar lying outside every polygon at a
                ' non-negative coordinate, which the Add routines require.
                If ThisRebar.X < y0 Then y0 = ThisRebar.X
                If ThisRebar.Y < z0 Then z0 = ThisRebar.Y
            Next ThisRebar

            ' Starts with only the index-0 placeholders; the Add routines append from index 1.
            OneCalcProp.Initialize()

            'do polygons
            For Each MyPoly In PolygonList
                ' CalculatedArea is rebuilt from zero on every call. It is kept on the caller's
                ' polygon rather than on the shifted clone, because CalcPropCalculate reads it
                ' back from PolygonList.
                MyPoly.CalculatedArea = 0.0#
                ' The shift is applied to the clone's points, and the triangulation and every
                ' stored triangle vertex come from those shifted points.
                OnePolygon = MyPoly.Clone()
                For Each MyPoint In OnePolygon.Points
                    ' Subtracting the minima makes every coordinate zero or more, which
                    ' CalcPropAddTriangle checks. Example: a point at (-2, 5) with y0 = -2 and z0
                    ' = 1 becomes (0, 4).
                    MyPoint.X = MyPoint.X - y0
                    MyPoint.Y = MyPoint.Y - z0
                Next MyPoint
                'create triangles for polygon
                modPolygonXY.MakeTrianglesForPoly( _
                    OnePolygon, _
                    NumberTriangles, _
                    MyTriangle)
                'add triangles
                For I = 1 To NumberTriangles
                    ' MakeTrianglesForPoly fills NumberTriangles and MyTriangle, which is read
                    ' here from index 1. Each triangle is appended to OneCalcProp with the
                    ' polygon's E and G.
                    CalcPropAddTriangle( _
                        OneCalcProp, _
                        OnePolygon, _
                        MyTriangle(I).j1, _
                        MyTriangle(I).j2, _
                        MyTriangle(I).j3)
                    ' The last triangle holds A = E times its geometric area, so A / E recovers
                    ' the geometric area. A polygon whose E is zero or negative keeps
                    ' CalculatedArea at zero and so also drops out of AreaForUnitWeight. Example:
                    ' a 2 × 3 rectangle split into two triangles with E = 200 gives A = 600 for
                    ' each, adding 3 + 3 = 6.
                    If OneCalcProp.Triangle(OneCalcProp.NumberTriangles).MaterialE > 0.0# Then
                        With OneCalcProp.Triangle(OneCalcProp.NumberTriangles)
                            MyPoly.CalculatedArea = MyPoly.CalculatedArea + _
                                (.A / .MaterialE)
                        End With
                    End If
                Next I
            Next MyPoly

            'do rebars
            For Each MyRebar In RebarList
                ' The rebar is cloned and shifted by the same minima, so bars and triangles share
                ' one frame. CalcPropAddRebar only checks triangles already present for overlap,
                ' which is why all polygons are added before any rebar.
                OneRebar = MyRebar.Clone()
                ' translate rebar points
                OneRebar.X = OneRebar.X - y0
                OneRebar.Y = OneRebar.Y - z0
                CalcPropAddRebar(OneCalcProp, OneRebar)
            Next MyRebar

            'Do calculations and update Kept section info
            CalcPropCalculate(PolygonList, OneCalcProp, BaseMaterialE, BaseMaterialG, BaseMaterialUnitWeight, _
                MinimumSectionThickness, TorsionLengthTolerance, ShearAreaCalculationNeeded, TorsionCalculationNeeded, _
                PipeMaterialG, PipeFillMaterialG, PipeDiameter, PipeThickness)
            ' Results are copied into the caller's cPropCalcResult. The centroid and plastic
            ' neutral axis coordinates stay in the local OneCalcProp and are dropped on return.
            With Properties
                .Area = OneCalcProp.Area
                .AreaForUnitWeight = OneCalcProp.AreaForUnitWeight
                .As2 = OneCalcProp.As2
                .As3 = OneCalcProp.As3
                .Torsion = OneCalcProp.Torsion
                .I22 = OneCalcProp.I22
                .I33 = OneCalcProp.I33
                .I23 = OneCalcProp.I23
                'From now on is extra
                GetSectionPrincipalInertias(.I33, .I22, .I23, .Imax, .Imin, .MajorAlpha)
                .S33Pos = OneCalcProp.S33Pos
                .S33Neg = OneCalcProp.S33Neg
                .S22Pos = OneCalcProp.S22Pos
                .S22Neg = OneCalcProp.S22Neg
                .Z22 = OneCalcProp.Z22
                .Z33 = OneCalcProp.Z33
                .R22 = OneCalcProp.r22
                .R33 = OneCalcProp.r33
                .t2Off = OneCalcProp.t2off
                .t3Off = OneCalcProp.t3off
                .t2OffPlastic = OneCalcProp.t2offPlastic
                .t3OffPlastic = OneCalcProp.t3offPlastic
            End With

            Return True

        Catch ex As Exception
            ' Values already copied into Properties before an exception are not reset.
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Appends one triangle as modulus-weighted area, centroid, centroidal inertias and moments
    ''' about the origin, looking up its vertices by index in the shifted polygon. It returns False
    ''' without appending when any vertex has a negative coordinate.
    ''' </summary>
    Private Function CalcPropAddTriangle( _
                 ByRef OneCalcProp As S_CalcProp, _
                 ByVal OnePolygon As cPropCalcPoly, _
                 ByVal Point1 As Integer, ByVal Point2 As Integer, ByVal Point3 As Integer _
                   ) As Boolean
        Dim xt As Double
        Dim xt1 As Double
        Dim xt2 As Double
        Dim xt3 As Double
        Dim yt As Double
        Dim yt1 As Double
        Dim yt2 As Double
        Dim yt3 As Double
        Dim Eb As Double

        xt1 = OnePolygon.Points(Point1).X
        yt1 = OnePolygon.Points(Point1).Y
        xt2 = OnePolygon.Points(Point2).X
        yt2 = OnePolygon.Points(Point2).Y
        xt3 = OnePolygon.Points(Point3).X
        yt3 = OnePolygon.Points(Point3).Y
        'don't allow negative coordinates
        If xt1 < 0.0# Then Return False
        If yt1 < 0.0# Then Return False
        If xt2 < 0.0# Then Return False
        If yt2 < 0.0# Then Return False
        If xt3 < 0.0# Then Return False
        If yt3 < 0.0# Then Return False

        Try
            ' Grows the list by one with ReDim Preserve. Initialize then allocates the new slot's
            ' four-point array before vertices 1 to 3 are written.
            OneCalcProp.NumberTriangles = OneCalcProp.NumberTriangles + 1
            ReDim Preserve OneCalcProp.Triangle(OneCalcProp.NumberTriangles)
            OneCalcProp.Triangle(OneCalcProp.NumberTriangles).Initialize()

            With OneCalcProp.Triangle(OneCalcProp.NumberTriangles)
                'Coordinates
                .Point(1).x = xt1
                .Point(1).y = yt1
                .Point(2).x = xt2
                .Point(2).y = yt2
                .Point(3).x = xt3
                .Point(3).y = yt3
                'MaterialE and G
                .MaterialE = OnePolygon.MaterialE
                .MaterialG = OnePolygon.MaterialG
                'A
                Eb = .MaterialE
                ' Shoelace formula, made positive by Abs so vertex order does not matter, then
                ' scaled by E. Example: (0,0), (3,0), (0,3) with E = 1 gives |0 − 3·(0 − 3) + 0| /
                ' 2 = 4.5.
                .A = Eb * Math.Abs(xt1 * (yt2 - yt3) - xt2 * (yt1 - yt3) + xt3 * (yt1 - yt2)) / 2.0#
                'Centroid
                .x = (xt1 + xt2 + xt3) / 3.0#
                .y = (yt1 + yt2 + yt3) / 3.0#
                'Inertia about Centroid
                xt = xt1 - .x : yt = yt1 - .y
                xt2 = xt2 - .x : yt2 = yt2 - .y
                xt3 = xt3 - .x : yt3 = yt3 - .y
                ' Ixx uses vertical offsets, so it is about the horizontal centroidal axis and
                ' feeds I33. The moments Ay through Axy set below are about the origin.
                ' CalcPropCalculate pairs Ayy with Ixx, Axx with Iyy and Axy with Ixy to apply the
                ' parallel-axis theorem.
                .Ixx = .A / 12.0# * (yt ^ 2.0# + yt2 ^ 2.0# + yt3 ^ 2.0#)
                .Iyy = .A / 12.0# * (xt ^ 2.0# + xt2 ^ 2.0# + xt3 ^ 2.0#)
                .Ixy = .A / 12.0# * (xt * yt + xt2 * yt2 + xt3 * yt3)
                'AY
                .Ay = .A * .y
                'AYY
                .Ayy = .Ay * .y
                'AX
                .Ax = .A * .x
                'AXX
                .Axx = .Ax * .x
                'AXY
                .Axy = .Ax * .y
            End With


            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Appends a rebar as a concentrated area at its shifted position, weighted by its own E and
    ''' given the inertia of a solid circle of the same area. When the bar centre lies in a triangle
    ''' already added, a second entry is appended at the same point with the host triangle's E and
    ''' negative area, so the host material the bar displaces is not counted twice. Negative
    ''' coordinates or a non-positive area return False before anything changes.
    ''' </summary>
    Private Function CalcPropAddRebar( _
                ByRef OneCalcProp As S_CalcProp, _
                     ByVal OneRebar As cPropCalcRebar _
                   ) As Boolean
        Dim R1 As Double
        Dim Eb As Double
        Dim xc As Double
        Dim yc As Double
        Dim x1 As Double
        Dim y1 As Double
        Dim x2 As Double
        Dim y2 As Double
        Dim x3 As Double
        Dim y3 As Double
        Dim isoverlap As Integer
        Dim I As Integer

        If OneRebar.X < 0.0# Then Return False
        If OneRebar.Y < 0.0# Then Return False
        If OneRebar.Area <= 0.0# Then Return False

        Try

            ' Same append pattern as for triangles. The new slot's Point array is allocated by
            ' Initialize but never filled for a rebar.
            OneCalcProp.NumberRebars = OneCalcProp.NumberRebars + 1
            ReDim Preserve OneCalcProp.Rebar(OneCalcProp.NumberRebars)
            OneCalcProp.Rebar(OneCalcProp.NumberRebars).Initialize()

            With OneCalcProp.Rebar(OneCalcProp.NumberRebars)
                'Coordinates
                .x = OneRebar.X
                .y = OneRebar.Y

                'MaterialE and G
                .MaterialE = OneRebar.MaterialE
                .MaterialG = OneRebar.MaterialG
                'A
                Eb = .MaterialE
                'need the area to be in E
                .A = Eb * OneRebar.Area
                'Inertia
                R1 = Math.Sqrt(OneRebar.Area / Math.PI)
                ' Inertia of a solid circle of equal area about its own centre, in E like the area
                ' above. Example: Area = π gives R1 = 1 and Ixx = Eb * π / 4.
                .Ixx = Eb * Math.PI * R1 ^ 4.0# / 4.0#
                .Iyy = .Ixx
                .Ixy = 0.0#
                'AY
                .Ay = .A * .y
                'AYY
                .Ayy = .Ay * .y
                'AX
                .Ax = .A * .x
                'AXX
                .Axx = .Ax * .x
                'AXY
                .Axy = .Ax * .y
            End With
            'check overlap
            isoverlap = 0
            ' Only triangles already in OneCalcProp are tested, and the first one for which
            ' FindPointInTriangleXY reports True with zero tolerance supplies the host material.
            xc = OneCalcProp.Rebar(OneCalcProp.NumberRebars).x
            yc = OneCalcProp.Rebar(OneCalcProp.NumberRebars).y
            For I = 1 To OneCalcProp.NumberTriangles
                x1 = OneCalcProp.Triangle(I).Point(1).x
                y1 = OneCalcProp.Triangle(I).Point(1).y
                x2 = OneCalcProp.Triangle(I).Point(2).x
                y2 = OneCalcProp.Triangle(I).Point(2).y
                x3 = OneCalcProp.Triangle(I).Point(3).x
                y3 = OneCalcProp.Triangle(I).Point(3).y
                If modPolygonXY.FindPointInTriangleXY(xc, yc, _
                                    x1, y1, x2, y2, x3, y3, _
                                    0.0#) = True Then
                    isoverlap = I
                    Exit For
                End If
            Next I
            ' The compensating entry makes the bar's net contribution (E_bar − E_host) times its
            ' area. Example: a bar of area 1 with E = 200 inside material with E = 30 adds 200 and
            ' −30, a net 170.
            If isoverlap > 0 Then
                OneCalcProp.NumberRebars = OneCalcProp.NumberRebars + 1
                ReDim Preserve OneCalcProp.Rebar(OneCalcProp.NumberRebars)
                OneCalcProp.Rebar(OneCalcProp.NumberRebars).Initialize()

                With OneCalcProp.Rebar(OneCalcProp.NumberRebars)
                    'Coordinates
                    .x = OneRebar.X
                    .y = OneRebar.Y

                    'MaterialE and G
                    .MaterialE = OneCalcProp.Triangle(isoverlap).MaterialE
                    .MaterialG = OneCalcProp.Triangle(isoverlap).MaterialG
                    'A
                    Eb = .MaterialE
                    'need the area to be in E
                    .A = -Eb * OneRebar.Area
                    'Inertia
                    R1 = Math.Sqrt(OneRebar.Area / Math.PI)
                    ' The circle inertia is negated as well, so the net inertia also uses the
                    ' modulus difference.
                    .Ixx = -Eb * (Math.PI * R1 ^ 4.0#) / 4.0#
                    .Iyy = .Ixx
                    .Ixy = 0.0#
                    'AY
                    .Ay = .A * .y
                    'AYY
                    .Ayy = .Ay * .y
                    'AX
                    .Ax = .A * .x
                    'AXX
                    .Axx = .Ax * .x
                    'AXY
                    .Axy = .Ax * .y
                End With

            End If

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Sums every triangle and rebar term, divides by BaseMaterialE to express the section in
    ''' base-material units, and derives the area, centroid, centroidal inertias, radii of gyration
    ''' and section moduli. It then runs the optional shear-area step, always runs the
    ''' plastic-modulus step, and runs the optional torsion step. Finally it forms AreaForUnitWeight
    ''' from each polygon's CalculatedArea. It returns False before setting any result when the
    ''' total area is zero, no extent was found, or a coordinate is negative.
    ''' </summary>
    Private Function CalcPropCalculate(ByRef PolygonList As List(Of cPropCalcPoly), _
                                       ByRef OneCalcProp As S_CalcProp, _
                                        ByVal BaseMaterialE As Double, ByVal BaseMaterialG As Double, ByVal BaseMaterialUnitWeight As Double, _
                                       ByVal MinimumSectionThickness As Double, ByVal TorsionLengthTolerance As Double, _
                                       ByVal ShearAreaCalculationNeeded As Boolean, ByVal TorsionCalculationNeeded As Boolean, ByVal PipeMaterialG As Double, _
                                       ByVal PipeFillMaterialG As Double, ByVal PipeDiameter As Double, ByVal PipeThickness As Double) As Boolean

        Dim I As Integer
        Dim J As Integer
        Dim ymax As Double
        Dim ymin As Double
        Dim zmax As Double
        Dim zmin As Double
        Dim A As Double
        Dim dumym As Double
        Dim dumzm As Double
        Dim dumIym As Double
        Dim dumIzm As Double
        Dim dumIym2 As Double
        Dim dumIyzm As Double
        Dim dumAxym As Double
        Dim dumIxym As Double

        Dim OneCalcPolygon As cPropCalcPoly


        ' ymin and ymax track the horizontal x extent; zmin and zmax track the vertical y extent.
        ' They start at opposite extremes so the first element sets them. Starting ymax and zmax
        ' at −1 relies on the shifted coordinates being non-negative.
        ymax = -1.0#
        zmax = -1.0#
        ymin = 1.0E+30
        zmin = 1.0E+30

        A = 0.0#
        dumym = 0.0#
        dumIym = 0.0#
        dumIym2 = 0.0#
        dumzm = 0.0#
        dumIzm = 0.0#
        dumIyzm = 0.0#
        dumAxym = 0.0#
        dumIxym = 0.0#

        Try
            'do triangles
            For I = 1 To OneCalcProp.NumberTriangles
                With OneCalcProp.Triangle(I)
                    A = A + .A
                    dumym = dumym + .Ay
                    dumIym = dumIym + .Ayy
                    dumIym2 = dumIym2 + .Ixx
                    dumzm = dumzm + .Ax
                    dumIzm = dumIzm + .Axx
                    dumIyzm = dumIyzm + .Iyy
                    dumAxym = dumAxym + .Axy
                    dumIxym = dumIxym + .Ixy
                    For J = 1 To 3
                        If .Point(J).x < ymin Then ymin = .Point(J).x
                        If .Point(J).x > ymax Then ymax = .Point(J).x
                        If .Point(J).y < zmin Then zmin = .Point(J).y
                        If .Point(J).y > zmax Then zmax = .Point(J).y
                    Next J
                End With
            Next I
            'do rebars
            For I = 1 To OneCalcProp.NumberRebars
                With OneCalcProp.Rebar(I)
                    A = A + .A
                    dumym = dumym + .Ay
                    dumIym = dumIym + .Ayy
                    dumIym2 = dumIym2 + .Ixx
                    dumzm = dumzm + .Ax
                    dumIzm = dumIzm + .Axx
                    dumIyzm = dumIyzm + .Iyy
                    dumAxym = dumAxym + .Axy
                    dumIxym = dumIxym + .Ixy
                    If .x < ymin Then ymin = .x
                    If .x > ymax Then ymax = .x
                    If .y < zmin Then zmin = .y
                    If .y > zmax Then zmax = .y
                End With
            Next I

            ' A zero total, which covers the case of no elements at all, stops the calculation
            ' here.
            If A = 0.0# Then Return False ' nothing
            If ymin > ymax Then Return False ' nothing
            If zmin > zmax Then Return False ' nothing
            If ymin < 0.0# Or zmin < 0.0# Then Return False ' negative coordinates??

            With OneCalcProp
                'get all properties here

                'scale to base material
                A = A / BaseMaterialE
                dumym = dumym / BaseMaterialE
                dumIym = dumIym / BaseMaterialE
                dumIym2 = dumIym2 / BaseMaterialE
                dumzm = dumzm / BaseMaterialE
                dumIzm = dumIzm / BaseMaterialE
                dumIyzm = dumIyzm / BaseMaterialE
                dumAxym = dumAxym / BaseMaterialE
                dumIxym = dumIxym / BaseMaterialE

                'Area, I, y, and z
                OneCalcProp.Area = A
                ' ybar = ΣAy / A. t3off equals ybar minus half the height whenever zmin is zero,
                ' which the shift in CalcFrameProp normally arranges.
                OneCalcProp.ybar = dumym / A
                OneCalcProp.t3off = OneCalcProp.ybar - 0.5 * (zmax - zmin)
                ' Parallel-axis theorem about the centroid: I33 = ΣAyy + ΣIxx − A·ybar². Example:
                ' the single 3 × 3 right triangle with E equal to the base gives 4.5 + 2.25 − 4.5
                ' × 1 = 2.25.
                OneCalcProp.I33 = dumIym + dumIym2 - A * OneCalcProp.ybar ^ 2.0#
                OneCalcProp.r33 = Math.Sqrt(OneCalcProp.I33 / OneCalcProp.Area)
                ' The positive face is zmax − zmin − ybar above the centroid and the negative face
                ' ybar below it, again measuring from a zero zmin. Example: a 2-wide, 4-high
                ' rectangle has I33 = 32/3 and both moduli equal 16/3.
                OneCalcProp.S33Pos = OneCalcProp.I33 / (zmax - zmin - OneCalcProp.ybar)
                OneCalcProp.S33Neg = OneCalcProp.I33 / OneCalcProp.ybar
                OneCalcProp.xbar = dumzm / A
                OneCalcProp.t2off = 0.5 * (ymax - ymin) - OneCalcProp.xbar
                OneCalcProp.I22 = dumIzm + dumIyzm - A * OneCalcProp.xbar ^ 2.0#
                OneCalcProp.r22 = Math.Sqrt(OneCalcProp.I22 / OneCalcProp.Area)
                ' In the 22 direction the positive face is the left side, at distance xbar, and
                ' the negative face is the right side. This is the reverse of the 33 direction and
                ' matches t2off being half the width minus xbar.
                OneCalcProp.S22Pos = OneCalcProp.I22 / OneCalcProp.xbar
                OneCalcProp.S22Neg = OneCalcProp.I22 / (ymax - ymin - OneCalcProp.xbar)
                ' I23 is stored as the negative of the centroidal product of inertia ΣAxy + ΣIxy −
                ' A·xbar·ybar, and GetSectionPrincipalInertias uses it with that sign. For the 3 ×
                ' 3 triangle: 4.5 − 1.125 − 4.5 = −1.125, which is stored as 1.125.
                OneCalcProp.I23 = -(dumAxym + dumIxym - A * OneCalcProp.xbar * OneCalcProp.ybar)

                'shear area
                If ShearAreaCalculationNeeded Then
                    CalcPropShearArea(OneCalcProp, ymin, ymax, zmin, zmax, BaseMaterialE)
                End If

                'z
                CalcPropZ(OneCalcProp, ymin, ymax, zmin, zmax, BaseMaterialE)

                'torsion
                If TorsionCalculationNeeded Then
                    ' Torsion meshes the polygons, or builds a pipe mesh, instead of using the
                    ' triangles in OneCalcProp. It writes J into OneCalcProp.Torsion.
                    CalcPropTorsion(PolygonList, OneCalcProp, BaseMaterialG, MinimumSectionThickness, _
                        TorsionLengthTolerance, PipeMaterialG, PipeFillMaterialG, PipeDiameter, PipeThickness)
                End If

            End With

            'Do unit weight
            OneCalcProp.AreaForUnitWeight = 0.0#

            ' AreaForUnitWeight = Σ(geometric polygon area × unit weight) /
            ' BaseMaterialUnitWeight, forced to zero when the base unit weight is zero. Rebars do
            ' not contribute. Example: polygons of area 6 at weight 150 and area 2 at weight 75,
            ' with base weight 75, give (900 + 150) / 75 = 14.
            For Each OneCalcPolygon In PolygonList
                OneCalcProp.AreaForUnitWeight = OneCalcProp.AreaForUnitWeight + _
                    OneCalcPolygon.CalculatedArea * OneCalcPolygon.MaterialUnitWeight
            Next OneCalcPolygon

            If BaseMaterialUnitWeight = 0.0# Then
                OneCalcProp.AreaForUnitWeight = 0.0#
            Else
                OneCalcProp.AreaForUnitWeight = OneCalcProp.AreaForUnitWeight / BaseMaterialUnitWeight
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Estimates the shear areas by slicing the section into 100 equal strips and clipping every
    ''' triangle to each strip. Each clip gives a modulus-weighted area Al and a centroid YL, and
    ''' the method then sums Q²/b over the depth: As = I²·E_base / Σ(Q²·2Δ/b). Pass 1 stacks strips
    ''' in y and gives As2 from I33; pass 2 stacks them in x and gives As3 from I22. xmin and xmax
    ''' are the horizontal extent and ymin and ymax the vertical one, as CalcPropCalculate passes
    ''' them.
    ''' </summary>
    Private Function CalcPropShearArea(ByRef OneCalcProp As S_CalcProp, ByVal xmin As Double, ByVal xmax As Double, _
                                       ByVal ymin As Double, ByVal ymax As Double, ByVal BaseMaterialE As Double) As Boolean

        Dim I As Integer
        Dim J As Integer
        Dim K As Integer
        Dim index As Integer
        Dim NumberCutLines As Integer = 100
        Dim Al(,) As Double
        Dim YL(,) As Double
        Dim TriCoord(,) As Double
        Dim RebarCoord() As Double
        Dim RebarDone() As Boolean
        Dim MyPoint() As S_CalcPropPoint
        Dim NumberPoints As Integer
        Dim MyLength As Double
        Dim DeltaY1 As Double
        Dim DeltaY3 As Double
        Dim LowerY As Double
        Dim UpperY As Double
        Dim ypna As Double
        Dim LineX1 As Double
        Dim LineY1 As Double
        Dim LineX2 As Double
        Dim LineY2 As Double
        Dim EdgeX1 As Double
        Dim EdgeY1 As Double
        Dim EdgeX2 As Double
        Dim EdgeY2 As Double
        Dim IntRatio As Double
        Dim IntRatio2 As Double
        Dim Alme As Double
        Dim X1 As Double
        Dim Y1 As Double
        Dim X2 As Double
        Dim Y2 As Double
        Dim X3 As Double
        Dim Y3 As Double
        Dim DeltaA1 As Double
        Dim DeltaA2 As Double
        Dim DeltaA3 As Double
        Dim Yc1 As Double
        Dim Yc2 As Double
        Dim Yc3 As Double
        Dim SumArea As Double
        Dim Shear As Double
        Dim FirstMoment As Double
        Dim YBJO As Double
        Dim WidthSum As Double
        Dim Width As Double
        Dim MySpecialTol As Double
        Dim MyTol As Double

        ' Both tolerances scale with the length factor for an inch. MySpecialTol is the distance
        ' for merging coincident points, and MyTol is an area threshold (length squared) for
        ' discarding degenerate pieces.
        MySpecialTol = 1.0E-20 * cDisplayUnit.LengthFactorUnitToDB(cUnits.eLength.inch)
        MyTol = 1.0E-20 * cDisplayUnit.LengthFactorUnitToDB(cUnits.eLength.inch) ^ 2.0#

        Try
            ' Al and YL have one row per element, triangles first and rebars after them at row
            ' NumberTriangles + K, and one column per strip 1 to 100. TriCoord and RebarCoord hold
            ' only the coordinate along the slicing direction.
            ReDim Al(OneCalcProp.NumberTriangles + OneCalcProp.NumberRebars, NumberCutLines)
            ReDim YL(OneCalcProp.NumberTriangles + OneCalcProp.NumberRebars, NumberCutLines)
            ReDim TriCoord(OneCalcProp.NumberTriangles, 3)
            ReDim RebarCoord(OneCalcProp.NumberRebars)
            ReDim RebarDone(OneCalcProp.NumberRebars)
            ' Ten slots are enough: one triangle yields at most three vertices plus six edge
            ' crossings, two cut lines on each of three edges.
            ReDim MyPoint(10)

            'hit each direction 33 then 22
            For I = 1 To 2

                'reset arrays
                For J = 0 To OneCalcProp.NumberTriangles + OneCalcProp.NumberRebars
                    For K = 0 To NumberCutLines
                        Al(J, K) = 0.0#
                        YL(J, K) = 0.0#
                    Next K
                Next J
                ' RebarDone makes each bar count only in the first strip that holds it, because a
                ' bar exactly on a strip boundary passes both neighbouring strips' range tests.
                For J = 0 To OneCalcProp.NumberRebars
                    RebarDone(J) = False
                Next J

                'set variables depending on 33 or 22
                If I = 1 Then
                    'get y dir stuff
                    MyLength = ymax - ymin
                    ' Strip thickness DeltaY1 is one hundredth of the extent. LowerY and UpperY
                    ' start one strip below the minimum, so the first move puts strip 1 at [min,
                    ' min + DeltaY1]. Example: a height of 10 gives strips of 0.1, with strip J
                    ' spanning (J − 1)·0.1 to J·0.1 above the minimum.
                    DeltaY3 = MyLength / 500000.0#
                    DeltaY1 = MyLength / NumberCutLines
                    LowerY = ymin - DeltaY1
                    UpperY = ymin
                    ypna = OneCalcProp.ybar
                    'cut lines run across the whole section
                    LineX1 = xmin - 1.0# * (xmax - xmin)
                    LineX2 = xmax + 1.0# * (xmax - xmin)

                    'Store triangle and rebar coordinates
                    For J = 1 To OneCalcProp.NumberTriangles
                        For K = 1 To 3
                            TriCoord(J, K) = OneCalcProp.Triangle(J).Point(K).y
                        Next K
                    Next J

                    For J = 1 To OneCalcProp.NumberRebars
                        RebarCoord(J) = OneCalcProp.Rebar(J).y
                    Next J
                Else
                    'get x dir stuff
                    MyLength = xmax - xmin
                    DeltaY3 = MyLength / 500000.0#
                    DeltaY1 = MyLength / NumberCutLines
                    LowerY = xmin - DeltaY1
                    UpperY = xmin
                    ypna = OneCalcProp.xbar
                    'cut lines run across the whole section
                    LineY1 = ymin - 1.0# * (ymax - ymin)
                    LineY2 = ymax + 1.0# * (ymax - ymin)

                    'Store triangle and rebar coordinates
                    For J = 1 To OneCalcProp.NumberTriangles
                        For K = 1 To 3
                            TriCoord(J, K) = OneCalcProp.Triangle(J).Point(K).x
                        Next K
                    Next J

                    For J = 1 To OneCalcProp.NumberRebars
                        RebarCoord(J) = OneCalcProp.Rebar(J).x
                    Next J
                End If

                ' For strip J, each triangle is clipped to the band between the two cut lines.
                ' Points are collected in order around the triangle: vertex 1, then edge 1–2
                ' crossings with the lower and upper lines, then vertex 2, edge 2–3 crossings,
                ' vertex 3 and edge 3–1 crossings.
                For J = 1 To NumberCutLines

                    'move the strip
                    LowerY = LowerY + DeltaY1
                    UpperY = UpperY + DeltaY1

                    For index = 1 To OneCalcProp.NumberTriangles
                        With OneCalcProp.Triangle(index)

                            'Check if triangle is below or above the strip
                            If TriCoord(index, 1) <= LowerY And TriCoord(index, 2) <= LowerY _
                            And TriCoord(index, 3) <= LowerY Then
                                Continue For
                            End If
                            If TriCoord(index, 1) >= UpperY And TriCoord(index, 2) >= UpperY _
                            And TriCoord(index, 3) >= UpperY Then
                                Continue For
                            End If

                            NumberPoints = 0
                            ' Vertices inside the band, boundaries included, are kept.
                            ' CalcPropCheckMyPoint removes each new point again if it coincides
                            ' with an earlier one, as when a vertex on a cut line is also found as
                            ' an edge crossing.
                            If TriCoord(index, 1) >= LowerY And TriCoord(index, 1) <= UpperY Then
                                NumberPoints = NumberPoints + 1
                                MyPoint(NumberPoints).x = .Point(1).x
                                MyPoint(NumberPoints).y = .Point(1).y
                                CalcPropCheckMyPoint(MyPoint, NumberPoints, MySpecialTol)
                            End If

                            ' The cut line alternates between the lower and upper boundary. For I
                            ' = 1 it is horizontal at y = LowerY; for I = 2 it is vertical at x =
                            ' LowerY.
                            If I = 1 Then
                                LineY1 = LowerY
                                LineY2 = LineY1
                            Else
                                LineX1 = LowerY
                                LineX2 = LineX1
                            End If
                            EdgeX1 = .Point(1).x
                            EdgeY1 = .Point(1).y
                            EdgeX2 = .Point(2).x
                            EdgeY2 = .Point(2).y
                            If xMath.FindIntersectionPoint(EdgeX1, EdgeY1, EdgeX2, EdgeY2, _
                                                LineX1, LineY1, LineX2, LineY2, _
                                                IntRatio, IntRatio2) = True Then
                                NumberPoints = NumberPoints + 1
                                ' IntRatio is the fraction along the edge from its first end, so
                                ' the crossing is interpolated between the two ends.
                                MyPoint(NumberPoints).x = EdgeX1 + IntRatio * (EdgeX2 - EdgeX1)
                                MyPoint(NumberPoints).y = EdgeY1 + IntRatio * (EdgeY2 - EdgeY1)
                                CalcPropCheckMyPoint(MyPoint, NumberPoints, MySpecialTol)
                            End If

                            If I = 1 Then
                                LineY1 = UpperY
                                LineY2 = LineY1
                            Else
                                LineX1 = UpperY
                                LineX2 = LineX1
                            End If
                            EdgeX1 = .Point(1).x
                            EdgeY1 = .Point(1).y
                            EdgeX2 = .Point(2).x
                            EdgeY2 = .Point(2).y
                            If xMath.FindIntersectionPoint(EdgeX1, EdgeY1, EdgeX2, EdgeY2, _
                                                LineX1, LineY1, LineX2, LineY2, _
                                                IntRatio, IntRatio2) = True Then
                                NumberPoints = NumberPoints + 1
                                MyPoint(NumberPoints).x = EdgeX1 + IntRatio * (EdgeX2 - EdgeX1)
                                MyPoint(NumberPoints).y = EdgeY1 + IntRatio * (EdgeY2 - EdgeY1)
                                CalcPropCheckMyPoint(MyPoint, NumberPoints, MySpecialTol)
                            End If

                            If TriCoord(index, 2) >= LowerY And TriCoord(index, 2) <= UpperY Then
                                NumberPoints = NumberPoints + 1
                                MyPoint(NumberPoints).x = .Point(2).x
                                MyPoint(NumberPoints).y = .Point(2).y
                                CalcPropCheckMyPoint(MyPoint, NumberPoints, MySpecialTol)
                            End If

                            If I = 1 Then
                                LineY1 = LowerY
                                LineY2 = LineY1
                            Else
                                LineX1 = LowerY
                                LineX2 = LineX1
                            End If
                            EdgeX1 = .Point(2).x
                            EdgeY1 = .Point(2).y
                            EdgeX2 = .Point(3).x
                            EdgeY2 = .Point(3).y
                            If xMath.FindIntersectionPoint(EdgeX1, EdgeY1, EdgeX2, EdgeY2, _
                                                LineX1, LineY1, LineX2, LineY2, _
                                                IntRatio, IntRatio2) = True Then
                                NumberPoints = NumberPoints + 1
                                MyPoint(NumberPoints).x = EdgeX1 + IntRatio * (EdgeX2 - EdgeX1)
                                MyPoint(NumberPoints).y = EdgeY1 + IntRatio * (EdgeY2 - EdgeY1)
                                CalcPropCheckMyPoint(MyPoint, NumberPoints, MySpecialTol)
                            End If

                            If I = 1 Then
                                LineY1 = UpperY
                                LineY2 = LineY1
                            Else
                                LineX1 = UpperY
                                LineX2 = LineX1
                            End If
                            EdgeX1 = .Point(2).x
                            EdgeY1 = .Point(2).y
                            EdgeX2 = .Point(3).x
                            EdgeY2 = .Point(3).y
                            If xMath.FindIntersectionPoint(EdgeX1, EdgeY1, EdgeX2, EdgeY2, _
                                                LineX1, LineY1, LineX2, LineY2, _
                                                IntRatio, IntRatio2) = True Then
                                NumberPoints = NumberPoints + 1
                                MyPoint(NumberPoints).x = EdgeX1 + IntRatio * (EdgeX2 - EdgeX1)
                                MyPoint(NumberPoints).y = EdgeY1 + IntRatio * (EdgeY2 - EdgeY1)
                                CalcPropCheckMyPoint(MyPoint, NumberPoints, MySpecialTol)
                            End If

                            If TriCoord(index, 3) >= LowerY And TriCoord(index, 3) <= UpperY Then
                                NumberPoints = NumberPoints + 1
                                MyPoint(NumberPoints).x = .Point(3).x
                                MyPoint(NumberPoints).y = .Point(3).y
                                CalcPropCheckMyPoint(MyPoint, NumberPoints, MySpecialTol)
                            End If

                            If I = 1 Then
                                LineY1 = LowerY
                                LineY2 = LineY1
                            Else
                                LineX1 = LowerY
                                LineX2 = LineX1
                            End If
                            EdgeX1 = .Point(3).x
                            EdgeY1 = .Point(3).y
                            EdgeX2 = .Point(1).x
                            EdgeY2 = .Point(1).y
                            If xMath.FindIntersectionPoint(EdgeX1, EdgeY1, EdgeX2, EdgeY2, _
                                                LineX1, LineY1, LineX2, LineY2, _
                                                IntRatio, IntRatio2) = True Then
                                NumberPoints = NumberPoints + 1
                                MyPoint(NumberPoints).x = EdgeX1 + IntRatio * (EdgeX2 - EdgeX1)
                                MyPoint(NumberPoints).y = EdgeY1 + IntRatio * (EdgeY2 - EdgeY1)
                                CalcPropCheckMyPoint(MyPoint, NumberPoints, MySpecialTol)
                            End If

                            If I = 1 Then
                                LineY1 = UpperY
                                LineY2 = LineY1
                            Else
                                LineX1 = UpperY
                                LineX2 = LineX1
                            End If
                            EdgeX1 = .Point(3).x
                            EdgeY1 = .Point(3).y
                            EdgeX2 = .Point(1).x
                            EdgeY2 = .Point(1).y
                            If xMath.FindIntersectionPoint(EdgeX1, EdgeY1, EdgeX2, EdgeY2, _
                                                LineX1, LineY1, LineX2, LineY2, _
                                                IntRatio, IntRatio2) = True Then
                                NumberPoints = NumberPoints + 1
                                MyPoint(NumberPoints).x = EdgeX1 + IntRatio * (EdgeX2 - EdgeX1)
                                MyPoint(NumberPoints).y = EdgeY1 + IntRatio * (EdgeY2 - EdgeY1)
                                CalcPropCheckMyPoint(MyPoint, NumberPoints, MySpecialTol)
                            End If

                            'Find Al for the triangle
                            If NumberPoints >= 3 Or NumberPoints <= 5 Then
                                ' The triangle's E is applied to each piece, so strip areas sum
                                ' the same way as the element A values.
                                Alme = .MaterialE
                                If NumberPoints = 3 Then
                                    X1 = MyPoint(1).x : Y1 = MyPoint(1).y
                                    X2 = MyPoint(2).x : Y2 = MyPoint(2).y
                                    X3 = MyPoint(3).x : Y3 = MyPoint(3).y
                                    ' Same shoelace area as in CalcPropAddTriangle. YL is the
                                    ' piece's centroid along the slicing direction.
                                    Al(index, J) = Alme * Math.Abs(X1 * (Y2 - Y3) - X2 * (Y1 - Y3) + X3 * (Y1 - Y2)) / 2.0#
                                    If I = 1 Then
                                        YL(index, J) = (Y1 + Y2 + Y3) / 3.0#
                                    Else
                                        YL(index, J) = (X1 + X2 + X3) / 3.0#
                                    End If
                                ElseIf NumberPoints = 4 Then
                                    ' For four points, the list is reordered if it traces a
                                    ' crossed shape. The piece is then split along diagonal 2–4
                                    ' into triangles 1-2-4 and 2-3-4, and their centroids are
                                    ' combined weighted by area.
                                    CalcPropCheck4NodedPoly(MyPoint)
                                    X1 = MyPoint(1).x : Y1 = MyPoint(1).y
                                    X2 = MyPoint(2).x : Y2 = MyPoint(2).y
                                    X3 = MyPoint(4).x : Y3 = MyPoint(4).y
                                    DeltaA1 = Alme * Math.Abs(X1 * (Y2 - Y3) - X2 * (Y1 - Y3) + X3 * (Y1 - Y2)) / 2.0#
                                    If I = 1 Then
                                        Yc1 = (Y1 + Y2 + Y3) / 3.0#
                                    Else
                                        Yc1 = (X1 + X2 + X3) / 3.0#
                                    End If
                                    X1 = MyPoint(2).x : Y1 = MyPoint(2).y
                                    X2 = MyPoint(3).x : Y2 = MyPoint(3).y
                                    X3 = MyPoint(4).x : Y3 = MyPoint(4).y
                                    DeltaA2 = Alme * Math.Abs(X1 * (Y2 - Y3) - X2 * (Y1 - Y3) + X3 * (Y1 - Y2)) / 2.0#
                                    If I = 1 Then
                                        Yc2 = (Y1 + Y2 + Y3) / 3.0#
                                    Else
                                        Yc2 = (X1 + X2 + X3) / 3.0#
                                    End If
                                    SumArea = DeltaA1 + DeltaA2
                                    'Dummy check
                                    If SumArea > MyTol Then
                                        Al(index, J) = SumArea
                                        YL(index, J) = _
                                            (DeltaA1 * Yc1 + DeltaA2 * Yc2) / SumArea
                                    End If
                                ElseIf NumberPoints = 5 Then
                                    ' For five points, the list is rotated to start at an original
                                    ' triangle vertex and then fanned from point 1 into triangles
                                    ' 1-2-3, 1-3-4 and 1-4-5. If no point matches a vertex, the
                                    ' strip value stays zero.
                                    If CalcPropOrder5NodedPoly(.Point, MyPoint, MySpecialTol) = True Then
                                        X1 = MyPoint(1).x : Y1 = MyPoint(1).y
                                        X2 = MyPoint(2).x : Y2 = MyPoint(2).y
                                        X3 = MyPoint(3).x : Y3 = MyPoint(3).y
                                        DeltaA1 = Alme * Math.Abs(X1 * (Y2 - Y3) - X2 * (Y1 - Y3) + X3 * (Y1 - Y2)) / 2.0#
                                        If I = 1 Then
                                            Yc1 = (Y1 + Y2 + Y3) / 3.0#
                                        Else
                                            Yc1 = (X1 + X2 + X3) / 3.0#
                                        End If
                                        X1 = MyPoint(1).x : Y1 = MyPoint(1).y
                                        X2 = MyPoint(3).x : Y2 = MyPoint(3).y
                                        X3 = MyPoint(4).x : Y3 = MyPoint(4).y
                                        DeltaA2 = Alme * Math.Abs(X1 * (Y2 - Y3) - X2 * (Y1 - Y3) + X3 * (Y1 - Y2)) / 2.0#
                                        If I = 1 Then
                                            Yc2 = (Y1 + Y2 + Y3) / 3.0#
                                        Else
                                            Yc2 = (X1 + X2 + X3) / 3.0#
                                        End If
                                        X1 = MyPoint(1).x : Y1 = MyPoint(1).y
                                        X2 = MyPoint(4).x : Y2 = MyPoint(4).y
                                        X3 = MyPoint(5).x : Y3 = MyPoint(5).y
                                        DeltaA3 = Alme * Math.Abs(X1 * (Y2 - Y3) - X2 * (Y1 - Y3) + X3 * (Y1 - Y2)) / 2.0#
                                        If I = 1 Then
                                            Yc3 = (Y1 + Y2 + Y3) / 3.0#
                                        Else
                                            Yc3 = (X1 + X2 + X3) / 3.0#
                                        End If
                                        SumArea = DeltaA1 + DeltaA2 + DeltaA3
                                        'Dummy check
                                        If SumArea > MyTol Then
                                            Al(index, J) = SumArea
                                            YL(index, J) = _
                                                (DeltaA1 * Yc1 + _
                                                DeltaA2 * Yc2 + _
                                                DeltaA3 * Yc3) / SumArea
                                        End If
                                    End If
                                End If
                            End If
                        End With
                    Next index

                    'search for rebars
                    For K = 1 To OneCalcProp.NumberRebars
                        ' A bar is assigned to the first strip whose closed range holds its
                        ' coordinate, with its full A and its position as YL. A compensating entry
                        ' carries a negative A, which reduces that strip's area and first moment.
                        If RebarDone(K) = False Then
                            index = OneCalcProp.NumberTriangles + K
                            With OneCalcProp.Rebar(K)
                                If RebarCoord(K) < LowerY Then Continue For
                                If RebarCoord(K) > UpperY Then Continue For

                                Al(index, J) = .A
                                If I = 1 Then
                                    YL(index, J) = .y
                                Else
                                    YL(index, J) = .x
                                End If
                                RebarDone(K) = True
                            End With
                        End If
                    Next K
                Next J

                'Calculate shear factor
                Shear = 0.0#
                ' Strips are taken in pairs (1–2, 3–4, … 99–100), and each pair uses the cut
                ' between its two strips. FirstMoment is the modulus-weighted first moment, about
                ' the centroid, of every strip beyond that cut. Width is the pair's
                ' modulus-weighted area divided by 2·DeltaY1.
                For J = 1 To NumberCutLines - 1 Step 2

                    FirstMoment = 0.0#

                    'first moment of the area beyond the cut about the neutral axis
                    For K = J + 1 To NumberCutLines
                        For index = 1 To OneCalcProp.NumberTriangles + OneCalcProp.NumberRebars
                            If I = 1 Then
                                ' The sign of YBJO differs between the two directions, but only
                                ' the square of FirstMoment is used, so the result is unaffected.
                                YBJO = YL(index, K) - ypna
                            Else
                                YBJO = ypna - YL(index, K)
                            End If
                            FirstMoment = FirstMoment + YBJO * Al(index, K)
                        Next index
                    Next K

                    'width at the cut
                    WidthSum = 0.0#
                    For index = 1 To OneCalcProp.NumberTriangles + OneCalcProp.NumberRebars
                        WidthSum = WidthSum + Al(index, J)
                        WidthSum = WidthSum + Al(index, J + 1)
                    Next index
                    Width = WidthSum / (2.0# * DeltaY1)
                    ' A pair with zero width, such as an empty gap in the section, is skipped
                    ' instead of divided by.
                    If Width > 0.0# Then
                        ' Accumulates Q²·(2·DeltaY1)/b, a 50-interval sum approximating the
                        ' integral of Q²/b over the depth.
                        Shear = Shear + FirstMoment * FirstMoment * (2.0# * DeltaY1) / Width
                    End If

                Next J

                'Make shear correction if necessary
                If Shear > 0.0# Then
                    If I = 1 Then
                        ' Q and b both carry the modulus, which leaves one factor of E in Shear;
                        ' multiplying the transformed I² by BaseMaterialE cancels it. For a
                        ' homogeneous rectangle the exact integral gives 5/6 of the area, which
                        ' this sum approximates. Any result above Area is clipped to Area.
                        OneCalcProp.As2 = OneCalcProp.I33 * OneCalcProp.I33 * BaseMaterialE / Shear
                        If OneCalcProp.As2 > OneCalcProp.Area Then OneCalcProp.As2 = OneCalcProp.Area
                    Else
                        OneCalcProp.As3 = OneCalcProp.I22 * OneCalcProp.I22 * BaseMaterialE / Shear
                        If OneCalcProp.As3 > OneCalcProp.Area Then OneCalcProp.As3 = OneCalcProp.Area
                    End If
                End If

            Next I

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Merges coincident points. Only the most recently added point is compared with the earlier
    ''' ones, and it is dropped by decrementing NumberPoints when any earlier point lies within
    ''' MyTol. Calling this after every append therefore keeps the whole list free of duplicates.
    ''' </summary>
    Private Sub CalcPropCheckMyPoint(ByRef MyPoint() As S_CalcPropPoint, _
                                   ByRef NumberPoints As Integer, _
                                     ByVal MyTol As Double)
        Dim I As Integer
        Dim DumDis As Double

        For I = 1 To NumberPoints - 1
            DumDis = (MyPoint(NumberPoints).x - MyPoint(I).x) ^ 2 + (MyPoint(NumberPoints).y - MyPoint(I).y) ^ 2
            If Math.Sqrt(DumDis) < MyTol Then
                NumberPoints = NumberPoints - 1
                Exit For
            End If
        Next I
    End Sub

    ''' <summary>
    ''' Expects exactly four points in slots 1 to 4. If FindIntersectionPoint reports that 1–4
    ''' crosses 2–3, the order traces a bowtie, and swapping points 3 and 4 gives the caller's split
    ''' along diagonal 2–4 two triangles that cover the piece. Example: (0,0), (1,0), (0,1), (1,1)
    ''' crosses at (0.5, 0.5); after the swap the order is (0,0), (1,0), (1,1), (0,1).
    ''' </summary>
    Private Sub CalcPropCheck4NodedPoly(ByRef MyPoint() As S_CalcPropPoint)
        Dim u As Double
        Dim v As Double
        Dim ul As Double
        Dim vl As Double
        Dim j As Integer
        Dim x1 As Double
        Dim y1 As Double
        Dim x2 As Double
        Dim y2 As Double
        Dim x3 As Double
        Dim y3 As Double
        Dim x4 As Double
        Dim y4 As Double

        j = 4

        x1 = MyPoint(1).x : y1 = MyPoint(1).y
        x4 = MyPoint(4).x : y4 = MyPoint(4).y
        x2 = MyPoint(2).x : y2 = MyPoint(2).y
        x3 = MyPoint(3).x : y3 = MyPoint(3).y

        'make sure 4th node is only one changed
        If xMath.FindIntersectionPoint(x1, y1, x4, y4, _
                            x2, y2, x3, y3, _
                            u, v) = True Then
            'yep it is in the center
            'reorder nodes
            ul = MyPoint(3).x : vl = MyPoint(3).y
            MyPoint(3).x = MyPoint(4).x : MyPoint(3).y = MyPoint(4).y
            MyPoint(4).x = ul : MyPoint(4).y = vl
        End If

    End Sub

    ''' <summary>
    ''' Finds one of the five points that lies within MySpecialLengthTol of an original triangle
    ''' vertex (TrianglePoint slots 1 to 3). The list is then rotated cyclically so that point comes
    ''' first, keeping the cyclic order. It returns False with MyPoint unchanged when no point
    ''' matches. Example: a match at point 3 turns 1, 2, 3, 4, 5 into 3, 4, 5, 1, 2.
    ''' </summary>
    Private Function CalcPropOrder5NodedPoly(ByVal TrianglePoint() As S_CalcPropPoint, _
                                         ByRef MyPoint() As S_CalcPropPoint, _
                                         ByVal MySpecialLengthTol As Double) As Boolean
        Dim I As Integer
        Dim J As Integer
        Dim K As Integer
        Dim dumdistance As Double
        Dim MyOrder As Integer
        Dim MyPoint2() As S_CalcPropPoint

        J = 0
        For K = 1 To 5
            For I = 1 To 3
                dumdistance = _
                    Math.Sqrt((TrianglePoint(I).x - MyPoint(K).x) ^ 2 + (TrianglePoint(I).y - MyPoint(K).y) ^ 2)
                If dumdistance < MySpecialLengthTol Then
                    ' Exit For leaves only the inner vertex loop, so a later matching point
                    ' overwrites J and the highest-numbered match wins.
                    J = K
                    Exit For
                End If
            Next I
        Next K
        If J = 0 Then Return False

        'reorder nodes
        MyOrder = J
        ' A copy is needed because rotating in place would read positions that were already
        ' overwritten.
        ReDim MyPoint2(5)
        MyPoint2(0).Initialize()
        For J = 1 To 5
            MyPoint2(J) = MyPoint(J).Clone
        Next J

        ' MyOrder starts one before the matched point and wraps from 5 back to 1.
        MyOrder = MyOrder - 1
        For J = 1 To 5
            MyOrder = MyOrder + 1
            If MyOrder > 5 Then MyOrder = 1
            MyPoint(J) = MyPoint2(MyOrder).Clone
        Next J

        Return True

    End Function

    ''' <summary>
    ''' For each direction, searches for the plastic neutral axis, the line where the
    ''' modulus-weighted area above equals the area below. The search starts at the elastic
    ''' centroid, takes one proportional step, then continues with secant steps on the ratio
    ''' above/below. At convergence the plastic modulus is the sum over both sides of area × |axis −
    ''' side centroid|, divided by BaseMaterialE. It returns False after 1000 iterations or when a
    ''' side becomes empty, and a failure in the first direction leaves the second uncomputed.
    ''' </summary>
    Private Function CalcPropZ(ByRef OneCalcProp As S_CalcProp, ByVal xmin As Double, ByVal xmax As Double, _
                                       ByVal ymin As Double, ByVal ymax As Double, ByVal BaseMaterialE As Double) As Boolean


        ' Relative tolerance on the area ratio: iteration stops once above/below lies between
        ' 0.9999 and 1.0001.
        Const MyNoCalcTol As Double = 0.0001

        Dim I As Integer
        Dim J As Integer
        Dim K As Integer
        Dim Pass As Integer
        Dim PNA As Double
        Dim MyLength As Double
        Dim DeltaY As Double
        Dim TriCoord(,) As Double
        Dim RebarCoord() As Double
        Dim MyPoint() As S_CalcPropPoint
        Dim NumberPoints As Integer
        Dim MyLengthTol As Double
        Dim MySpecialLengthTol As Double
        Dim MyTol As Double
        Dim Alme As Double
        Dim AreaBelow As Double
        Dim CentBelow As Double
        Dim AreaAbove As Double
        Dim CentAbove As Double
        Dim Area1 As Double
        Dim Cent1 As Double
        Dim Area2 As Double
        Dim Cent2 As Double
        Dim Area3 As Double
        Dim Cent3 As Double
        Dim SumArea As Double
        Dim localy0 As Double
        Dim localy1 As Double
        Dim localy2 As Double
        Dim LocalYtmp As Double
        Dim Ratio1 As Double
        Dim NewDy As Double
        Dim Rtio As Double
        Dim dumBase As Double
        Dim DumY As Double
        Dim NumberIterations As Integer
        Dim LineX1 As Double
        Dim LineY1 As Double
        Dim LineX2 As Double
        Dim LineY2 As Double
        Dim EdgeX1 As Double
        Dim EdgeY1 As Double
        Dim EdgeX2 As Double
        Dim EdgeY2 As Double
        Dim IntRatio As Double
        Dim IntRatio2 As Double
        Dim X1 As Double
        Dim Y1 As Double
        Dim X2 As Double
        Dim Y2 As Double
        Dim X3 As Double
        Dim Y3 As Double
        Dim ZSum As Double

        ' MyLengthTol, 0.001 of the inch length factor, is the band within which a rebar counts as
        ' lying on the axis. The 1e-20 tolerances merge points and drop near-zero areas.
        MyLengthTol = 0.001 * cDisplayUnit.LengthFactorUnitToDB(cUnits.eLength.inch)
        MySpecialLengthTol = 1.0E-20 * cDisplayUnit.LengthFactorUnitToDB(cUnits.eLength.inch)
        MyTol = 1.0E-20 * cDisplayUnit.LengthFactorUnitToDB(cUnits.eLength.inch) ^ 2.0#

        Try
            ReDim TriCoord(OneCalcProp.NumberTriangles, 3)
            ReDim RebarCoord(OneCalcProp.NumberRebars)
            ReDim MyPoint(10)

            'do each direction 33 then 22
            For I = 1 To 2
                'get variables depending on 33 or 22
                If I = 1 Then
                    'get y dir stuff
                    MyLength = ymax - ymin
                    DeltaY = MyLength / 500000.0#
                    PNA = OneCalcProp.ybar
                    ' The cut line runs from one full width left of the section to one full width
                    ' right of it, so it spans every triangle.
                    LineX1 = xmin - 1.0# * (xmax - xmin)
                    LineX2 = xmax + 1.0# * (xmax - xmin)

                    'Store triangle and rebar coordinates
                    For J = 1 To OneCalcProp.NumberTriangles
                        For K = 1 To 3
                            TriCoord(J, K) = OneCalcProp.Triangle(J).Point(K).y
                        Next K
                    Next J

                    For J = 1 To OneCalcProp.NumberRebars
                        RebarCoord(J) = OneCalcProp.Rebar(J).y
                    Next J
                Else
                    'get x dir stuff
                    MyLength = xmax - xmin
                    DeltaY = MyLength / 500000.0#
                    PNA = OneCalcProp.xbar
                    LineY1 = ymin - 1.0# * (ymax - ymin)
                    LineY2 = ymax + 1.0# * (ymax - ymin)

                    'Store triangle and rebar coordinates
                    For J = 1 To OneCalcProp.NumberTriangles
                        For K = 1 To 3
                            TriCoord(J, K) = OneCalcProp.Triangle(J).Point(K).x
                        Next K
                    Next J

                    For J = 1 To OneCalcProp.NumberRebars
                        RebarCoord(J) = OneCalcProp.Rebar(J).x
                    Next J
                End If

                'loop to find the plastic neutral axis where both sides have equal area
                NumberIterations = 0
                ' localy2 is the trial axis. LocalYtmp = 0 marks that no step has been taken yet,
                ' and Ratio1 keeps the previous ratio for the secant step.
                localy2 = PNA
                LocalYtmp = 0.0#
                Ratio1 = 0.0#
                Do
                    AreaAbove = 0.0#
                    AreaBelow = 0.0#
                    CentAbove = 0.0#
                    CentBelow = 0.0#
                    'pass 1 below the axis, pass 2 above
                    For Pass = 1 To 2
                        For J = 1 To OneCalcProp.NumberTriangles
                            With OneCalcProp.Triangle(J)
                                Alme = .MaterialE
                                ' A triangle wholly on one side is added whole, using its stored A
                                ' and centroid, and only in pass 1, whichever side it is on.
                                ' Triangles that straddle the axis are clipped: the lower part is
                                ' added in pass 1 and the upper part in pass 2.
                                If TriCoord(J, 1) <= localy2 And TriCoord(J, 2) <= localy2 And _
                                TriCoord(J, 3) <= localy2 Then
                                    If Pass = 1 Then
                                        ' Running area-weighted average: the new centroid is (old
                                        ' area·old centroid + A·element centroid) / total. The
                                        ' update is skipped while the total is not above MyTol.
                                        Area1 = AreaBelow
                                        Cent1 = CentBelow
                                        Area2 = .A
                                        If I = 1 Then
                                            Cent2 = .y
                                        Else
                                            Cent2 = .x
                                        End If
                                        AreaBelow = Area1 + Area2
                                        If AreaBelow > MyTol Then
                                            CentBelow = (Area1 * Cent1 + Area2 * Cent2) / (Area1 + Area2)
                                        End If
                                    End If
                                ElseIf TriCoord(J, 1) >= localy2 And TriCoord(J, 2) >= localy2 And _
                                TriCoord(J, 3) >= localy2 Then
                                    If Pass = 1 Then
                                        Area1 = AreaAbove
                                        Cent1 = CentAbove
                                        Area2 = .A
                                        If I = 1 Then
                                            Cent2 = .y
                                        Else
                                            Cent2 = .x
                                        End If
                                        AreaAbove = Area1 + Area2
                                        If AreaAbove > MyTol Then
                                            CentAbove = (Area1 * Cent1 + Area2 * Cent2) / (Area1 + Area2)
                                        End If
                                    End If
                                Else
                                    ' The lower clip band runs from 0 up to the axis, and 0 is at
                                    ' or below every coordinate after the shift in CalcFrameProp.
                                    ' The upper band runs from the axis to the maximum of the
                                    ' extent.
                                    If Pass = 1 Then
                                        localy0 = 0.0# ' go till the end
                                        localy1 = localy2
                                    Else 'start at the axis
                                        localy0 = localy2
                                        If I = 1 Then
                                            localy1 = ymax
                                        Else
                                            localy1 = xmax
                                        End If
                                    End If
                                    NumberPoints = 0
                                    ' Clipping follows the same vertex and edge-crossing sequence
                                    ' as CalcPropShearArea, with localy0 and localy1 as the band
                                    ' limits.
                                    If TriCoord(J, 1) >= localy0 And TriCoord(J, 1) <= localy1 Then
                                        NumberPoints = NumberPoints + 1
                                        MyPoint(NumberPoints).x = .Point(1).x
                                        MyPoint(NumberPoints).y = .Point(1).y
                                        CalcPropCheckMyPoint(MyPoint, NumberPoints, MySpecialLengthTol)
                                    End If

                                    If I = 1 Then
                                        LineY1 = localy0
                                        LineY2 = LineY1
                                    Else
                                        LineX1 = localy0
                                        LineX2 = LineX1
                                    End If
                                    EdgeX1 = .Point(1).x
                                    EdgeY1 = .Point(1).y
                                    EdgeX2 = .Point(2).x
                                    EdgeY2 = .Point(2).y
                                    If xMath.FindIntersectionPoint(EdgeX1, EdgeY1, EdgeX2, EdgeY2, _
                                                        LineX1, LineY1, LineX2, LineY2, _
                                                        IntRatio, IntRatio2) = True Then
                                        NumberPoints = NumberPoints + 1
                                        MyPoint(NumberPoints).x = EdgeX1 + IntRatio * (EdgeX2 - EdgeX1)
                                        MyPoint(NumberPoints).y = EdgeY1 + IntRatio * (EdgeY2 - EdgeY1)
                                        CalcPropCheckMyPoint(MyPoint, NumberPoints, MySpecialLengthTol)
                                    End If

                                    If I = 1 Then
                                        LineY1 = localy1
                                        LineY2 = LineY1
                                    Else
                                        LineX1 = localy1
                                        LineX2 = LineX1
                                    End If
                                    EdgeX1 = .Point(1).x
                                    EdgeY1 = .Point(1).y
                                    EdgeX2 = .Point(2).x
                                    EdgeY2 = .Point(2).y
                                    If xMath.FindIntersectionPoint(EdgeX1, EdgeY1, EdgeX2, EdgeY2, _
                                                        LineX1, LineY1, LineX2, LineY2, _
                                                        IntRatio, IntRatio2) = True Then
                                        NumberPoints = NumberPoints + 1
                                        MyPoint(NumberPoints).x = EdgeX1 + IntRatio * (EdgeX2 - EdgeX1)
                                        MyPoint(NumberPoints).y = EdgeY1 + IntRatio * (EdgeY2 - EdgeY1)
                                        CalcPropCheckMyPoint(MyPoint, NumberPoints, MySpecialLengthTol)
                                    End If

                                    If TriCoord(J, 2) >= localy0 And TriCoord(J, 2) <= localy1 Then
                                        NumberPoints = NumberPoints + 1
                                        MyPoint(NumberPoints).x = .Point(2).x
                                        MyPoint(NumberPoints).y = .Point(2).y
                                        CalcPropCheckMyPoint(MyPoint, NumberPoints, MySpecialLengthTol)
                                    End If

                                    If I = 1 Then
                                        LineY1 = localy0
                                        LineY2 = LineY1
                                    Else
                                        LineX1 = localy0
                                        LineX2 = LineX1
                                    End If
                                    EdgeX1 = .Point(2).x
                                    EdgeY1 = .Point(2).y
                                    EdgeX2 = .Point(3).x
                                    EdgeY2 = .Point(3).y
                                    If xMath.FindIntersectionPoint(EdgeX1, EdgeY1, EdgeX2, EdgeY2, _
                                                        LineX1, LineY1, LineX2, LineY2, _
                                                        IntRatio, IntRatio2) = True Then
                                        NumberPoints = NumberPoints + 1
                                        MyPoint(NumberPoints).x = EdgeX1 + IntRatio * (EdgeX2 - EdgeX1)
                                        MyPoint(NumberPoints).y = EdgeY1 + IntRatio * (EdgeY2 - EdgeY1)
                                        CalcPropCheckMyPoint(MyPoint, NumberPoints, MySpecialLengthTol)
                                    End If

                                    If I = 1 Then
                                        LineY1 = localy1
                                        LineY2 = LineY1
                                    Else
                                        LineX1 = localy1
                                        LineX2 = LineX1
                                    End If
                                    EdgeX1 = .Point(2).x
                                    EdgeY1 = .Point(2).y
                                    EdgeX2 = .Point(3).x
                                    EdgeY2 = .Point(3).y
                                    If xMath.FindIntersectionPoint(EdgeX1, EdgeY1, EdgeX2, EdgeY2, _
                                                        LineX1, LineY1, LineX2, LineY2, _
                                                        IntRatio, IntRatio2) = True Then
                                        NumberPoints = NumberPoints + 1
                                        MyPoint(NumberPoints).x = EdgeX1 + IntRatio * (EdgeX2 - EdgeX1)
                                        MyPoint(NumberPoints).y = EdgeY1 + IntRatio * (EdgeY2 - EdgeY1)
                                        CalcPropCheckMyPoint(MyPoint, NumberPoints, MySpecialLengthTol)
                                    End If

                                    If TriCoord(J, 3) >= localy0 And TriCoord(J, 3) <= localy1 Then
                                        NumberPoints = NumberPoints + 1
                                        MyPoint(NumberPoints).x = .Point(3).x
                                        MyPoint(NumberPoints).y = .Point(3).y
                                        CalcPropCheckMyPoint(MyPoint, NumberPoints, MySpecialLengthTol)
                                    End If

                                    If I = 1 Then
                                        LineY1 = localy0
                                        LineY2 = LineY1
                                    Else
                                        LineX1 = localy0
                                        LineX2 = LineX1
                                    End If
                                    EdgeX1 = .Point(3).x
                                    EdgeY1 = .Point(3).y
                                    EdgeX2 = .Point(1).x
                                    EdgeY2 = .Point(1).y
                                    If xMath.FindIntersectionPoint(EdgeX1, EdgeY1, EdgeX2, EdgeY2, _
                                                        LineX1, LineY1, LineX2, LineY2, _
                                                        IntRatio, IntRatio2) = True Then
                                        NumberPoints = NumberPoints + 1
                                        MyPoint(NumberPoints).x = EdgeX1 + IntRatio * (EdgeX2 - EdgeX1)
                                        MyPoint(NumberPoints).y = EdgeY1 + IntRatio * (EdgeY2 - EdgeY1)
                                        CalcPropCheckMyPoint(MyPoint, NumberPoints, MySpecialLengthTol)
                                    End If

                                    If I = 1 Then
                                        LineY1 = localy1
                                        LineY2 = LineY1
                                    Else
                                        LineX1 = localy1
                                        LineX2 = LineX1
                                    End If
                                    EdgeX1 = .Point(3).x
                                    EdgeY1 = .Point(3).y
                                    EdgeX2 = .Point(1).x
                                    EdgeY2 = .Point(1).y
                                    If xMath.FindIntersectionPoint(EdgeX1, EdgeY1, EdgeX2, EdgeY2, _
                                                        LineX1, LineY1, LineX2, LineY2, _
                                                        IntRatio, IntRatio2) = True Then
                                        NumberPoints = NumberPoints + 1
                                        MyPoint(NumberPoints).x = EdgeX1 + IntRatio * (EdgeX2 - EdgeX1)
                                        MyPoint(NumberPoints).y = EdgeY1 + IntRatio * (EdgeY2 - EdgeY1)
                                        CalcPropCheckMyPoint(MyPoint, NumberPoints, MySpecialLengthTol)
                                    End If

                                    'Find the area of the triangle part
                                    If NumberPoints >= 3 Or NumberPoints <= 5 Then
                                        If NumberPoints = 3 Then
                                            X1 = MyPoint(1).x : Y1 = MyPoint(1).y
                                            X2 = MyPoint(2).x : Y2 = MyPoint(2).y
                                            X3 = MyPoint(3).x : Y3 = MyPoint(3).y
                                            Area2 = Alme * Math.Abs(X1 * (Y2 - Y3) - X2 * (Y1 - Y3) + X3 * (Y1 - Y2)) / 2.0#
                                            If I = 1 Then
                                                Cent2 = (Y1 + Y2 + Y3) / 3.0#
                                            Else
                                                Cent2 = (X1 + X2 + X3) / 3.0#
                                            End If
                                        ElseIf NumberPoints = 4 Then
                                            CalcPropCheck4NodedPoly(MyPoint)
                                            X1 = MyPoint(1).x : Y1 = MyPoint(1).y
                                            X2 = MyPoint(2).x : Y2 = MyPoint(2).y
                                            X3 = MyPoint(4).x : Y3 = MyPoint(4).y
                                            Area1 = Alme * Math.Abs(X1 * (Y2 - Y3) - X2 * (Y1 - Y3) + X3 * (Y1 - Y2)) / 2.0#
                                            If I = 1 Then
                                                Cent1 = (Y1 + Y2 + Y3) / 3.0#
                                            Else
                                                Cent1 = (X1 + X2 + X3) / 3.0#
                                            End If
                                            X1 = MyPoint(2).x : Y1 = MyPoint(2).y
                                            X2 = MyPoint(3).x : Y2 = MyPoint(3).y
                                            X3 = MyPoint(4).x : Y3 = MyPoint(4).y
                                            Area2 = Alme * Math.Abs(X1 * (Y2 - Y3) - X2 * (Y1 - Y3) + X3 * (Y1 - Y2)) / 2.0#
                                            If I = 1 Then
                                                Cent2 = (Y1 + Y2 + Y3) / 3.0#
                                            Else
                                                Cent2 = (X1 + X2 + X3) / 3.0#
                                            End If
                                            SumArea = Area1 + Area2
                                            'Dummy check
                                            If SumArea > MyTol Then
                                                Cent2 = (Area1 * Cent1 + Area2 * Cent2) / SumArea
                                                Area2 = SumArea
                                            Else
                                                Area2 = 0.0#
                                                Cent2 = 0.0#
                                            End If
                                        ElseIf NumberPoints = 5 Then
                                            If CalcPropOrder5NodedPoly(.Point, MyPoint, MySpecialLengthTol) = True Then
                                                X1 = MyPoint(1).x : Y1 = MyPoint(1).y
                                                X2 = MyPoint(2).x : Y2 = MyPoint(2).y
                                                X3 = MyPoint(3).x : Y3 = MyPoint(3).y
                                                Area1 = Alme * Math.Abs(X1 * (Y2 - Y3) - X2 * (Y1 - Y3) + X3 * (Y1 - Y2)) / 2.0#
                                                If I = 1 Then
                                                    Cent1 = (Y1 + Y2 + Y3) / 3.0#
                                                Else
                                                    Cent1 = (X1 + X2 + X3) / 3.0#
                                                End If
                                                X1 = MyPoint(1).x : Y1 = MyPoint(1).y
                                                X2 = MyPoint(3).x : Y2 = MyPoint(3).y
                                                X3 = MyPoint(4).x : Y3 = MyPoint(4).y
                                                Area2 = Alme * Math.Abs(X1 * (Y2 - Y3) - X2 * (Y1 - Y3) + X3 * (Y1 - Y2)) / 2.0#
                                                If I = 1 Then
                                                    Cent2 = (Y1 + Y2 + Y3) / 3.0#
                                                Else
                                                    Cent2 = (X1 + X2 + X3) / 3.0#
                                                End If
                                                X1 = MyPoint(1).x : Y1 = MyPoint(1).y
                                                X2 = MyPoint(4).x : Y2 = MyPoint(4).y
                                                X3 = MyPoint(5).x : Y3 = MyPoint(5).y
                                                Area3 = Alme * Math.Abs(X1 * (Y2 - Y3) - X2 * (Y1 - Y3) + X3 * (Y1 - Y2)) / 2.0#
                                                If I = 1 Then
                                                    Cent3 = (Y1 + Y2 + Y3) / 3.0#
                                                Else
                                                    Cent3 = (X1 + X2 + X3) / 3.0#
                                                End If
                                                'check Sum
                                                SumArea = Area1 + Area2 + Area3
                                                'Dummy check
                                                If SumArea > MyTol Then
                                                    Cent2 = (Area1 * Cent1 + Area2 * Cent2 + Area3 * Cent3) / SumArea
                                                    Area2 = SumArea
                                                Else
                                                    Area2 = 0.0#
                                                    Cent2 = 0.0#
                                                End If
                                            End If
                                        End If

                                        ' The clipped piece joins the side for the current pass
                                        ' through the same running average.
                                        If Pass = 1 Then
                                            Area1 = AreaBelow
                                            Cent1 = CentBelow
                                            AreaBelow = Area1 + Area2
                                            If AreaBelow > MyTol Then
                                                CentBelow = (Area1 * Cent1 + Area2 * Cent2) / (Area1 + Area2)
                                            End If
                                        Else
                                            Area1 = AreaAbove
                                            Cent1 = CentAbove
                                            AreaAbove = Area1 + Area2
                                            If AreaAbove > MyTol Then
                                                CentAbove = (Area1 * Cent1 + Area2 * Cent2) / (Area1 + Area2)
                                            End If
                                        End If
                                    End If

                                End If
                            End With
                        Next J

                        'Do the rebars
                        If Pass = 1 Then
                            ' Rebars are placed in pass 1 only. A bar more than MyLengthTol below
                            ' the axis goes below, one more than MyLengthTol above goes above, and
                            ' otherwise half its A goes to each side. Example: with MyLengthTol
                            ' 0.001 and the axis at 5, a bar at 5.0005 is split.
                            For J = 1 To OneCalcProp.NumberRebars
                                If RebarCoord(J) < localy2 - MyLengthTol Then
                                    Area1 = AreaBelow
                                    Cent1 = CentBelow
                                    Area2 = OneCalcProp.Rebar(J).A
                                    If I = 1 Then
                                        Cent2 = OneCalcProp.Rebar(J).y
                                    Else
                                        Cent2 = OneCalcProp.Rebar(J).x
                                    End If
                                    AreaBelow = Area1 + Area2
                                    CentBelow = (Area1 * Cent1 + Area2 * Cent2) / (Area1 + Area2)
                                ElseIf RebarCoord(J) > localy2 + MyLengthTol Then
                                    Area1 = AreaAbove
                                    Cent1 = CentAbove
                                    Area2 = OneCalcProp.Rebar(J).A
                                    If I = 1 Then
                                        Cent2 = OneCalcProp.Rebar(J).y
                                    Else
                                        Cent2 = OneCalcProp.Rebar(J).x
                                    End If
                                    AreaAbove = Area1 + Area2
                                    CentAbove = (Area1 * Cent1 + Area2 * Cent2) / (Area1 + Area2)
                                Else
                                    'on the axis, half to each side
                                    Area1 = AreaBelow
                                    Cent1 = CentBelow
                                    Area2 = OneCalcProp.Rebar(J).A / 2.0#
                                    If I = 1 Then
                                        Cent2 = OneCalcProp.Rebar(J).y
                                    Else
                                        Cent2 = OneCalcProp.Rebar(J).x
                                    End If
                                    AreaBelow = Area1 + Area2
                                    CentBelow = (Area1 * Cent1 + Area2 * Cent2) / (Area1 + Area2)
                                    Area1 = AreaAbove
                                    Cent1 = CentAbove
                                    Area2 = OneCalcProp.Rebar(J).A / 2.0#
                                    If I = 1 Then
                                        Cent2 = OneCalcProp.Rebar(J).y
                                    Else
                                        Cent2 = OneCalcProp.Rebar(J).x
                                    End If
                                    AreaAbove = Area1 + Area2
                                    CentAbove = (Area1 * Cent1 + Area2 * Cent2) / (Area1 + Area2)
                                End If
                            Next J
                        End If
                    Next Pass

                    ' A zero side ends the search with False before the ratio is formed, and so
                    ' does exceeding 1000 iterations.
                    NumberIterations = NumberIterations + 1
                    If NumberIterations > 1000 Then Return False
                    If AreaAbove = 0.0# Or AreaBelow = 0.0# Then Return False

                    Rtio = AreaAbove / AreaBelow
                    If Rtio >= 1 - MyNoCalcTol And Rtio <= 1 + MyNoCalcTol Then 'exit out loop
                        Exit Do
                    End If

                    ' The first step scales the axis by (below ± half the difference) / below,
                    ' moving it up when more area lies above; this relies on coordinates starting
                    ' at zero. Example: axis 5, below 40 and above 60 give NewDy = 20 and a new
                    ' axis 5 × 50/40 = 6.25. The result is clamped to 5%–95% of the extent.
                    If LocalYtmp = 0.0# Then 'first step
                        LocalYtmp = localy2
                        Ratio1 = AreaAbove / AreaBelow
                        NewDy = Math.Abs(AreaAbove - AreaBelow)
                        If AreaAbove > AreaBelow Then
                            localy2 = localy2 * (AreaBelow + NewDy / 2.0#) / AreaBelow
                        Else
                            localy2 = localy2 * (AreaBelow - NewDy / 2.0#) / AreaBelow
                        End If
                        If I = 1 Then
                            If localy2 > ymin + 0.95 * (ymax - ymin) Then
                                localy2 = ymin + 0.95 * (ymax - ymin)
                            End If
                            If localy2 < ymin + 0.05 * (ymax - ymin) Then
                                localy2 = ymin + 0.05 * (ymax - ymin)
                            End If
                        Else
                            If localy2 > xmin + 0.95 * (xmax - xmin) Then
                                localy2 = xmin + 0.95 * (xmax - xmin)
                            End If
                            If localy2 < xmin + 0.05 * (xmax - xmin) Then
                                localy2 = xmin + 0.05 * (xmax - xmin)
                            End If
                        End If
                    Else
                        'secant step
                        DumY = localy2
                        dumBase = AreaAbove / AreaBelow
                        localy2 = localy2 - (dumBase - 1.0#) * ((localy2 - LocalYtmp) / (dumBase - Ratio1))
                        LocalYtmp = DumY
                        Ratio1 = dumBase
                        If I = 1 Then
                            If localy2 < ymin Then
                                localy2 = (LocalYtmp + ymin) / 2.0#
                            End If
                            If localy2 > ymax Then
                                localy2 = (LocalYtmp + ymax) / 2.0#
                            End If
                        Else
                            If localy2 < xmin Then
                                localy2 = (LocalYtmp + xmin) / 2.0#
                            End If
                            If localy2 > xmax Then
                                localy2 = (LocalYtmp + xmax) / 2.0#
                            End If
                        End If
                    End If
                Loop

                ' Each side's area times the distance from its centroid to the axis. Example: a
                ' 2-wide, 4-high rectangle with E equal to the base settles at axis 2, with area 4
                ' on each side and centroids at 1 and 3. That gives ZSum = 4 + 4 = 8, matching
                ' b·h²/4.
                ZSum = 0.0#
                ZSum = AreaBelow * Math.Abs(localy2 - CentBelow)
                ZSum = ZSum + AreaAbove * Math.Abs(localy2 - CentAbove)
                'update plastic properties
                If I = 1 Then
                    OneCalcProp.Z33 = ZSum / BaseMaterialE
                    OneCalcProp.ypna = localy2
                    ' t3offPlastic measures the axis from the vertical mid-point of the extent and
                    ' is positive above it. t2offPlastic measures from the horizontal mid-point
                    ' with the opposite sign, matching t2off.
                    OneCalcProp.t3offPlastic = OneCalcProp.ypna - 0.5 * (ymax + ymin)
                Else
                    OneCalcProp.Z22 = ZSum / BaseMaterialE
                    OneCalcProp.xpna = localy2
                    OneCalcProp.t2offPlastic = 0.5 * (xmax + xmin) - OneCalcProp.xpna
                End If

            Next I

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns the principal inertias and the angle alpha, in degrees, for which the rotation
    ''' formula gives imax. The angle from 0.5·atan(2·i23/(i22 − i33)) is first brought into 0 to 90
    ''' degrees; 45 degrees is used when i33 and i22 differ by less than a millionth of their sum.
    ''' If imin comes out larger, the two are swapped and 90 degrees added, so imax ≥ imin on
    ''' return. Example: i33 = 4, i22 = 10, i23 = 0 gives imax 10, imin 4 and an angle of 90.
    ''' </summary>
    Friend Sub GetSectionPrincipalInertias( _
        ByVal i33 As Double, ByVal i22 As Double, ByVal i23 As Double, _
        ByRef imax As Double, ByRef imin As Double, ByRef alpha As Double)

        Const MyTol As Double = 0.000001
        Dim DeltaImax As Double

        If Math.Abs((i22 - i33) / (i33 + i22)) < MyTol Then
            alpha = Math.PI / 4.0#
        Else
            alpha = 0.5 * Math.Atan(2.0# * i23 / (i22 - i33))
        End If
        If alpha < 0 Then alpha = alpha + Math.PI / 2.0#
        imax = _
            i33 * Math.Cos(alpha) ^ 2.0# + _
            i22 * Math.Sin(alpha) ^ 2.0# - _
            i23 * Math.Sin(2.0# * alpha)
        imin = _
            i33 * Math.Sin(alpha) ^ 2 + _
            i22 * Math.Cos(alpha) ^ 2 + _
            i23 * Math.Sin(2.0# * alpha)
        If imin > imax Then
            DeltaImax = imax
            imax = imin
            imin = DeltaImax
            alpha = alpha + Math.PI / 2.0#
        End If

        alpha = alpha * 180.0# / Math.PI

    End Sub

    ''' <summary>
    ''' Works the other way from GetSectionPrincipalInertias: from i33, i22 and a target imin it
    ''' returns i23 and the angle in degrees. It uses imax − imin = i33 + i22 − 2·imin and cos 2α =
    ''' (i33 − i22) / (imax − imin). When imin is within a millionth of half the sum, i23 and the
    ''' angle are zero. Example: i33 = 10, i22 = 4, imin = 2 gives cos 2α = 0.6, tan 2α = 4/3 and
    ''' i23 = 4; Math.Acos returns NaN for ratios outside −1 to 1.
    ''' </summary>
    Private Sub GetSectionCrossInertiaGivenImin( _
        ByVal i33 As Double, ByVal i22 As Double, _
        ByVal imin As Double, _
        ByRef i23 As Double, ByRef alpha As Double)

        Const MyTol As Double = 0.000001
        Dim DeltaAlpha As Double

        If Math.Abs((i33 + i22 - 2.0# * imin) / (i33 + i22)) < MyTol Then
            i23 = 0.0#
            alpha = 0.0#
        Else

            alpha = 0.5 * Math.Acos((i33 - i22) / (i33 + i22 - 2.0# * imin))

            DeltaAlpha = Math.Tan(2.0# * alpha)

            i23 = DeltaAlpha * (i33 - i22) / 2.0#

            alpha = alpha * 180.0# / Math.PI

        End If

    End Sub

    ''' <summary>
    ''' Polygon-only form. It passes zeros for the pipe values, so the pipe test fails and the
    ''' polygons are meshed.
    ''' </summary>
    Private Function CalcPropTorsion(ByRef PolygonList As List(Of cPropCalcPoly), _
                                     ByRef OneCalcProp As S_CalcProp, _
                                     ByVal BaseMaterialG As Double, _
                                     ByVal MinimumSectionThickness As Double, _
                                     ByVal TorsionLengthTolerance As Double) As Boolean
        Return CalcPropTorsion(PolygonList, OneCalcProp, BaseMaterialG, MinimumSectionThickness, TorsionLengthTolerance, 0, 0, 0, 0)
    End Function

    ''' <summary>
    ''' Meshes the section either as a pipe wall with optional core fill, when diameter, thickness
    ''' and pipe G are all positive, or from the polygons through modPolygonXY.MeshWorkingPolygons.
    ''' Each element's node order is then made counterclockwise, and node coordinates, element
    ''' connectivity and G ratios go to cJConst.Calculate. Its result becomes Torsion. A failed
    ''' polygon mesh returns False with Torsion unchanged.
    ''' </summary>
    Private Function CalcPropTorsion(ByRef PolygonList As List(Of cPropCalcPoly), _
                                     ByRef OneCalcProp As S_CalcProp, _
                                     ByVal BaseMaterialG As Double, _
                                     ByVal MinimumSectionThickness As Double, _
                                     ByVal TorsionLengthTolerance As Double, _
                                     ByVal pipeMaterialG As Double, _
                                     ByVal pipeFillMaterialG As Double, _
                                     ByVal pipeDiameter As Double, _
                                     ByVal pipeThickness As Double) As Boolean

        Dim NumberMeshPoints As Integer
        Dim MeshPoint() As modPolygonXY.S_PolyMeshPoint
        Dim NumberMeshAreas As Integer
        Dim MeshArea() As modPolygonXY.S_PolyMeshArea
        Dim Fxi() As Double
        Dim Fyi() As Double
        ' Passed to the polygon mesher together with the length tolerance and the minimum
        ' thickness.
        Dim MaxAspectRatio As Double = 0.1
        Dim Ctag() As Integer
        Dim NumberNodes As Integer
        Dim ElementNode(,) As Integer
        Dim ElementWeight() As Double
        Dim I As Integer
        Dim J As Integer


        '*************** Do torsion stuff now

        If pipeDiameter > 0 AndAlso pipeThickness > 0 AndAlso pipeMaterialG > 0 Then
            QuickMeshPipe(pipeMaterialG, pipeFillMaterialG, pipeDiameter, pipeThickness, _
                            NumberMeshPoints, MeshPoint, NumberMeshAreas, MeshArea)
        ElseIf modPolygonXY.MeshWorkingPolygons(PolygonList, _
                            NumberMeshPoints, MeshPoint, NumberMeshAreas, MeshArea, _
                            TorsionLengthTolerance, MaxAspectRatio, MinimumSectionThickness) = False Then
            Return False
        End If

        '************************************MESH
        CheckMeshAreaPointsCounterclockwise( _
                    MeshPoint, _
                    NumberMeshAreas, _
                    MeshArea)

        '************************************TORSION '
        'Fill point coordinates
        ReDim Fxi(NumberMeshPoints)
        ' Coordinates are copied into 1-based arrays indexed by the same point numbers the
        ' elements use.
        ReDim Fyi(NumberMeshPoints)
        ReDim Ctag(NumberMeshPoints)
        For I = 1 To NumberMeshPoints
            Fxi(I) = MeshPoint(I).x
            Fyi(I) = MeshPoint(I).y
            Ctag(I) = xMath.CLngX(MeshPoint(I).Tag)
        Next I

        'Fill element nodes and weights
        NumberNodes = NumberMeshAreas
        ' Each element gets four node slots; a three-node element leaves slot 4 at zero.
        ' ElementWeight is the element's G divided by the base G, so an element with twice the
        ' base G counts double.
        ReDim ElementNode(NumberNodes, 4)
        ReDim ElementWeight(NumberNodes)
        For I = 1 To NumberNodes
            ElementWeight(I) = MeshArea(I).MaterialG / BaseMaterialG
            For J = 1 To MeshArea(I).NumberPoints
                ElementNode(I, J) = MeshArea(I).Point(J)
            Next J
        Next I

        ' The weighted mesh goes to QuickAnalysis.cJConst.Calculate, and its returned value is
        ' stored as the section's torsion constant J.
        OneCalcProp.Torsion = QuickAnalysis.cJConst.Calculate(NumberMeshPoints, NumberNodes, Fxi, Fyi, ElementNode, ElementWeight, Nothing, Nothing)

    End Function

    ''' <summary>
    ''' For each element, the sign of the z component of (P2 − P1) × (P3 − P2) gives the turning
    ''' direction of its first three nodes. A negative value means clockwise, and the node list is
    ''' then reversed with node 1 kept first. Elements for which xMath cannot form the vectors or
    ''' the cross product are left unchanged.
    ''' </summary>
    Private Sub CheckMeshAreaPointsCounterclockwise( _
                ByVal MeshPoint() As modPolygonXY.S_PolyMeshPoint, _
                ByVal NumberMeshAreas As Integer, _
                ByRef MeshArea() As modPolygonXY.S_PolyMeshArea _
                )

        Dim NumberPoints As Integer
        Dim MyVector1(2) As Double
        Dim MyVector2(2) As Double
        Dim MyVector3(2) As Double
        Dim I As Integer
        Dim J As Integer
        Dim MyError As Double
        Dim TriangularEdges() As Integer
        Dim MyX(3) As Double
        Dim MyDummy As Double
        Dim MyY(3) As Double

        MyError = 1.0E-20

        For I = 1 To NumberMeshAreas
            ' Only the first three nodes decide the orientation; for a convex element that matches
            ' the orientation of the whole element.
            For J = 1 To 3
                MyX(J) = MeshPoint(MeshArea(I).Point(J)).x
                MyY(J) = MeshPoint(MeshArea(I).Point(J)).y
            Next J

            'Get Delta1
            If xMath.Vector(MyVector1, MyDummy, _
                       MyX(1), MyY(1), 0.0#, MyX(2), _
                       MyY(2), 0.0#) = False Then GoTo NextI

            'Get Delta2
            If xMath.Vector(MyVector2, MyDummy, _
                       MyX(2), MyY(2), 0.0#, MyX(3), _
                       MyY(3), 0.0#) = False Then GoTo NextI

            'Get Cross Product
            If xMath.CrossProduct(MyVector1, MyVector2, MyVector3, 1.0E-20) = False Then GoTo NextI
            'Get Z component If less than 0 then clockwise
            If MyVector3(2) < 0.0# Then
                'Switch If clock wise
                TriangularEdges = CType(MeshArea(I).Point.Clone(), Integer())
                ' The loop reads from the cloned copy so the in-place reversal never reads a slot
                ' it has already overwritten. For nodes a, b, c, d it writes d, c, b into slots 2
                ' to 4, giving a, d, c, b.
                NumberPoints = MeshArea(I).NumberPoints + 1
                For J = 2 To MeshArea(I).NumberPoints
                    NumberPoints = NumberPoints - 1
                    'Set the normal Point to array 2
                    MeshArea(I).Point(J) = TriangularEdges(NumberPoints)
                Next J
            End If

NextI:
        Next I
    End Sub

    ''' <summary>
    ''' Tags the mesh points that lie on section boundaries. Every element side becomes an edge, and
    ''' a side shared by two elements appears twice, in either direction, so both copies are killed
    ''' and only boundary sides survive. The surviving edges are chained into polygons by
    ''' modPolygonXY.CreatePolysFromSectionEdgesLines. Each mesh point within MyTol of a polygon
    ''' vertex then receives a Tag taken from that polygon's position in the list.
    ''' </summary>
    Private Sub FillPointConstraintNumbers( _
                ByVal NumberMeshPoints As Integer, ByRef MeshPoint() As modPolygonXY.S_PolyMeshPoint, _
                ByVal NumberMeshAreas As Integer, ByVal MeshArea() As modPolygonXY.S_PolyMeshArea, _
                ByVal MyTol As Double)
        Dim TCEdge() As S_TCEdge
        Dim NumberEdges As Integer
        Dim I As Integer
        Dim J As Integer
        Dim K As Integer
        Dim PolygonList As List(Of cPropCalcPoly) = Nothing
        Dim X1 As Double
        Dim X2 As Double
        Dim Y1 As Double
        Dim Y2 As Double
        Dim NX() As Double
        Dim NY() As Double
        Dim DisTance As Double
        Dim DumRatio As Double
        Dim EdgePoint1() As Integer
        Dim EdgePoint2() As Integer

        '***************************************************************************************************
        '   This function fills the constraint(cross sectional analysis point constraint number) to each point
        '   that is on the outside edge boundary..
        '***************************************************************************************************

        'Fill edge
        NumberEdges = 0
        ' The first pass only counts sides so TCEdge can be sized once. The second pass fills
        ' them, closing each element by joining its last node back to node 1.
        For I = 1 To NumberMeshAreas
            NumberEdges = NumberEdges + MeshArea(I).NumberPoints
        Next I
        ReDim TCEdge(NumberEdges)
        'Fill edge point locations
        NumberEdges = 0
        For I = 1 To NumberMeshAreas
            For J = 1 To MeshArea(I).NumberPoints
                NumberEdges = NumberEdges + 1
                TCEdge(NumberEdges).Alive = True
                TCEdge(NumberEdges).Point1 = MeshArea(I).Point(J)
                If J = MeshArea(I).NumberPoints Then
                    TCEdge(NumberEdges).Point2 = MeshArea(I).Point(1)
                Else
                    TCEdge(NumberEdges).Point2 = MeshArea(I).Point(J + 1)
                End If
            Next J
        Next I
        'Get rid of edges sharing same points
        For I = 1 To NumberEdges
            ' Each live edge is compared with every later one, and a match in either direction
            ' marks both dead. Example: element sides 3→7 and 7→3 cancel, leaving neither.
            If TCEdge(I).Alive = True Then
                For J = I + 1 To NumberEdges
                    'make sure is not same edge
                    If TCEdge(I).Point1 = TCEdge(J).Point1 Then
                        If TCEdge(I).Point2 = TCEdge(J).Point2 Then
                            'if they have the same points then make them not alive
                            TCEdge(I).Alive = False
                            TCEdge(J).Alive = False
                        End If
                    ElseIf TCEdge(I).Point1 = TCEdge(J).Point2 Then
                        If TCEdge(I).Point2 = TCEdge(J).Point1 Then
                            'if they have the same points then make them not alive
                            TCEdge(I).Alive = False
                            TCEdge(J).Alive = False
                        End If
                    End If
                Next J
            End If
        Next I

        'Clean up dead edges
        modPropCalc.CleanEdge(NumberEdges, TCEdge)

        'Get any edges totally within another one
        For I = 1 To 0
            If TCEdge(I).Alive = True Then
                X1 = MeshPoint(TCEdge(I).Point1).x
                Y1 = MeshPoint(TCEdge(I).Point1).y
                X2 = MeshPoint(TCEdge(I).Point2).x
                Y2 = MeshPoint(TCEdge(I).Point2).y
                DisTance = Math.Sqrt((X2 - X1) ^ 2.0# + (Y2 - Y1) ^ 2.0#)
                For J = I + 1 To NumberEdges
                    If xMath.PointonLineXYWithTol(MeshPoint(TCEdge(J).Point1).x, MeshPoint(TCEdge(J).Point1).y, _
                    X1, Y1, X2, Y2, 0.0#, DumRatio) AndAlso _
                    (DumRatio * DisTance > MyTol And DisTance - DumRatio * DisTance > MyTol) Then 'eliminate both
                        TCEdge(I).Alive = False
                        TCEdge(J).Alive = False
                        Exit For
                    End If
                    If xMath.PointonLineXYWithTol(MeshPoint(TCEdge(J).Point2).x, MeshPoint(TCEdge(J).Point2).y, _
                    X1, Y1, X2, Y2, 0.0#, DumRatio) AndAlso _
                    (DumRatio * DisTance > MyTol And DisTance - DumRatio * DisTance > MyTol) Then 'eliminate both
                        TCEdge(I).Alive = False
                        TCEdge(J).Alive = False
                        Exit For
                    End If
                Next J
            End If
        Next I
        CleanEdge(NumberEdges, TCEdge)

        ' NX and NY are 1-based coordinate copies in the form CreatePolysFromSectionEdgesLines
        ' takes.
        ReDim NX(NumberMeshPoints)
        ReDim NY(NumberMeshPoints)
        For J = 1 To NumberMeshPoints
            NX(J) = MeshPoint(J).x
            NY(J) = MeshPoint(J).y
        Next J

        'Make polygons from the remaining edges
        ReDim EdgePoint1(NumberEdges)
        ReDim EdgePoint2(NumberEdges)
        For J = 1 To NumberEdges
            EdgePoint1(J) = TCEdge(J).Point1
            EdgePoint2(J) = TCEdge(J).Point2
        Next J
        modPolygonXY.CreatePolysFromSectionEdgesLines( _
                    NumberMeshPoints, NX, NY, NumberEdges, EdgePoint1, EdgePoint2, _
                    PolygonList, MyTol)

        'Now tag the points on each boundary
        For K = 0 To PolygonList.Count - 1
            ' Each polygon vertex tags the first mesh point within MyTol of it. The tag is "-1"
            ' for K = 1 and K − 1 as text otherwise, so K = 0 also gives "-1", K = 2 gives "1" and
            ' K = 3 gives "2".
            For J = 0 To PolygonList(K).Points.Count - 1
                X1 = PolygonList(K).Points(J).X
                Y1 = PolygonList(K).Points(J).Y
                For I = 1 To NumberMeshPoints
                    X2 = MeshPoint(I).x
                    Y2 = MeshPoint(I).y
                    If Math.Sqrt((X2 - X1) ^ 2.0# + (Y2 - Y1) ^ 2.0#) < _
                        MyTol Then
                        If K = 1 Then
                            MeshPoint(I).Tag = "-1"
                            Exit For
                        Else
                            MeshPoint(I).Tag = CStr(K - 1)
                            Exit For
                        End If
                    End If
                Next I
            Next J
        Next K

    End Sub

    ''' <summary>
    ''' Compacts the 1-based edge array in place, keeping only Alive edges in their original order,
    ''' then sets NumberEdges to the survivor count and shrinks the array. Example: alive flags T,
    ''' F, T, T, F on five edges leave three edges, the former 1, 3 and 4.
    ''' </summary>
    Public Sub CleanEdge( _
            ByRef NumberEdges As Integer, ByRef Edge() As S_TCEdge)
        Dim dumEdge() As S_TCEdge
        Dim i1 As Integer
        Dim I As Integer
        Dim J As Integer


        '***************************************************************************************************
        '   This function cleans an array of edges
        '***************************************************************************************************

        'Get rid of dead edges
        ReDim dumEdge(NumberEdges)
        dumEdge(0).Initialize()
        For I = 1 To NumberEdges
            dumEdge(I) = Edge(I).Clone()
        Next I
        i1 = 0
        For J = 1 To NumberEdges
            If dumEdge(J).Alive = True Then
                i1 = i1 + 1
                Edge(i1) = dumEdge(J).Clone()
            End If
        Next J
        'Set redone
        NumberEdges = i1
        ReDim Preserve Edge(NumberEdges)

    End Sub

    ''' <summary>
    ''' Builds a structured mesh of a circular pipe centred at (diameter/2, diameter/2), so all
    ''' coordinates are non-negative. Each ring has 24 points, the rings step inward through the
    ''' wall, and four-node elements join neighbouring rings. When fillMaterialG is positive, the
    ''' core is meshed as well, with further rings about diameter/10 apart and a closing fan of
    ''' triangles to a centre point, sharing the wall's innermost ring. Point and element arrays are
    ''' 1-based with slot 0 initialized.
    ''' </summary>
    Public Sub QuickMeshPipe(ByVal MaterialG As Double, ByVal fillMaterialG As Double, ByVal diameter As Double, ByVal thickness As Double, _
        ByRef NumberMeshPoints As Integer, ByRef MeshPoint() As modPolygonXY.S_PolyMeshPoint, _
        ByRef NumberMeshAreas As Integer, ByRef MeshArea() As modPolygonXY.S_PolyMeshArea)

        Dim NumDivision As Integer = 24
        Dim Theta As Double
        Dim Cost As Double
        Dim Sint As Double
        Dim Radius() As Double
        Dim i As Integer
        Dim j As Integer
        Dim index As Integer
        Dim NumRadialDivision As Integer
        Dim NumFillDivision As Integer
        Dim radialdisplacement As Double
        Dim PrevNumberMeshPoints As Integer

        ' The radial step is one tenth of the diameter. A wall thicker than two steps gets
        ' ceiling(thickness / step) divisions, since CInt(-Int(-v)) rounds up; a thinner wall gets
        ' 2. Example: diameter 10 and thickness 3.5 give step 1 and 4 divisions, while thickness
        ' 0.5 gives 2.
        radialdisplacement = diameter / 10.0#
        If thickness > 2 * radialdisplacement Then
            NumRadialDivision = CInt(-Int(-thickness / radialdisplacement))
        Else
            NumRadialDivision = 2
        End If
        ' There are (divisions + 1) rings of 24 points and divisions × 24 four-node elements.
        ' Example: 2 divisions give 72 points and 48 elements.
        NumberMeshPoints = (NumRadialDivision + 1) * NumDivision
        ReDim MeshPoint(NumberMeshPoints)
        MeshPoint(0).Initialize()
        NumberMeshAreas = NumRadialDivision * NumDivision
        ReDim MeshArea(NumberMeshAreas)
        MeshArea(0).Initialize()
        'Form grid
        ReDim Radius(NumRadialDivision + 1)
        For j = 1 To NumRadialDivision + 1
            ' Ring 1 is the outer surface and ring NumRadialDivision + 1 the inner one. VB's /
            ' operator always divides in floating point, so (j − 1) / NumRadialDivision is a true
            ' fraction. Example: diameter 10, thickness 0.5 and 2 divisions give radii 5, 4.75 and
            ' 4.5.
            Radius(j) = diameter / 2.0# - (j - 1) / NumRadialDivision * thickness
        Next j
        For i = 1 To NumDivision
            Theta = 2 * Math.PI * (i - 1) / NumDivision
            Cost = Math.Cos(Theta)
            Sint = Math.Sin(Theta)
            'Set outside radii
            For j = 1 To NumRadialDivision + 1
                ' Points are numbered ring by ring: index = 24·(ring − 1) + angle step, so ring j
                ' holds points 24·(j − 1) + 1 through 24·j.
                index = NumDivision * (j - 1) + i
                MeshPoint(index).Initialize()
                MeshPoint(index).Alive = True
                MeshPoint(index).x = diameter / 2.0# + Cost * Radius(j)
                MeshPoint(index).y = diameter / 2.0# + Sint * Radius(j)
            Next j
        Next i
        'make rings 
        index = 0
        For j = 1 To NumRadialDivision
            For i = 1 To NumDivision
                index = index + 1
                MeshArea(index).Initialize()
                MeshArea(index).Alive = True
                MeshArea(index).MaterialG = MaterialG
                MeshArea(index).NumberPoints = 4
                ReDim MeshArea(index).Point(MeshArea(index).NumberPoints)
                ' Each cell's nodes run (ring j, step i), (j, i + 1), (j + 1, i + 1), (j + 1, i).
                ' At i = 24 the next step wraps to 1, which closes the ring.
                MeshArea(index).Point(1) = (j - 1) * NumDivision + i
                If i = NumDivision Then
                    MeshArea(index).Point(2) = (j - 1) * NumDivision + 1
                    MeshArea(index).Point(3) = j * NumDivision + 1
                Else
                    MeshArea(index).Point(2) = (j - 1) * NumDivision + i + 1
                    MeshArea(index).Point(3) = j * NumDivision + i + 1
                End If
                MeshArea(index).Point(4) = (j) * NumDivision + i
            Next i
        Next j
        ' The core is filled only for a positive fill G; otherwise the pipe stays hollow.
        If fillMaterialG > 0 Then
            'Fill pie
            NumFillDivision = CInt(-Int(-(diameter / 2.0# - thickness) / radialdisplacement))
            index = (NumFillDivision - 1) * NumDivision + 1


            ReDim Preserve MeshPoint(NumberMeshPoints + index)

            ReDim Radius(NumFillDivision - 1)
            For j = 1 To NumFillDivision - 1
                ' Radius(j) = (1 − j / NumFillDivision) × inner radius, so the core rings shrink
                ' evenly toward the centre.
                Radius(j) = (1.0# - j / NumFillDivision) * (diameter / 2.0# - thickness)
            Next j
            For i = 1 To NumDivision
                Theta = 2 * Math.PI * (i - 1) / NumDivision
                Cost = Math.Cos(Theta)
                Sint = Math.Sin(Theta)
                'Set inside radii
                For j = 1 To NumFillDivision - 1
                    index = NumberMeshPoints + NumDivision * (j - 1) + i
                    MeshPoint(index).Initialize()
                    MeshPoint(index).Alive = True
                    MeshPoint(index).x = diameter / 2.0# + Cost * Radius(j)
                    MeshPoint(index).y = diameter / 2.0# + Sint * Radius(j)
                Next j
            Next i
            ' After the loops, index is the last core-ring point. The next index is the centre,
            ' and NumberMeshPoints becomes that index, so the centre is the final point.
            index = index + 1
            NumberMeshPoints = index
            MeshPoint(index).Initialize()
            MeshPoint(index).Alive = True
            MeshPoint(index).x = diameter / 2.0#
            MeshPoint(index).y = diameter / 2.0#
            index = NumFillDivision * NumDivision

            ReDim Preserve MeshArea(NumberMeshAreas + index)

            ' PrevNumberMeshPoints = 24·NumRadialDivision is the offset to the wall's innermost
            ' ring. Core band j = 1 therefore reuses those wall points and later bands map onto
            ' the appended rings, so core and wall share nodes. Example: with 2 wall divisions the
            ' offset is 48, band 1 uses points 49–72 and band 2 uses 73–96.
            PrevNumberMeshPoints = NumDivision * NumRadialDivision
            'make rings 
            index = NumberMeshAreas
            For j = 1 To NumFillDivision
                For i = 1 To NumDivision
                    index = index + 1
                    MeshArea(index).Initialize()
                    MeshArea(index).Alive = True
                    MeshArea(index).MaterialG = fillMaterialG
                    ' The innermost band (j = NumFillDivision) is a fan of triangles from each
                    ' neighbouring pair on the last ring to the centre point; the other bands are
                    ' four-node cells like the wall's.
                    If j = NumFillDivision Then
                        MeshArea(index).NumberPoints = 3
                        ReDim MeshArea(index).Point(MeshArea(index).NumberPoints)
                        MeshArea(index).Point(1) = (j - 1) * NumDivision + i + PrevNumberMeshPoints
                        If i = NumDivision Then
                            MeshArea(index).Point(2) = (j - 1) * NumDivision + 1 + PrevNumberMeshPoints
                        Else
                            MeshArea(index).Point(2) = (j - 1) * NumDivision + i + 1 + PrevNumberMeshPoints
                        End If
                        MeshArea(index).Point(3) = NumberMeshPoints
                    Else
                        MeshArea(index).NumberPoints = 4
                        ReDim MeshArea(index).Point(MeshArea(index).NumberPoints)
                        MeshArea(index).Point(1) = (j - 1) * NumDivision + i + PrevNumberMeshPoints
                        If i = NumDivision Then
                            MeshArea(index).Point(2) = (j - 1) * NumDivision + 1 + PrevNumberMeshPoints
                            MeshArea(index).Point(3) = (j) * NumDivision + 1 + PrevNumberMeshPoints
                        Else
                            MeshArea(index).Point(2) = (j - 1) * NumDivision + i + 1 + PrevNumberMeshPoints
                            MeshArea(index).Point(3) = (j) * NumDivision + i + 1 + PrevNumberMeshPoints
                        End If
                        MeshArea(index).Point(4) = (j) * NumDivision + i + PrevNumberMeshPoints
                    End If
                Next i
            Next j
            ' NumberMeshAreas now counts the wall and core elements together.
            NumberMeshAreas = index
        End If

    End Sub
#End Region

End Module
