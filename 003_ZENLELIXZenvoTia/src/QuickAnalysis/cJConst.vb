Imports System.Math
Imports ZENLELIX.QuickAnalysis

Namespace QuickAnalysis
''' <summary>
''' Computes the torsional constant of a cross-section using a plate model whose only freedom is
''' out-of-plane warping.
''' </summary>
Public Class cJConst
    Inherits ZenleLix.QuickAnalysis.cQuickAnalysis
#Region "Calculate"

    ''' <summary>
    ''' Arrays are 1-based: x and y run 1..nNode, node(iElem, 1..4) holds 0 in column 4 for a
    ''' triangle, and gConst runs 1..nElem. When stress is passed it is added to, so it must start
    ''' zeroed; on return it holds per-node averages. Returns 0 when the run fails and the error is
    ''' caught.
    ''' </summary>
    Public Overloads Shared Function Calculate(ByVal nNode As Integer, ByVal nElem As Integer, _
                                               ByRef x() As Double, ByRef y() As Double, ByRef node As Integer(,), ByRef gConst() As Double, _
                                               Optional ByRef stress(,) As Double = Nothing, Optional ByVal fileName As String = Nothing) As Double
        Dim Xloc(2, 4) As Double '--- Local nodal coordinates, for the component element
        Dim dGlobForce(4) As Double '--- Nodal forces, global coordinate
        Dim torJ As Double '--- output torsional constant value, at the end of the analysis
        Dim modG As Double '--- Material shear modulus
        Dim nodeTorsion As Integer '--- The node whose U3 displacement is needed. Requested from the results engine.
        Dim dictPropMatRecID As Dictionary(Of Double, Integer)

#Region "QA objects"
        Dim elemLoadForce As ZenleLix.SAPFire.cElemloadForce
        Dim joint As ZenleLix.SAPFire.cJoint
        Dim loadPattern As ZenleLix.SAPFire.cLoadPatternStruct
        Dim nodeObj As ZenleLix.SAPFire.cNode
        Dim plane As ZenleLix.SAPFire.cPlane
        Dim propMat As ZenleLix.SAPFire.cPropMaterial
        Dim propPlane As ZenleLix.SAPFire.cPropPlane
        Dim matElastic As ZenleLix.SAPFire.cRecPropMatElastic
        Dim matAge As ZenleLix.SAPFire.cRecPropMatAgeCebFip
        Dim matThermal As ZenleLix.SAPFire.cRecPropMatHeat
        Dim tempMat As ZenleLix.SAPFire.cTemperatureMaterial
#End Region

#Region "Indices"
        Dim iCase As Integer
        Dim iElem As Integer
        Dim iNode As Integer
        Dim iTemp As Integer
        Dim iDirection As Integer
        Dim iDofStruct As Integer
        Dim i As Integer
#End Region

        ' The result stays 0 unless every step through the stress averaging completes.
        Calculate = 0.0
        torJ = 0.0

        '--- Set up the finite element model
        Dim analysisModel As ZenleLix.SAPFire.cAnalysisModel = Nothing

        Try
            If String.IsNullOrEmpty(fileName) Then
                analysisModel = cQuickAnalysis.OpenQuickAnalysis(Nothing)
            Else
                analysisModel = cQuickAnalysis.OpenQuickAnalysis(fileName)
            End If

#Region "Activate DoFs"
            analysisModel.IsActiveDofStruct(1) = False
            analysisModel.IsActiveDofStruct(2) = False
            ' Only the out-of-plane translation is active, so the solved U3 field is the warping
            ' displacement.
            analysisModel.IsActiveDofStruct(3) = True '//We only analyse the Z translation (out of plane torsion)
            For iDofStruct = 4 To 6
                analysisModel.IsActiveDofStruct(iDofStruct) = False
            Next
#End Region

#Region "Mass Sources"
            '//Previously, the mass source default was left at the mass default, which was 0.05 * gravity in all directions
            '//We assume that in the "old" version 12 quick analysis program, masses were all taken as 0.05 * gravity (around z). . .
            '//If this isn't the case, we would be better off relying on the software default, anyhow. . .
            Dim ms As Integer = 1
            Dim massSource As ZenleLix.SAPFire.cMassSource = analysisModel.AddMassSource(ms)
            massSource.Factor(0) = 1.0
            analysisModel.TagMassSourceDefault = ms
#End Region

