// Stand-in for the ZENLELIX.SAPFire analysis engine (cServer, cAnalysisModel and its model objects,
// the job/case interface), which is not in the repository and can't be had. Written from the
// callers 002 cQuickAnalysis and 003 QuickAnalysis/cJConst.vb and cCableShapeCalc.vb: only the
// members they call. It solves what they build:
//  - a linear case of 4-node plane elements with only U3 active (transverse shear of a plate whose
//    rotations are inactive: K = G t Int(grad N . grad N), 2x2 Gauss, corners in tensor order
//    1(-,-) 2(+,-) 3(-,+) 4(+,+); TagNode(3) = 0 collapses corner 3 onto corner 4), with joint forces;
//  - one cable frame between two pinned joints (elastic catenary in the XZ plane under uniform
//    vertical load per unstressed length: self weight by gravity loads, uniform span loads).
// Arrays indexed from 1 as the callers index them. Response item codes: joints 4c = Uc,
// 9c = reaction Fc; frames 10 + (c - 1) = station displacement Uc (global).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace ZENLELIX.SAPFire
{
   public static class cConstant
   {
      public const int TypeLoadApplyLoad = 1, StatusCaseComplete = 4, TypeRequestStep = 2,
         LoadControlCaseForce = 1, UnloadCaseStructure = 1, NLGeomCaseNone = 0;
   }

   public static class cServer
   {
      public enum eProgramType { GUI }
      public enum eProgramLevel { Components }
      public enum eTypeGo { Unsafe_x64 }
      public static bool IsInitialized { get; set; }
      public static eProgramType ProgramType { get; set; }
      public static string ExePathx32 { get; set; }
      public static string ExePathx64 { get; set; }
      public static string ExeName { get { return "SAPFire.exe"; } }
      public static string ProgramLabel { get; set; }
      public static bool IsProgramForRelease { get; set; }
      public static eProgramLevel ProgramLevel { get; set; }
      public static string OutFileName { get; set; }
      internal static TextWriter Log = Console.Out;

      public static cAnalysisModel CreateAnalysisModel() { return new cAnalysisModel(); }
      public static void DeleteAnalysisModel(cAnalysisModel m) { m.Job = null; }
      public static void LogToConsole() { if (Log != Console.Out) Log.Dispose(); Log = Console.Out; }
      public static void LogToFile(string path) { LogToConsole(); Log = new StreamWriter(path, true); }

      // The out file keeps only its name: it is written in the temp folder.
      internal static void WriteOut(string line)
      {
         string name = (OutFileName ?? "SAPFire.out").Split('\\', '/').Last();
         File.AppendAllText(Path.Combine(Path.GetTempPath(), name), line + Environment.NewLine);
      }
   }

   public class cMassSource
   {
      public enum eTypeSourceMass { Self = 0 }
      public double[] Factor { get; } = new double[4];
   }
   public class cNode { public double[] Coord { get; } = new double[4]; }
   public class cElemloadForce
   {
      public enum eComponent { eElemload3LoadPatternStructForceTorque = 3 }
      public int TagLoadPattern, TagCoordSys; public double Value; public eComponent Component;
   }
   public class cJoint
   {
      public int[] TagNode { get; } = new int[2];
      public bool[] IsRestrained { get; } = new bool[7];
      public double[] AngleLocalAxes { get; } = new double[4];
      internal List<cElemloadForce> Loads = new List<cElemloadForce>();
      internal double[] U = new double[7], R = new double[7];
      public cElemloadForce AddElemloadStructForce() { var l = new cElemloadForce(); Loads.Add(l); return l; }
   }
   public class cLoadPatternStruct { public double[] Gravity { get; } = new double[4]; }

   public class cRecPropMatElastic
   {
      public double Temperature, Mass, Weight;
      public double[] YoungsModulus { get; } = new double[4];
      public double[] ShearModulus { get; } = new double[4];
      public double[] PoissonRatio { get; } = new double[16];
      public double[] Alpha { get; } = new double[7];
      public double DampingModal, DampingViscousMass, DampingViscousStiff, DampingHystereticMass, DampingHystereticStiff;
   }
   public class cRecPropMatHeat
   {
      public double Temperature, Capacity;
      public double[] Conduct { get; } = new double[7];
      public double[] Permeability { get; } = new double[7];
   }
   public class cRecPropMatAgeCebFip { public double Temperature; public bool ConsiderRelaxSteel; }
   public class cPropMaterial
   {
      public enum eTypeSymmetry { eIsotropic, Symmetric }
      public eTypeSymmetry TypeSymmetry;
      internal cRecPropMatElastic Elastic;
      public cRecPropMatElastic AddRecPropMatElastic() { return Elastic = new cRecPropMatElastic(); }
      public cRecPropMatHeat AddRecPropMatHeat() { return new cRecPropMatHeat(); }
      public cRecPropMatAgeCebFip AddRecPropMatAgeCebFip() { return new cRecPropMatAgeCebFip(); }
   }

   public class cPropPlane
   {
      public enum eTypeBehavior { ePlaneBending }
      public double Thickness, AngleMaterial; public int TagPropMaterial;
      public eTypeBehavior TypeBehavior; public bool UseIncompatible;
   }
   public class cTemperatureMaterial { public double Value; public int TagNodePattern; }
   public class cPlane
   {
      public int[] TagNode { get; } = new int[5];
      public int TagPropPlane; public double AngleLocalAxes;
      public cTemperatureMaterial AddTemperatureMaterial() { return new cTemperatureMaterial(); }
   }

   public class cPropFramePrism
   {
      public enum eTypeSource { BasicPropMaterial }
      public int TagPropMaterial; public eTypeSource TypeSource; public double Mass, Weight;
      public double[] Property { get; } = new double[22];
      public double[] Modifier { get; } = new double[9];
   }
   public class cLocalAxes
   {
      public enum eDirPlaneLocal { PlaneXZ }
      public enum eDirCoordSys { CoordSysX, CoordSysZ }
   }
   public class cAxesLocal2D { public enum eDir2D { X = 1, Z = 2 } }
   public class cLocalAxes2D
   {
      public cLocalAxes.eDirPlaneLocal DirPlaneLocal; public int TagCoordSysPlane;
      public int[] TagNodePlane { get; } = new int[3];
      public double[] VectorPlane { get; } = new double[4];
      public cLocalAxes.eDirCoordSys[] DirCoordSysPlane { get; } = new cLocalAxes.eDirCoordSys[3];
   }
   public class cElemloadGravity
   {
      public enum eComponent { U3 = 3 }
      public int TagLoadPattern, TagCoordSys; public eComponent Component; public double Value;
   }
   public class cElemloadSpanDist
   {
      public enum eComponent { U3 = 3 }
      public int TagLoadPattern, TagCoordSys; public eComponent Component;
      public double[] Value { get; } = new double[3];
      public double[] LocationRelative { get; } = new double[3];
   }
   public class cFrame
   {
      public enum eTypeMirrored { NoMirrored }
      public enum eTypeRelease { Rigid }
      public double LengthRelUndeformedCable, OffsetI, OffsetJ, FactorRigid, AngleLocalAxes, PLimitCompression;
      public int TagPropFrame, NumSegmentOutput; public eTypeMirrored TypeMirrored;
      public int[] TagNode { get; } = new int[3];
      public eTypeRelease[] Release { get; } = new eTypeRelease[7];
      internal List<cElemloadGravity> Gravity = new List<cElemloadGravity>();
      internal List<cElemloadSpanDist> Spans = new List<cElemloadSpanDist>();
      internal Func<double, double[]> Shape;   // relative station -> displacement (1..3)
      public cLocalAxes2D AddLocalAxes2D() { return new cLocalAxes2D(); }
      public cElemloadGravity AddElemloadStructGravity() { var g = new cElemloadGravity(); Gravity.Add(g); return g; }
      public cElemloadSpanDist AddElemloadStructSpanDist() { var s = new cElemloadSpanDist(); Spans.Add(s); return s; }
   }

   public class cAnalysisModel
   {
      public enum eTypeOptimization { LittleMemory }
      public enum eTypeSolver { SparseDirectBlocked }
      public enum eTypeProcess { Serial }
      public enum eTypeThread { Serial }
      public string FileName { get; set; }
      public int VersionGUIGo { get; set; }
      public eTypeOptimization TypeOptimization { get; set; }
      public eTypeSolver TypeSolver { get; set; }
      public eTypeProcess TypeProcess { get; set; }
      public eTypeThread TypeThread { get; set; }
      public bool SaveAfterRun { get; set; }
      public bool FilesInCore { get; set; }
      public bool LogToFile { get; set; }
      public bool LogToMonitor { get; set; }
      public double ForceToKN { get; set; }
      public double LengthToM { get; set; }
      public double TemperatureToC { get; set; }
      public bool[] IsActiveDofStruct { get; } = new bool[7];
      public int TagMassSourceDefault { get; set; }
      public cJob Job { get; internal set; }

      internal SortedDictionary<int, cNode> Nodes = new SortedDictionary<int, cNode>();
      internal SortedDictionary<int, cJoint> Joints = new SortedDictionary<int, cJoint>();
      internal Dictionary<int, cLoadPatternStruct> Patterns = new Dictionary<int, cLoadPatternStruct>();
      internal Dictionary<int, cPropMaterial> Materials = new Dictionary<int, cPropMaterial>();
      internal Dictionary<int, cPropPlane> PropPlanes = new Dictionary<int, cPropPlane>();
      internal Dictionary<int, cPlane> Planes = new Dictionary<int, cPlane>();
      internal Dictionary<int, cPropFramePrism> PropFrames = new Dictionary<int, cPropFramePrism>();
      internal Dictionary<int, cFrame> Frames = new Dictionary<int, cFrame>();

      public cAnalysisModel() { Job = new cJob(this); }

      static T Add<T>(IDictionary<int, T> d, int tag) where T : new() { var o = new T(); d[tag] = o; return o; }
      public cMassSource AddMassSource(int tag) { return new cMassSource(); }
      public cNode AddNode(int tag) { return Add(Nodes, tag); }
      public cJoint AddJoint(int tag) { return Add(Joints, tag); }
      public cJoint Joint(int tag) { return Joints[tag]; }
      public cLoadPatternStruct AddLoadPatternStruct(int tag) { return Add(Patterns, tag); }
      public cPropMaterial AddPropMaterial(int tag) { return Add(Materials, tag); }
      public cPropPlane AddPropPlane(int tag) { return Add(PropPlanes, tag); }
      public cPlane AddPlane(int tag) { return Add(Planes, tag); }
      public cPropFramePrism AddPropFramePrism(int tag) { return Add(PropFrames, tag); }
      public cFrame AddFrame(int tag) { return Add(Frames, tag); }

      string Summary()
      {
         return string.Format("SAPFire model {0}: {1} nodes, {2} joints, {3} planes, {4} frames, {5} cases",
            FileName, Nodes.Count, Joints.Count, Planes.Count, Frames.Count, Job.Cases.Count);
      }
      public void PrintSelf() { cServer.Log.WriteLine(Summary()); cServer.Log.Flush(); }

      public void Run()
      {
         if (!FilesInCore) File.WriteAllText(FileName, Summary() + Environment.NewLine);
         foreach (var c in Job.Cases.Where(c => c.ToRun))
         {
            try
            {
               if (Frames.Count > 0) SolveCable(c); else SolvePlanes(c);
               c.Complete = true;
            }
            catch (Exception ex)
            {
               Job.Status = 1;
               if (LogToMonitor) cServer.Log.WriteLine(c.Name + ": " + ex.Message);
            }
            if (LogToFile) cServer.WriteOut(c.Name + (c.Complete ? " complete" : " failed"));
         }
      }

      double Pos(int joint, int i) { return Nodes[Joints[joint].TagNode[1]].Coord[i]; }

      // Linear case: plane elements carrying U3 only; joint forces of the case's patterns.
      void SolvePlanes(cJob.Case c)
      {
         var tags = Joints.Keys.ToList();
         var eq = new Dictionary<int, int>();
         foreach (int t in tags) if (!Joints[t].IsRestrained[3]) eq[t] = eq.Count;
         int n = eq.Count;
         var K = new double[n, n]; var f = new double[n];
         var elems = new List<Tuple<int[], double[,]>>();
         double[] xi = { 0, -1, 1, -1, 1 }, et = { 0, -1, -1, 1, 1 }, gp = { -1 / Math.Sqrt(3), 1 / Math.Sqrt(3) };
         foreach (var p in Planes.Values)
         {
            var pp = PropPlanes[p.TagPropPlane];
            double gt = Materials[pp.TagPropMaterial].Elastic.ShearModulus[1] * pp.Thickness;
            var nd = new int[5];
            for (int a = 1; a <= 4; a++) nd[a] = p.TagNode[a] != 0 ? p.TagNode[a] : p.TagNode[4];
            var ke = new double[5, 5];
            foreach (double s in gp) foreach (double t in gp)
            {
               double[] ns = new double[5], nt = new double[5];
               double xs = 0, xt = 0, ys = 0, yt = 0;
               for (int a = 1; a <= 4; a++)
               {
                  ns[a] = xi[a] * (1 + et[a] * t) / 4; nt[a] = et[a] * (1 + xi[a] * s) / 4;
                  xs += ns[a] * Pos(nd[a], 1); xt += nt[a] * Pos(nd[a], 1);
                  ys += ns[a] * Pos(nd[a], 2); yt += nt[a] * Pos(nd[a], 2);
               }
               double det = xs * yt - xt * ys;
               for (int a = 1; a <= 4; a++)
                  for (int b = 1; b <= 4; b++)
                  {
                     double ax = yt * ns[a] - ys * nt[a], ay = xs * nt[a] - xt * ns[a];
                     double bx = yt * ns[b] - ys * nt[b], by = xs * nt[b] - xt * ns[b];
                     ke[a, b] += gt * (ax * bx + ay * by) / Math.Abs(det);
                  }
            }
            elems.Add(Tuple.Create(nd, ke));
            for (int a = 1; a <= 4; a++)
               for (int b = 1; b <= 4; b++)
                  if (eq.ContainsKey(nd[a]) && eq.ContainsKey(nd[b])) K[eq[nd[a]], eq[nd[b]]] += ke[a, b];
         }
         foreach (int t in eq.Keys)
            f[eq[t]] = Joints[t].Loads.Where(l => (int)l.Component == 3).Sum(l => l.Value * c.Factor(l.TagLoadPattern));
         var u = SolveDense(K, f);
         foreach (int t in tags) { var j = Joints[t]; j.U[3] = eq.ContainsKey(t) ? u[eq[t]] : 0; j.R[3] = 0; }
         foreach (var e in elems)
            for (int a = 1; a <= 4; a++)
               for (int b = 1; b <= 4; b++) Joints[e.Item1[a]].R[3] += e.Item2[a, b] * Joints[e.Item1[b]].U[3];
         foreach (int t in tags) Joints[t].R[3] -= Joints[t].Loads.Where(l => (int)l.Component == 3).Sum(l => l.Value * c.Factor(l.TagLoadPattern));
      }

      // Gauss elimination of a symmetric semi-definite system. A pivot that vanishes is a
      // mechanism (nothing restrains that freedom, e.g. the free constant of a warping field):
      // that freedom is held at zero.
      static double[] SolveDense(double[,] K, double[] f)
      {
         int n = f.Length;
         var d0 = new double[n];
         for (int i = 0; i < n; i++) d0[i] = Math.Abs(K[i, i]);
         for (int p = 0; p < n; p++)
         {
            if (Math.Abs(K[p, p]) <= 1e-9 * d0[p] || K[p, p] == 0)
            {
               for (int j = p; j < n; j++) K[p, j] = 0;
               K[p, p] = 1; f[p] = 0;
            }
            for (int i = p + 1; i < n; i++)
            {
               double m = K[i, p] / K[p, p];
               if (m == 0) continue;
               for (int j = p; j < n; j++) K[i, j] -= m * K[p, j];
               f[i] -= m * f[p];
            }
         }
         var u = new double[n];
         for (int i = n - 1; i >= 0; i--)
         {
            double s = f[i];
            for (int j = i + 1; j < n; j++) s -= K[i, j] * u[j];
            u[i] = s / K[i, i];
         }
         return u;
      }

      // Cable between its two (pinned) joints: elastic catenary with H, V found by Newton so the
      // far end meets its support. q is the downward load per unstressed length.
      void SolveCable(cJob.Case c)
      {
         var fr = Frames.Values.Single();
         var prop = PropFrames[fr.TagPropFrame];
         var mat = Materials[prop.TagPropMaterial].Elastic;
         int jI = fr.TagNode[1], jJ = fr.TagNode[2];
         double dx = Pos(jJ, 1) - Pos(jI, 1), h = Pos(jJ, 3) - Pos(jI, 3);
         double l = Math.Abs(dx), sx = dx < 0 ? -1 : 1, L0 = fr.LengthRelUndeformedCable * Math.Sqrt(dx * dx + h * h);
         double EA = mat.YoungsModulus[1] * prop.Property[1] * prop.Modifier[1];
         double w = mat.Weight * prop.Property[1] * prop.Modifier[8] + prop.Weight;
         double q = fr.Gravity.Sum(g => w * g.Value * Patterns[g.TagLoadPattern].Gravity[(int)g.Component] * c.Factor(g.TagLoadPattern));
         foreach (var s in fr.Spans)
         {
            if (s.Value[1] != s.Value[2] || s.LocationRelative[1] != 0 || s.LocationRelative[2] != 1)
               throw new NotSupportedException("only uniform span loads over the whole cable");
            q -= s.Value[1] * c.Factor(s.TagLoadPattern);
         }
         Func<double, double, double, double[]> at = (H, V, s) => new[] {
            H * s / EA + H / q * (Asinh((q * s - V) / H) - Asinh(-V / H)),
            (q * s * s / 2 - V * s) / EA + (Math.Sqrt(H * H + (q * s - V) * (q * s - V)) - Math.Sqrt(H * H + V * V)) / q };
         double lam = L0 * L0 > l * l + h * h ? Math.Sqrt(3 * ((L0 * L0 - h * h) / (l * l) - 1)) : 0.2;
         double h0 = Math.Abs(q * l / (2 * lam)), v0 = q / 2 * (L0 - h / Math.Tanh(lam));
         for (int it = 0; ; it++)
         {
            var r = at(h0, v0, L0); r[0] -= l; r[1] -= h;
            if (Math.Abs(r[0]) + Math.Abs(r[1]) < 1e-12 * (l + Math.Abs(h) + L0)) break;
            if (it == 200) throw new Exception("cable equilibrium not found");
            double dh = 1e-7 * h0, dv = 1e-7 * (Math.Abs(v0) + h0);
            var a = at(h0 + dh, v0, L0); var b = at(h0, v0 + dv, L0);
            double j11 = (a[0] - l - r[0]) / dh, j21 = (a[1] - h - r[1]) / dh, j12 = (b[0] - l - r[0]) / dv, j22 = (b[1] - h - r[1]) / dv;
            double det = j11 * j22 - j12 * j21;
            double ch = (r[0] * j22 - r[1] * j12) / det, cv = (j11 * r[1] - j21 * r[0]) / det;
            h0 = h0 - ch > 0 ? h0 - ch : h0 / 2; v0 -= cv;
         }
         double H0 = h0, V0 = v0;
         Joints[jI].R[1] = -sx * H0; Joints[jI].R[3] = V0;
         Joints[jJ].R[1] = sx * H0; Joints[jJ].R[3] = q * L0 - V0;
         fr.Shape = rel => { var p = at(H0, V0, rel * L0); return new[] { 0, sx * (p[0] - rel * l), 0, p[1] - rel * h }; };
      }

      static double Asinh(double x) { return Math.Log(x + Math.Sqrt(x * x + 1)); }
   }

   public class cJob
   {
      internal class Case
      {
         public string Name; public bool ToRun, Complete;
         public Dictionary<int, double> Patterns = new Dictionary<int, double>();
         public double Factor(int pattern) { double v; return Patterns.TryGetValue(pattern, out v) ? v : 0; }
      }
      internal List<Case> Cases = new List<Case>();
      internal int Status;
      readonly cAnalysisModel model;
      internal cJob(cAnalysisModel m) { model = m; }

      public void Response(ref int numIter, ref int status, ref int solver) { numIter = 1; status = Status; solver = 0; }
      public void CaseInit() { Cases.Clear(); }
      public void CaseLoadSet(int pattern) { }
      public void SetDumpStiffCase(int tag) { }
      public void CaseSetAllToRun() { foreach (var c in Cases) c.ToRun = true; }

      int NewCase(string name) { Cases.Add(new Case { Name = name }); return Cases.Count; }
      public void CaseStaticLin(string name, string type, int nForce, ref int iCase) { iCase = NewCase(name); }
      public void CaseStaticNonlin01(string name, string dirLoads, string previousCase, int[] numSegVect, int[] tagNloadStep,
         double[] factorLoadInit, int numLocStep, int numEventStepMin, int typeLoadControl, int typeUnloadControl,
         int typeGeomNonlin, bool pDelta, bool lineSearch, bool convFactor, bool convDispIncr, bool convDispTotl,
         bool convEnergy, bool convIterEnergy, bool isRestart, bool isResume, bool isContinue, bool modeShapeInit,
         bool modeShape, bool modeBuckling, bool consJointOffset, int numIterEnergy, int numIterTolDisp,
         int numIterLoadStep, int numIterMaxTotStep, int maxIterLoadStepH, int maxIterSolve, int typeHingeNodes,
         double numEventStep, double tolDispRel, double tolDispAbs, double tolGlobLoadRel, double tolLocalUnloadRel, ref int iCase)
      { iCase = NewCase(name); }

      // The last factor scales the pattern in the case.
      public void CaseLoadAss01(int iCase, int numLoadType, int loadType, int pattern, int tagAccel, int tagSeismo,
         int tagSpectrum, int tagPropJoint, bool selfMass, double f1, double f2, double f3, double f4, double f5, double scale)
      { Cases[iCase - 1].Patterns[pattern] = scale; }

      public void CaseGetStatus(int iCase, ref int status, ref int firstStep, ref int lastStep)
      {
         status = Cases[iCase - 1].Complete ? cConstant.StatusCaseComplete : 0;
         firstStep = 1; lastStep = 1;
      }

      // values(((step-1)*nJoints + (j-1))*nItems + item), index 0 unused.
      public void JointResponse(double[] values, int[] items, int[] joints, double[] coords, int[] tagStep, int[] codeRequest,
         int[] cases, int[] firstStep, int[] lastStep, double[] factors, int[] o1, int[] o2, int[] o3, int[] o4, int[] o5,
         int[] o6, double[] maxValues, int nItems, int nSteps, int nJoints, int flag, ref int nCasesOut, ref int nStepsOut, int flag2)
      {
         for (int st = 0; st < nSteps; st++)
            for (int j = 1; j <= nJoints; j++)
               for (int k = 1; k <= nItems; k++)
               {
                  var jt = model.Joints[joints[j]];
                  values[(st * nJoints + j - 1) * nItems + k] = (items[k] / 10 == 9 ? jt.R : jt.U)[items[k] % 10];
               }
         nCasesOut = 1; nStepsOut = nSteps;
      }

      // Each station is given just before and just after it (station -/+ bias):
      // values((((step-1)*nStations + (s-1))*2 + side)*nItems + item), side 0 or 1, index 0 unused.
      public void FrameResponse(double[] values, int[] items, int[] frames, int[] nStationsOfFrame, double[] stationRel,
         double[] incr, int[] tagStep, int[] codeRequest, int[] cases, int[] firstStep, int[] lastStep, double[] factors,
         int[] o1, int[] o2, int[] o3, int[] o4, int[] o5, int[] o6, double[] maxValues, double bias, int nItems,
         int nStations, int nSteps, int instaStates, int globalForces, ref int nCasesOut, ref int nStepsOut, int extVelAccel)
      {
         for (int st = 0; st < nSteps; st++)
         {
            int s = 0;
            for (int f = 1; f < frames.Length; f++)
               for (int i = 1; i <= nStationsOfFrame[f]; i++)
               {
                  s++;
                  for (int side = 0; side < 2; side++)
                  {
                     var u = model.Frames[frames[f]].Shape(stationRel[s] + (side == 0 ? -bias : bias));
                     for (int k = 1; k <= nItems; k++)
                        values[((st * nStations + s - 1) * 2 + side) * nItems + k] = u[items[k] - 9];
                  }
               }
         }
         nCasesOut = 1; nStepsOut = nSteps;
      }
   }
}
