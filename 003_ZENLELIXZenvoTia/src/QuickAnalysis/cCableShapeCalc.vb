' Computes the static equilibrium shape of one cable hung between two pinned points in the global
' X-Z plane, along with its end forces and the displacements at interior points. It does this by
' building a one-element nonlinear static model, running it, and copying results into arrays the
' caller supplies. Calculate drives the whole sequence in a fixed order: open a model, then define
' DOFs, mass, nodes and joints, material, section, cable, loads and one load case. It then runs
' the model, checks the case status and reads joint and frame responses. The model object is the
' only state, and Finally closes it after every attempt.
Imports ZENLELIX.QuickAnalysis
Imports ZENLELIX.SAPFire

Namespace QuickAnalysis
''' <summary>
''' Holds no instance state; its single entry point is the shared Calculate function.
''' </summary>
Public Class cCableShapeCalc
    Inherits cQuickAnalysis

#Region "Shared Functions"
    ''' <summary>
    ''' Calculates the cable shape of a 2-D cable or strut
    ''' </summary>
    ''' <param name="xIni">Coordinate X of the initial point</param>
    ''' <param name="yIni">Coordinate Z of the initial point</param>
    ''' <param name="xEnd">Coordinate X of the end point</param>
    ''' <param name="yEnd">Coordinate Z of the end point</param>
    ''' <param name="EA">Axial stiffness E*A</param>
    ''' <param name="undefLength">Length of the element in the undeformed state</param>
    ''' <param name="ndiv">Number of divisions along the length for the output of displacements</param>
    ''' <param name="GravLoadPerLength">Load per length due to gravity, applied along the element local axis Z</param>
    ''' <param name="UnifLoad">Value of the transverse distributed load applied in local Z. Positive for load along direction of local Z</param>
    ''' <param name="EndForceOut">(Output) array with the joint results, must have 5 values</param>
    ''' <param name="CblDispOut">(Output) array with the frame displacements, must have 4*(ndiv-1)+1 values</param>
    ''' <param name="fileName">Filename</param>
    ''' <returns>A value indicating whether the operation succeed or not</returns>
    Public Shared Function Calculate(ByVal xIni As Double,
                              ByVal yIni As Double,
                              ByVal xEnd As Double,
                              ByVal yEnd As Double,
                              ByVal EA As Double,
                              ByVal undefLength As Double,
                              ByVal ndiv As Integer,
                              ByVal GravLoadPerLength As Double,
                              ByVal UnifLoad As Double,
                              ByRef EndForceOut As Double(),
                              ByRef CblDispOut As Double(), Optional ByVal fileName As String = Nothing) As Boolean

        ' Stays False unless execution reaches the assignment after the frame results are read, so
        ' any early exception leaves it False.
        Dim lResult As Boolean = False

        Dim lAnalysis As cAnalysisModel = Nothing
        Try

            ' An empty string and Nothing are treated alike, so OpenQuickAnalysis never receives
            ' an empty file name.
            If String.IsNullOrEmpty(fileName) Then
                lAnalysis = OpenQuickAnalysis(Nothing)
            Else
                lAnalysis = OpenQuickAnalysis(fileName)
            End If

            ' Only DOFs 1 and 3 are active, matching coordinates 1 and 3, which receive the X and
            ' Z inputs below while coordinate 2 is fixed at 0, so the model stays planar.
            lAnalysis.IsActiveDofStruct(1) = True
            lAnalysis.IsActiveDofStruct(2) = False
            lAnalysis.IsActiveDofStruct(3) = True
            lAnalysis.IsActiveDofStruct(4) = False
            lAnalysis.IsActiveDofStruct(5) = False
            lAnalysis.IsActiveDofStruct(6) = False

            Dim lMassSource As cMassSource
            Dim lTagMS As Integer = 1
            ' Mass source tag 1 takes self mass at factor 1 and becomes the default; the material
            ' mass set below is 0.
            lMassSource = lAnalysis.AddMassSource(lTagMS)
            lMassSource.Factor(cMassSource.eTypeSourceMass.Self) = 1 ' from self mass in structure
            lAnalysis.TagMassSourceDefault = lTagMS

            Dim lNode As cNode
            ' The y parameters go into coordinate 3, so the second value of each input pair is the
            ' vertical Z coordinate.
            lNode = lAnalysis.AddNode(1)
            lNode.Coord(1) = xIni
            lNode.Coord(2) = 0
            lNode.Coord(3) = yIni
            lNode = Nothing
            Dim lJoint As cJoint
            ' Restraining DOFs 1 and 3, the only active ones, fixes this end completely in the
            ' plane, so all cable load goes into the supports.
            lJoint = lAnalysis.AddJoint(1)
            lJoint.TagNode(1) = 1
            lJoint.IsRestrained(1) = True
            lJoint.IsRestrained(3) = True
            lJoint.AngleLocalAxes(1) = 0
            lJoint.AngleLocalAxes(2) = 0
            lJoint.AngleLocalAxes(3) = 0
            lJoint = Nothing

            lNode = lAnalysis.AddNode(2)
            lNode.Coord(1) = xEnd
            lNode.Coord(2) = 0
            lNode.Coord(3) = yEnd
            lNode = Nothing
            ' The same pinned condition is applied at the second end, so both ends are fixed
            ' supports.
            lJoint = lAnalysis.AddJoint(2)
            lJoint.TagNode(1) = 2
            lJoint.IsRestrained(1) = True
            lJoint.IsRestrained(3) = True
            lJoint.AngleLocalAxes(1) = 0
            lJoint.AngleLocalAxes(2) = 0
            lJoint.AngleLocalAxes(3) = 0
            lJoint = Nothing

            ' Straight chord between the ends, e.g. (0,0) to (3,4) gives 5. It is the divisor in
            ' the undeformed length ratio, so coincident ends give 0 and make that ratio infinite
            ' or NaN under Double division.
            Dim Length As Double = Math.Sqrt((xIni - xEnd) ^ 2 + (yIni - yEnd) ^ 2)

            Dim lMaterial As cPropMaterial
            lMaterial = lAnalysis.AddPropMaterial(1)
            lMaterial.TypeSymmetry = cPropMaterial.eTypeSymmetry.Symmetric
            Dim lMaterialElasticRec As cRecPropMatElastic
            lMaterialElasticRec = lMaterial.AddRecPropMatElastic()
            lMaterialElasticRec.Temperature = 0
            lMaterialElasticRec.Mass = 0
            ' Weight per length from the caller; it produces gravity load through the gravity
            ' element load of value 1 defined further down.
            lMaterialElasticRec.Weight = GravLoadPerLength

            ' EA fills all three modulus entries. With every Poisson ratio set to 0 below,
            ' E/(2*(1+0)) gives G = 0.5*E, e.g. EA = 1000 gives G = 500.
            For i As Integer = 1 To 3 ' Young's and Shear Modulus. It assumes EA = Young's Modulus x Area and the Shear G = E' / ( 2*(1+Poisson's ratio ) )
                lMaterialElasticRec.YoungsModulus(i) = EA
                lMaterialElasticRec.ShearModulus(i) = 0.5 * EA ' This is associated bending stiffness
            Next

            ' A ratio of 0 in all 15 entries is what makes the 0.5 shear factor above consistent.
            For i As Integer = 1 To 15 ' Poisson's ratio
                lMaterialElasticRec.PoissonRatio(i) = 0
            Next

            ' Zero thermal coefficients mean no temperature strain enters the cable.
            For i As Integer = 1 To 6
                lMaterialElasticRec.Alpha(i) = 0
            Next

            lMaterialElasticRec.DampingModal = 0
            lMaterialElasticRec.DampingViscousMass = 0
            lMaterialElasticRec.DampingViscousStiff = 0
            lMaterialElasticRec.DampingHystereticMass = 0
            lMaterialElasticRec.DampingHystereticStiff = 0

            lMaterialElasticRec = Nothing

            ' The heat record is filled with zeros, so it adds no thermal behaviour.
            Dim lHeatRec As cRecPropMatHeat
            lHeatRec = lMaterial.AddRecPropMatHeat()
            lHeatRec.Temperature = 0                                                ' Temperature at which these properties hold
            lHeatRec.Capacity = 0                                          ' Heat capacity
            For i As Integer = 1 To 6
                lHeatRec.Conduct(i) = 0
            Next
            For i As Integer = 1 To 6
                lHeatRec.Permeability(i) = 0
            Next
            lHeatRec = Nothing

            Dim lMaterialAgeCebfip As cRecPropMatAgeCebFip
            ' The age record takes only a zero temperature and steel relaxation switched off.
            lMaterialAgeCebfip = lMaterial.AddRecPropMatAgeCebFip()
            lMaterialAgeCebfip.Temperature = 0
            lMaterialAgeCebfip.ConsiderRelaxSteel = False 'class type RecPropMatAge
            lMaterialAgeCebfip = Nothing
            lMaterial = Nothing

            Dim lPropFrame As cPropFramePrism 'Dummy frame property
            ' Material tag 1 here must match AddPropMaterial(1) above, and lTagPropFramePrism must
            ' equal the tag passed to AddPropFramePrism because the cable refers to the section
            ' through it.
            lPropFrame = lAnalysis.AddPropFramePrism(1)
            Dim lTagPropFramePrism As Integer = 1 ' user defined tag
            lPropFrame.TagPropMaterial = 1
            lPropFrame.TypeSource = cPropFramePrism.eTypeSource.BasicPropMaterial

            ' All 21 entries are cleared first so unset ones are zero. Entry 1 is then set to 1,
            ' which makes the ratio entries noted below equal their absolute values.
            For i As Integer = 1 To 21
                lPropFrame.Property(i) = 0
            Next
            lPropFrame.Property(1) = 1
            lPropFrame.Property(3) = 0.9 ' A2/A1
            lPropFrame.Property(6) = 0.9 ' A3/A1 
            lPropFrame.Property(10) = 0.15915494309189535 ' I2/A1
            lPropFrame.Property(15) = 0.07957747154594767 ' I3/A1
            lPropFrame.Property(21) = 0.07957747154594767 ' J/A1
            lPropFrame.Mass = 0
            lPropFrame.Weight = 0
            ' Eight modifiers of 1 leave every section quantity unscaled.
            For i = 1 To 8
                lPropFrame.Modifier(i) = 1
            Next
            lPropFrame = Nothing

            Dim lCable As cFrame
            ' Frame 1 spans node 1 to node 2. The ratio compares the unstretched length to the
            ' chord: undefLength 5.1 over chord 5 gives 1.02, meaning an unstretched cable 2%
            ' longer than the distance between the nodes.
            lCable = lAnalysis.AddFrame(1)
            lCable.LengthRelUndeformedCable = undefLength / Length
            lCable.TagNode(1) = 1
            lCable.TagNode(2) = 2
            lCable.TagPropFrame = lTagPropFramePrism '1
            lCable.TypeMirrored = cFrame.eTypeMirrored.NoMirrored
            ' All six end releases are rigid, so no end force component is released.
            For i As Integer = 1 To 6
                lCable.Release(i) = cFrame.eTypeRelease.Rigid
            Next
            lCable.NumSegmentOutput = 2
            lCable.OffsetI = 0
            lCable.OffsetJ = 0
            lCable.FactorRigid = 0

            Dim lLocalAx2D As cLocalAxes2D
            ' Local axes are defined through the XZ plane with no reference node, vector or
            ' coordinate system; only the two direction mappings carry information.
            lLocalAx2D = lCable.AddLocalAxes2D()
            lLocalAx2D.DirPlaneLocal = cLocalAxes.eDirPlaneLocal.PlaneXZ
            lLocalAx2D.TagNodePlane(1) = 0
            lLocalAx2D.TagNodePlane(2) = 0
            lLocalAx2D.VectorPlane(1) = 0
            lLocalAx2D.VectorPlane(2) = 0
            lLocalAx2D.VectorPlane(3) = 0
            lLocalAx2D.TagCoordSysPlane = 0
            lLocalAx2D.DirCoordSysPlane(cAxesLocal2D.eDir2D.X) = cLocalAxes.eDirCoordSys.CoordSysZ
            lLocalAx2D.DirCoordSysPlane(cAxesLocal2D.eDir2D.Z) = cLocalAxes.eDirCoordSys.CoordSysX ' This defines Ordinate X ZenleLix 
            lLocalAx2D = Nothing
            lCable.AngleLocalAxes = 0
            lCable.PLimitCompression = 0 'It has to be zero for QS analysis

            ' define gravity load
            Dim lTagLoadPattern As Integer = 1
            Dim lLoadPatternStruct As cLoadPatternStruct
            ' Pattern 1 carries a gravity vector of (0, 0, 1), so only global direction 3 receives
            ' gravity.
            lLoadPatternStruct = lAnalysis.AddLoadPatternStruct(lTagLoadPattern)
            lLoadPatternStruct.Gravity(1) = 0
            lLoadPatternStruct.Gravity(2) = 0
            lLoadPatternStruct.Gravity(3) = 1
            lLoadPatternStruct = Nothing

            Dim lLoadGravity As cElemloadGravity
            ' Gravity load in pattern 1 along U3 with multiplier 1, applied to the weight set in
            ' the material record.
            lLoadGravity = lCable.AddElemloadStructGravity()
            lLoadGravity.TagLoadPattern = lTagLoadPattern
            lLoadGravity.TagCoordSys = 0
            lLoadGravity.Component = cElemloadGravity.eComponent.U3
            lLoadGravity.Value = 1
            lLoadGravity = Nothing

            Dim lLoadSpan As cElemloadSpanDist
            ' Equal values at relative positions 0 and 1 make the load constant over the whole
            ' length. The sign is flipped, so UnifLoad = 2 is applied as -2.
            lLoadSpan = lCable.AddElemloadStructSpanDist()
            lLoadSpan.TagLoadPattern = lTagLoadPattern
            lLoadSpan.TagCoordSys = 0
            lLoadSpan.Component = cElemloadSpanDist.eComponent.U3
            lLoadSpan.Value(1) = -UnifLoad
            lLoadSpan.Value(2) = -UnifLoad
            lLoadSpan.LocationRelative(1) = 0
            lLoadSpan.LocationRelative(2) = 1

            ' The case data is initialized and given load pattern 1 before the nonlinear case is
            ' defined and the pattern is assigned to it.
            lAnalysis.Job.CaseInit()
            lAnalysis.Job.CaseLoadSet(lTagLoadPattern)

            Dim NumLoadCases As Integer = 0
            Dim nCase As String = "CableLoad"
            Dim DirLoads As String = ""
            Dim PreviousCase As String = ""

            Dim NumLocStep As Integer = 1

            ' VB arrays declared with (1) have two slots; only index 1 is used in these request
            ' arrays.
            Dim NumSegVect(1) As Integer

            Dim TagNloadStep(1) As Integer
            Dim FactorLoadInit(1) As Double
            Dim NumEventStepMin = 1
            NumSegVect(1) = 1
            TagNloadStep(1) = 1
            FactorLoadInit(1) = 1
            Dim TypeLoadControl As Integer = ZENLELIX.SAPFire.cConstant.LoadControlCaseForce
            Dim TypeUnloadControl As Integer = ZENLELIX.SAPFire.cConstant.UnloadCaseStructure
            Dim TypeGeometricNonLinearity As Integer = ZENLELIX.SAPFire.cConstant.NLGeomCaseNone
            Dim ConsiderPDelta As Boolean = True
            Dim ModeLineSearch As Boolean = True
            Dim ConvFactor As Boolean = True
            Dim ConvDispIncr As Boolean = True
            Dim ConvDispTotl As Boolean = True
            Dim ConvEnergy As Boolean = True
            Dim ConvIterEnergy As Boolean = True
            Dim TypeHingeNodes As Integer = 0
            Dim IsRestart As Boolean = False
            Dim IsResume As Boolean = False
            Dim IsContinue As Boolean = False
            Dim CalcModeShapeInit As Boolean = False
            Dim CalcModeShape As Boolean = False
            Dim CalcModeBuckling As Boolean = False
            Dim ConsJointOffset As Boolean = True
            Dim NumIterEnergy As Integer = 1
            Dim NumIterLoadStep As Integer = 1
            Dim NumIterTolDisp As Integer = 1
            Dim NumIterMaxTotStep As Integer = 200
            Dim MaxIterLoadStepH As Integer = 50
            Dim MaxIterLoadStep_Solve As Integer = 100 ' maximum number of iterations in Block Direct or QR
            Dim NumEventStep As Double = 0 ' use maximum number of iterations
            Dim TolDispRel As Double = 0.0001
            Dim TolDispAbs As Double = 0.0001
            Dim TolGlobLoadRel As Double = 0.01
            Dim TolLocalUnloadRel As Double = 0.01

            ' Defines the single nonlinear static case CableLoad with force control and up to 200
            ' total steps. Whatever NumLoadCases holds after this call is the case index used by
            ' the load assignment, status check and both result requests.
            lAnalysis.Job.CaseStaticNonlin01(nCase, DirLoads, PreviousCase, NumSegVect, TagNloadStep, FactorLoadInit,
                                         NumLocStep, NumEventStepMin, TypeLoadControl,
                                         TypeUnloadControl, TypeGeometricNonLinearity,
                                         ConsiderPDelta, ModeLineSearch,
                                         ConvFactor, ConvDispIncr, ConvDispTotl,
                                         ConvEnergy, ConvIterEnergy,
                                         IsRestart, IsResume, IsContinue,
                                         CalcModeShapeInit, CalcModeShape, CalcModeBuckling,
                                         ConsJointOffset, NumIterEnergy, NumIterTolDisp, NumIterLoadStep,
                                         NumIterMaxTotStep, MaxIterLoadStepH, MaxIterLoadStep_Solve,
                                         TypeHingeNodes, NumEventStep, TolDispRel, TolDispAbs, TolGlobLoadRel, TolLocalUnloadRel,
                                         NumLoadCases)

            Dim NumLoadType As Integer = 1
            Dim LoadType As Integer = ZENLELIX.SAPFire.cConstant.TypeLoadApplyLoad '1, 2, etc
            Dim TagAccel As Integer = 0
            Dim TagSeismoPattern As Integer = 0
            Dim TagScaleSpectrum As Integer = 0
            Dim TagPropJoint As Integer = 0
            Dim IsConsidered_SelfMass As Boolean = False
            Dim FactorSRSS As Double = 1
            Dim FactorThetaR As Double = 0
            Dim FactorThetaC As Double = 1
            Dim FactorFreq As Double = 0
            Dim FactorMass As Double = 0 ' This value works in structures with primary horizontal modes only
            Dim FactorStiff As Double = 1

            ' Assigns pattern 1 as applied load to that case, with unit SRSS and stiffness factors
            ' and self mass excluded.
            lAnalysis.Job.CaseLoadAss01(NumLoadCases, NumLoadType, LoadType,
                                          lTagLoadPattern,
                                          TagAccel, TagSeismoPattern, TagScaleSpectrum,
                                          TagPropJoint, IsConsidered_SelfMass,
                                          FactorSRSS, FactorThetaR, FactorThetaC, FactorFreq,
                                          FactorMass, FactorStiff)

            Dim lTagStifCase As Integer
            lTagStifCase = 0
            ' Stiffness case tag 0 is passed before all cases are marked to run.
            lAnalysis.Job.SetDumpStiffCase(lTagStifCase)

            lAnalysis.Job.CaseSetAllToRun()

            ' A nonzero exit code throws, which skips result extraction but still reaches Finally.
            Dim ExitValue As Integer = RunQuickAnalysis(lAnalysis)

            If ExitValue <> 0 Then
                Throw New Exception("Fatal error running analysis! Error code: " & CStr(ExitValue))
            End If

            ' status of the load case
            Dim lStatusLC As Integer
            Dim UnloadCase0 As Integer
            Dim Ncycle As Integer

            ' Ncycle from the status is later used as both the event and iteration request for the
            ' results, so results are read at the state the case ended in.
            lAnalysis.Job.CaseGetStatus(NumLoadCases, lStatusLC, UnloadCase0, Ncycle)
            If lStatusLC <> ZENLELIX.SAPFire.cConstant.StatusCaseComplete Then
                Throw New Exception("Failed to complete load case " & nCase & "!")
            End If

            'Set Variables for Results Return
            Dim NumElLoc As Integer = 2
            ' Sized NumElLoc+1 for 1-based use; ElemCoordVert holds 3*2+1 = 7 values, with three
            ' zero local coordinates per entry.
            Dim ElemIDRes(NumElLoc) As Integer
            Dim ElemCoordVert((3 * NumElLoc)) As Double
            For i = 1 To NumElLoc
                ElemIDRes(i) = i
                ElemCoordVert(Index2D(1, i, 3)) = 0 ' local coordinate
                ElemCoordVert(Index2D(2, i, 3)) = 0 ' local coordinate
                ElemCoordVert(Index2D(3, i, 3)) = 0 ' local coordinate
            Next

            ' Joint responses
            Dim NumJointLoc As Integer = 2
            ' The values 91 and 93 are passed to JointResponse as given. The array is reused with
            ' other values for the frame request.
            Dim NodeIDRes(NumJointLoc) As Integer
            NodeIDRes(1) = 91
            NodeIDRes(2) = 93

            Dim NumLoadCaseReturned As Integer = 0
            Dim NumStepReturned As Integer = 0
            Dim EventType(1) As Integer
            Dim warning(1) As Integer
            Dim TagMaxNdispl(1) As Integer
            Dim TagMaxNrotat(1) As Integer
            Dim LoadCaseOut(1) As Integer
            Dim StepOut(1) As Integer
            Dim MaxNdispl(1) As Double
            Dim IsReturnExtVelAccel As Integer = 0
            Dim IsReturnGlobalForces As Integer = 1
            Dim TagNStepRequest(1) As Integer
            Dim CodeRequest(1) As Integer
            Dim LoadCase(1) As Integer
            Dim NumEvent(1) As Integer
            Dim lNumIter1(1) As Integer
            Dim lFactorLoadInit(1) As Double

            ' Requests step-type output, tag 1, for the case just run.
            CodeRequest(1) = cConstant.TypeRequestStep
            TagNStepRequest(1) = 1
            LoadCase(1) = NumLoadCases
            NumEvent(1) = Ncycle
            lNumIter1(1) = Ncycle
            Dim NDofStruct As Integer = 1

            ' EndForceOut must be allocated with exactly five elements, e.g. New Double(4);
            ' Nothing fails on Length with an exception before the call.
            If EndForceOut.Length <> 5 Then
                Throw New Exception("Array EndForceOut is not the right size")
            End If

            ' JointResponse writes the joint results into EndForceOut.
            lAnalysis.Job.JointResponse(EndForceOut, NodeIDRes, ElemIDRes, ElemCoordVert,
                                          TagNStepRequest, CodeRequest, LoadCase, NumEvent,
                                          lNumIter1, lFactorLoadInit, EventType, warning, TagMaxNdispl, TagMaxNrotat,
                                          LoadCaseOut, StepOut, MaxNdispl,
                                          NumJointLoc, NDofStruct, NumElLoc, IsReturnGlobalForces,
                                          NumLoadCaseReturned, NumStepReturned, IsReturnExtVelAccel)

            ' Frame response
            NodeIDRes(1) = 10
            ' ReDim discards the two-entry element list so the frame request covers element 1
            ' only.
            NodeIDRes(2) = 12
            ReDim ElemIDRes(1)
            ElemIDRes(1) = 1
            ' The interior points are i/ndiv: ndiv = 4 gives 0.25, 0.5 and 0.75. With ndiv = 1 the
            ' loop does not run and no interior point is requested.
            Dim NoDivND As Integer = ndiv - 1  'Values as needed
            Dim TagNoDiv(1) As Integer
            Dim NumDivNC(NoDivND) As Double
            Dim IncreDispOut(1) As Double
            For i As Integer = 1 To NoDivND
                NumDivNC(i) = i / ndiv ' Numerical coordinates in element local coord
            Next
            TagNoDiv(1) = NoDivND
            IncreDispOut(1) = 0
            Dim BiasI As Double = 0.000001
            Dim IsreturnInstaStates As Integer = 1
            NDofStruct = 1

            ' The required size follows from NoDivND: ndiv = 4 needs 4*3+1 = 13 values, i.e. New
            ' Double(12).
            If CblDispOut.Length <> 4 * NoDivND + 1 Then
                Throw New Exception("Array CblDispOut is not the right size")
            End If

            ' FrameResponse writes the displacements at the requested stations into CblDispOut.
            lAnalysis.Job.FrameResponse(CblDispOut, NodeIDRes, ElemIDRes, TagNoDiv,
                                          NumDivNC, IncreDispOut,
                                          TagNStepRequest, CodeRequest, LoadCase, NumEvent,
                                          lNumIter1, lFactorLoadInit, EventType, warning, TagMaxNdispl, TagMaxNrotat,
                                          LoadCaseOut, StepOut, MaxNdispl,
                                          BiasI, NumJointLoc, NoDivND, NDofStruct, IsreturnInstaStates,
                                          IsReturnGlobalForces, NumLoadCaseReturned, NumStepReturned, IsReturnExtVelAccel)

            lResult = True
        Catch ex As Exception When PROGRAMFORRELEASE
            ' Reached only when PROGRAMFORRELEASE is true. Otherwise the exception passes to the
            ' caller after Finally runs.
            lResult = False
            MsgBox("Error calculating cable shape: " & ex.Message, MsgBoxStyle.Exclamation)
        Finally
            ' Runs on success, on a handled error and on a propagated one. If opening failed,
            ' lAnalysis is still Nothing here.
            CloseQuickAnalysis(lAnalysis, False)
        End Try

        ' True only when the run completed and both result arrays were filled.
        Return lResult

    End Function


#End Region

End Class
End Namespace