#Region "Joints"
            '--- Add the nodes to the database
            For iNode = 1 To nNode
                nodeObj = analysisModel.AddNode(iNode)
                nodeObj.Coord(1) = x(iNode)
                nodeObj.Coord(2) = y(iNode)
                nodeObj.Coord(3) = 0.0
                nodeObj = Nothing

                joint = analysisModel.AddJoint(iNode)
                joint.TagNode(1) = iNode
                joint = Nothing
            Next
#End Region

#Region "Load Patterns"
            '--- Add a load pattern structure which is automatically tagged as the first load case
            iCase = 1
            loadPattern = analysisModel.AddLoadPatternStruct(iCase)
            For iDirection = 1 To 3
                ' Zero gravity leaves the nodal forces added below as the only load.
                loadPattern.Gravity(iDirection) = 0.0
            Next iDirection
            loadPattern = Nothing
#End Region

#Region "Define Material Properties"
            dictPropMatRecID = New Dictionary(Of Double, Integer)()
            Dim id As Integer = 0
            For iElem = 1 To nElem
                '--- Obtain the element's shear modulus
                modG = gConst(iElem)

                '//Prop Mats
                If dictPropMatRecID.TryGetValue(modG, iTemp) = False Then
                    id = id + 1
                    dictPropMatRecID.Add(modG, id)

                    '--- Add the Property Material
                    propMat = analysisModel.AddPropMaterial(id)
                    propMat.TypeSymmetry = SAPFire.cPropMaterial.eTypeSymmetry.eIsotropic
                    '--- Add the Recorded Property Material Elastic
                    matElastic = propMat.AddRecPropMatElastic()
                    matElastic.Temperature = 0.0
                    matElastic.Mass = 0.0
                    matElastic.Weight = 0.0
                    ' With every Poisson ratio at 0, E = 2G keeps G = E / (2(1 + nu)) consistent.
                    ' For example, G = 80 gives E = 160.
                    Dim E As Double = 2 * modG
                    For i = 1 To 3
                        matElastic.YoungsModulus(i) = E
                        matElastic.ShearModulus(i) = modG
                    Next i
                    For i = 1 To 15
                        matElastic.PoissonRatio(i) = 0.0
                    Next i
                    For i = 1 To 6
                        matElastic.Alpha(i) = 0.0
                    Next i
                    matElastic.DampingModal = 0.0
                    matElastic.DampingViscousMass = 0.0
                    matElastic.DampingViscousStiff = 0.0
                    matElastic.DampingHystereticMass = 0.0
                    matElastic.DampingHystereticStiff = 0.0
                    matElastic = Nothing
                    '--- Add Recorded Property Material Heat
                    matThermal = propMat.AddRecPropMatHeat()
                    matThermal.Temperature = 0.0
                    matThermal.Capacity = 0.0
                    For i = 1 To 6
                        matThermal.Conduct(i) = 0.0
                    Next i
                    For i = 1 To 6
                        matThermal.Permeability(i) = 0.0
                    Next i
                    matThermal = Nothing
                    '--- Add Recorded Property Material Age CEB-FIP
                    matAge = propMat.AddRecPropMatAgeCebFip()
                    matAge.Temperature = 0.0
                    matAge.ConsiderRelaxSteel = False
                    matAge = Nothing
                    propMat = Nothing
                    propPlane = analysisModel.AddPropPlane(id)
                    ' Unit thickness keeps the stiffness per unit thickness, and the plate carries
                    ' only the U3 freedom.
                    propPlane.Thickness = 1.0
                    propPlane.AngleMaterial = 0.0
                    propPlane.TagPropMaterial = id
                    propPlane.TypeBehavior = ZenleLix.SAPFire.cPropPlane.eTypeBehavior.ePlaneBending
                    propPlane.UseIncompatible = True
                    propPlane = Nothing

                    iTemp = id
                End If

                '--- Define the element and add it to the database
                plane = analysisModel.AddPlane(iElem)
                plane.TagNode(1) = node(iElem, 1)
                plane.TagNode(2) = node(iElem, 2)
                ' The plate takes its corners as input nodes 1, 2, 4, 3, so TagNode(3) and
                ' TagNode(4) hold input nodes 4 and 3. The load loop below swaps them back so each
                ' force lands on the node it was computed for.
                plane.TagNode(3) = node(iElem, 4)
                plane.TagNode(4) = node(iElem, 3)
                plane.TagPropPlane = iTemp
                plane.AngleLocalAxes = 0.0
                tempMat = plane.AddTemperatureMaterial()
                tempMat.Value = 0.0
                tempMat.TagNodePattern = 0
                tempMat = Nothing
                For iNode = 1 To 3
                    Xloc(1, iNode) = x(node(iElem, iNode))
                    Xloc(2, iNode) = y(node(iElem, iNode))
                Next iNode
                Dim Triangle As Boolean
                ' A fourth node of 0 marks a triangle, which is handled as a quad with node 4
                ' collapsed onto node 3. The Gauss points stay inside the element, so the Jacobian
                ' there stays nonzero.
                If node(iElem, 4) = 0 Then
                    Triangle = True
                    Xloc(1, 4) = x(node(iElem, 3))
                    Xloc(2, 4) = y(node(iElem, 3))
                Else
                    Triangle = False
                    Xloc(1, 4) = x(node(iElem, 4))
                    Xloc(2, 4) = y(node(iElem, 4))
                End If

#Region "Compute the element force"
                '--- Obtain the element forces
                Call Force(Xloc, modG, Triangle, dGlobForce)

                For iNode = 1 To 4
                    ' Zero components add no load record.
                    If dGlobForce(iNode) <> 0.0 Then
                        Dim TagNodeFE As Integer
                        ' This undoes the 3/4 swap made when tagging the plate, so local force j
                        ' always goes to joint node(iElem, j). For a triangle, local node 4
                        ' repeats node 3 and plate TagNode(3) is 0, so its share goes to node 3.
                        If iNode = 3 Or (iNode = 4 And Triangle) Then
                            TagNodeFE = 4
                        ElseIf iNode = 4 Then
                            TagNodeFE = 3
                        Else
                            TagNodeFE = iNode
                        End If
                        joint = analysisModel.Joint(plane.TagNode(TagNodeFE))
                        elemLoadForce = joint.AddElemloadStructForce()
                        elemLoadForce.TagLoadPattern = iCase
                        elemLoadForce.TagCoordSys = 0 '//Global coordinate system
                        elemLoadForce.Value = dGlobForce(iNode)
                        elemLoadForce.Component = ZenleLix.SAPFire.cElemloadForce.eComponent.eElemload3LoadPatternStructForceTorque
                        elemLoadForce = Nothing
                        joint = Nothing
                    End If
                Next iNode
#End Region

                plane = Nothing
            Next iElem
            dictPropMatRecID = Nothing
#End Region

            '--- Add a load case to initialize all parameters of the load cases
            analysisModel.Job.CaseInit()
            analysisModel.Job.CaseLoadSet(iCase)
            '--- Add a static linear load case
            Dim nl As Integer = 0 '--- No Nonlinear static effects
            Dim name As String = "STAT1" '--- Name of static load case
            Dim nameLen As Integer = name.Length
            Dim type As String = "" '--- Name of the bridge object employed in the load definition
            Dim nameType As Integer = 0 '--- Length of "type"
            Dim child As String = "" '--- Name of the child in the bridge of the type object used
            Dim nameChild As Integer = 0 '--- Length of name child
            Dim nforce As Integer = 1 '--- Max number of force control pairs
            analysisModel.Job.CaseStaticLin(name, type, nforce, nl)
            '--- Assembles a structure stiffness from linear or nonlinear effects of selected elements, joints, ties, and springs called Type of stiffness
            Dim nLoad As Integer = 1
            Dim typeStif As Integer = ZenleLix.SAPFire.cConstant.TypeLoadApplyLoad '//Self weight and point loads
            Dim iPattern As Integer = 0, iPatternVar As Integer = 0
            Dim iStifVar As Integer = 0, iNonLinVar As Integer = 0
            Dim stif2Elastic As Boolean = False
            Dim gravity As Double = 1.0, factMass As Double = 0.0, angXX As Double = 1.0, angYY As Double = 0.0
            Dim angZZ As Double = 0.0, scaleFactor As Double = 1.0
            Call analysisModel.Job.CaseLoadAss01(nl, nLoad, typeStif, iCase, iPattern, iPatternVar, iStifVar, iNonLinVar, stif2Elastic, gravity, factMass, angXX, angYY, angZZ, scaleFactor)
            analysisModel.Job.SetDumpStiffCase(0)
            '//We need to indicate that the case must be run.
            analysisModel.Job.CaseSetAllToRun()
            '--- Run QA
            Dim status As Integer = RunQuickAnalysis(analysisModel)

            ' A nonzero status aborts before any results are read.
            If status <> 0 Then
                Throw New Exception("Fatal error running analysis! Error code: " & status)
            End If

            '--- Obtain the output results
            Dim j As Integer
            ' Index 0 of these arrays is unused, since joints are numbered 1..nNode.
            Dim vecJoint(nNode) As Integer, displ(3 * nNode) As Double
            Dim maxx As Integer, maxy As Integer, nValue As Integer
            Dim indexJoint() As Integer, exclude As Integer
            Dim lpc() As Integer
            Dim outputset() As Integer, nstepJoint() As Integer, itemDuplifacter() As Integer
            Dim flagOutput() As Double
            Dim typeElmOut() As Integer, code As Integer, descr As Integer
            Dim statusCase As Integer
            Dim jointResponseReq() As Integer, stepJointResponse() As Integer, lc() As Integer
            Dim endCase() As Integer, endStep() As Integer, numSteps As Integer, numValues As Integer
            Dim stepStress() As Double, plateResponseReq() As Integer

#Region "Displacements"
            For j = 1 To nNode
                vecJoint(j) = j
                displ(cQuickAnalysis.Index2D(1, j, 3)) = 0.0
                displ(cQuickAnalysis.Index2D(2, j, 3)) = 0.0
                displ(cQuickAnalysis.Index2D(3, j, 3)) = 0.0
            Next j
            '--- Default values of degrees of freedom
            maxx = 0
            maxy = 0
            '--- Request output in step 1 of the load case named static load case #1
            ReDim nstepJoint(1), outputset(1), itemDuplifacter(1), lpc(1), typeElmOut(1), plateResponseReq(1), flagOutput(1)
            numValues = 1
            ReDim stepJointResponse(numValues)
            stepJointResponse(1) = 43
            '--- Item duplifacter
            exclude = 0
            nValue = 1
            ReDim indexJoint(1), jointResponseReq(1), lc(1), endCase(1), endStep(1), stepStress(1)

            analysisModel.Job.CaseGetStatus(nl, statusCase, code, descr)

            ' Results are read only from a completed case.
            If statusCase <> ZenleLix.SAPFire.cConstant.StatusCaseComplete Then
                Throw New Exception("Failed to complete load case " & name & "!")
            End If
            '--- Request Table Type Identifier
            jointResponseReq(1) = ZenleLix.SAPFire.cConstant.TypeRequestStep
            '--- Define the joint type requested
            indexJoint(1) = 1
            '--- First case load
            lc(1) = nl
            '--- First step
            endCase(1) = code
            '--- Last step
            endStep(1) = descr
            ' For example, code = 1 and descr = 1 give one step.
            numSteps = 1 + descr - code '//one step per value (in a static case)

            Dim jointDispl(numSteps * numValues * nNode) As Double

            '--- Displacements
            Call analysisModel.Job.JointResponse(jointDispl, stepJointResponse, vecJoint, displ, indexJoint, jointResponseReq, lc, endCase, endStep, stepStress, nstepJoint, outputset, itemDuplifacter, lpc, typeElmOut, plateResponseReq, flagOutput, numValues, numSteps, nNode, nValue, maxx, maxy, exclude)
#End Region

            Dim u(4) As Double

            TorJ = 0

            For iElem = 1 To nElem
                For iNode = 1 To 4
                    nodeTorsion = node(iElem, iNode)

                    ' A zero fourth node means a triangle. Its collapsed node 4 reuses node 3's
                    ' coordinates and displacement, matching the load model.
                    If nodeTorsion = 0 Then
                        nodeTorsion = node(iElem, 3)
                    End If

                    Xloc(1, iNode) = x(nodeTorsion)
                    Xloc(2, iNode) = y(nodeTorsion)
                    ' This reads the U3 result of the first requested value for this node.
                    u(iNode) = jointDispl(cQuickAnalysis.Index3D(1, nodeTorsion, 1, numValues, nNode))
                Next
                '--- Sum the torisonal constant of the element to the overall value
                Call SumTorJ(Xloc, u, False, TorJ, gConst(iElem), iElem, node, stress)
            Next

#Region "Stress - Averaging"
            '--- This computes the average stress for each joint (based on the number of elements adjacent to that joint - recorded in the stress matrix)
            If stress IsNot Nothing Then
                For iNode = 1 To nNode
                    For j = 1 To 3
                        ' A node touched by no element keeps a count of 0 and is left undivided.
                        If stress(iNode, 0) <> 0 Then
                            stress(iNode, j) = stress(iNode, j) / stress(iNode, 0)
                        End If
                    Next j
                Next iNode
            End If
#End Region

            Calculate = TorJ
        Catch ex As Exception When cQuickAnalysis.PROGRAMFORRELEASE
            Calculate = 0.0

            MsgBox("Error calculating torsional constant: " & ex.Message, MsgBoxStyle.Exclamation)
        Finally
            CloseQuickAnalysis(analysisModel, False)
        End Try
    End Function

#End Region

#Region "Shape function and Jacobian"
    Private Shared Sub Shape(ByVal ss As Double, ByVal tt As Double, ByRef X(,) As Double, ByRef shp(,) As Double, ByRef XSJ As Double, ByVal Triangle As Boolean)
        Static r As Double() = {0, -1 / 2, 1 / 2, 1 / 2, -1 / 2}
        Static s As Double() = {0, -1 / 2, -1 / 2, 1 / 2, 1 / 2}
        Dim nDim As Integer, nShape As Integer, i As Integer, j As Integer, k As Integer, temp As Double
        Dim XS(2, 2) As Double '--- Jacobian's inverse matrix, XS

        '--- Geometrical characteristics of a 2D plane
        nDim = 2    '--- Two dimensions
        nShape = 4  '--- 4 Shape functions
        '--- Shape function derivatives
        For i = 1 To 4
            ' r and s hold nodal coordinates of +-1/2, so N = (0.5 + r*ss)(0.5 + s*tt) equals the
            ' bilinear (1 +- ss)(1 +- tt)/4. At ss = tt = 0 each N is 0.25. Row 3 holds N, and
            ' rows 1 and 2 hold the derivatives in ss and tt until they are converted below.
            shp(3, i) = (0.5 + r(i) * ss) * (0.5 + s(i) * tt)
            shp(1, i) = r(i) * (0.5 + s(i) * tt)
            shp(2, i) = s(i) * (0.5 + r(i) * ss)
        Next i

        '--- J^T
        Dim xsj_temp(2, 2) As Double
        For i = 1 To nDim
            For j = 1 To 2
                xsj_temp(i, j) = 0.0
                For k = 1 To nShape
                    xsj_temp(i, j) = xsj_temp(i, j) + X(i, k) * shp(j, k)
                Next
            Next
        Next
        '--- Jacobian
        XSJ = xsj_temp(1, 1) * xsj_temp(2, 2) - xsj_temp(1, 2) * xsj_temp(2, 1)
        '--- XS inverse
        If XSJ > 0 Then
            XS(1, 1) = xsj_temp(2, 2) / XSJ
            XS(2, 2) = xsj_temp(1, 1) / XSJ
            XS(1, 2) = -xsj_temp(1, 2) / XSJ
            XS(2, 1) = -xsj_temp(2, 1) / XSJ
        End If
        '--- Shape function derivatives with respect to the 2D global coordinates
        For k = 1 To nShape
            temp = shp(1, k) * XS(1, 1) + shp(2, k) * XS(2, 1)
            shp(2, k) = shp(1, k) * XS(1, 2) + shp(2, k) * XS(2, 2)
            shp(1, k) = temp
        Next
    End Sub
#End Region

#Region "Force Vector"
    Private Shared Sub Force(ByRef X(,) As Double, ByVal modG As Double, ByVal Triangle As Boolean, ByRef eforce() As Double)
        ' The 2 x 2 Gauss points sit at +-1/sqrt(3), each with weight 1.
        Dim rt3 As Double = 1 / Sqrt(3)
        Dim nodalBendingForce(,) As Double
        Dim DXXX, DYYY, XSJ As Double, i, j As Integer
        Static s1() As Double = {0, rt3, -rt3, -rt3, rt3}
        Static t1() As Double = {0, rt3, rt3, -rt3, -rt3}

        ReDim nodalBendingForce(3, 4)

        '--- Initialize the element force
        For i = 1 To 4
            eforce(i) = 0.0
        Next

        '--- 2 x 2 Gauss quadrature
        For i = 1 To 4
            Shape(s1(i), t1(i), X, nodalBendingForce, XSJ, Triangle)
            DXXX = 0.0
            DYYY = 0.0
            For j = 1 To 4
                DXXX = DXXX + nodalBendingForce(3, j) * X(1, j)
                DYYY = DYYY + nodalBendingForce(3, j) * X(2, j)
            Next
            '--- Obtains the element force, correct units need to be used
            For j = 1 To 4
                ' This is the load term G * (dN/dx * y - dN/dy * x) * detJ at each Gauss point,
                ' with weight 1. Solving with this load gives the warping function as the U3
                ' displacement.
                eforce(j) = eforce(j) + (nodalBendingForce(1, j) * DYYY - nodalBendingForce(2, j) * DXXX) * modG * XSJ
            Next
        Next i
    End Sub
#End Region

#Region "Sum Torsional Constant"
    Private Shared Sub SumTorJ(ByRef X(,) As Double, ByRef u() As Double, ByRef Triangle As Boolean, ByRef TorJ As Double, ByVal modG As Double, ByVal ElemNumber As Integer, ByRef Plate(,) As Integer, ByRef stress(,) As Double)
        Dim rt3 As Double = 1 / Sqrt(3)
        Dim ss As Double, tt As Double, nodalBendingForce(,) As Double
        Dim DXXX, DYYY, XSJ As Double, i, j As Integer
        ' Gauss point i is the one nearest the element's i-th corner, (-,-), (+,-), (+,+), (-,+) as in Shape.
        Static s1() As Double = {0, -rt3, rt3, rt3, -rt3}
        Static t1() As Double = {0, -rt3, -rt3, rt3, rt3}
        Dim iJoint As Integer
        Dim dxdr, dxds, GJ, tau_x, tau_y, tau As Double

        ReDim nodalBendingForce(3, 4)

#Region "Stress - Centroid"
        '--- This computes the stress at the centroid (more accurate than averaging at the joints)
        If stress IsNot Nothing Then
            ' The stress at Gauss point i is added to the element's i-th node.
            For i = 1 To 4
                ss = s1(i) * 1
                tt = t1(i) * 1
                Shape(ss, tt, X, nodalBendingForce, XSJ, Triangle) '--- XSJ is the Jacobian at each point
                DXXX = 0
                DYYY = 0
                dxdr = 0
                dxds = 0
                For j = 1 To 4
                    '--- nodalBendingForce(3,j) - It is the shape function derivatives with respect to the 2D global coordinates
                    DXXX = DXXX + nodalBendingForce(3, j) * X(1, j)
                    DYYY = DYYY + nodalBendingForce(3, j) * X(2, j)
                    '--- nodalBendingForce(1,j) - It is the shape function derivatives at each point
                    dxdr = dxdr + nodalBendingForce(1, j) * u(j)
                    dxds = dxds + nodalBendingForce(2, j) * u(j)
                Next
                dxdr = dxdr - DYYY
                dxds = dxds + DXXX
                tau_x = modG * dxdr
                tau_y = modG * dxds
                tau = Sqrt(tau_x ^ 2 + tau_y ^ 2)
                ' A triangle's collapsed corner 4 (node 0) is its node 3.
                iJoint = Plate(ElemNumber, i)
                If iJoint = 0 Then iJoint = Plate(ElemNumber, 3)
                '--- Track the number of elements sharing a joint (the averaging is done in "Calculate")
                stress(iJoint, 0) = stress(iJoint, 0) + 1
                '--- Tally the stress
                stress(iJoint, 1) = stress(iJoint, 1) + tau_x
                stress(iJoint, 2) = stress(iJoint, 2) + tau_y
                stress(iJoint, 3) = stress(iJoint, 3) + tau
            Next i
        End If
#End Region

        '--- 2 x 2 Gauss quadrature
        For i = 1 To 4
            Shape(s1(i), t1(i), X, nodalBendingForce, XSJ, Triangle)
            dxdr = 0
            dxds = 0
            DXXX = 0
            DYYY = 0
            For j = 1 To 4
                DXXX = DXXX + nodalBendingForce(3, j) * X(1, j)
                DYYY = DYYY + nodalBendingForce(3, j) * X(2, j)
                dxdr = dxdr + nodalBendingForce(1, j) * u(j)
                dxds = dxds + nodalBendingForce(2, j) * u(j)
            Next j
            '--- Sum the contribution to the torsional constant from each Gauss point
            GJ = ((dxdr - DYYY) ^ 2 + (dxds + DXXX) ^ 2) * modG * XSJ
            TorJ = TorJ + GJ
        Next
    End Sub
#End Region

End Class
End Namespace
