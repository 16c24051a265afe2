/*
 * Drives an analysis model through its life with static helpers: OpenQuickAnalysis initializes the
 * shared server once and creates a configured model, RunQuickAnalysis solves it and returns its
 * status, and CloseQuickAnalysis deletes its files and releases it. The static properties are
 * process-wide settings read when a model is opened, so they must be set before OpenQuickAnalysis
 * to affect it. Two index helpers flatten 1-based grid coordinates into linear positions.
 */
using System;
using System.IO;
using System.Windows.Forms;

using ZENLELIX.SAPFire;

namespace ZENLELIX.QuickAnalysis
{
   /// <summary>
   /// Abstract with a protected constructor and only static members, so subclasses call the helpers
   /// directly.
   /// </summary>
   public abstract class cQuickAnalysis
   {
      private static bool _PROGRAMFORRELEASE;
      private static string _ProgramLabel;
      private static double _FactorForceToKN;
      private static double _FactorLengthToM;
      private static double _FactorTemperatureToC;
      private static bool _PrintGoModel;
      private static bool _AllowLogging;

      private const string GoModelExtenstion = "Y~";

      /// <summary>
      /// Unit factors of 1.0 pass values to the model unscaled; logging and model printing start
      /// switched off.
      /// </summary>
      static cQuickAnalysis()
      {
         PROGRAMFORRELEASE = false;
         ProgramLabel = "QuickAnalysis";
         FactorForceToKN = 1.0;
         FactorLengthToM = 1.0;
         FactorTemperatureToC = 1.0;
         PrintGoModel = false;
         AllowLogging = false;
      }

      protected cQuickAnalysis()
      {
      }

      public static bool PROGRAMFORRELEASE
      {
         get { return cQuickAnalysis._PROGRAMFORRELEASE; }
         set { cQuickAnalysis._PROGRAMFORRELEASE = value; }
      }

      public static string ProgramLabel
      {
         get { return cQuickAnalysis._ProgramLabel; }
         set { cQuickAnalysis._ProgramLabel = value; }
      }

      public static double FactorForceToKN
      {
         get { return cQuickAnalysis._FactorForceToKN; }
         set { cQuickAnalysis._FactorForceToKN = value; }
      }

      public static double FactorLengthToM
      {
         get { return cQuickAnalysis._FactorLengthToM; }
         set { cQuickAnalysis._FactorLengthToM = value; }
      }

      public static double FactorTemperatureToC
      {
         get { return cQuickAnalysis._FactorTemperatureToC; }
         set { cQuickAnalysis._FactorTemperatureToC = value; }
      }

      public static bool PrintGoModel
      {
         get { return cQuickAnalysis._PrintGoModel; }
         set { cQuickAnalysis._PrintGoModel = value; }
      }

      public static bool AllowLogging
      {
         get { return cQuickAnalysis._AllowLogging; }
         set { cQuickAnalysis._AllowLogging = value; }
      }

      /// <summary>
      /// A null model is a no-op; otherwise the model's files are removed unless KeepFiles is true,
      /// then the server releases the model.
      /// </summary>
      protected static void CloseQuickAnalysis(ref cAnalysisModel goModel, bool KeepFiles = false)
      {
         if (goModel != null)
         {
            if (!KeepFiles)
            {
               // GetFullPath resolves a relative file name first, so GetDirectoryName yields a
               // real folder instead of an empty string.
               string folder = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(goModel.FileName));
               string baseName = System.IO.Path.GetFileNameWithoutExtension(goModel.FileName);

               // Matches every file in the folder that shares the model's base name, whatever its
               // extension.
               string[] files = System.IO.Directory.GetFiles(folder, baseName + ".*");

               foreach (string file in files)
               {
                  // Delete failures are swallowed so one locked file stops neither the remaining
                  // deletions nor the model release.
                  try
                  {
                     System.IO.File.Delete(file);
                  }
                  catch (Exception)
                  {
                  }
               }
            }
            cServer.DeleteAnalysisModel(goModel);

            // Clearing the caller's reference through ref makes a second close call do nothing.
            goModel = null;
         }
      }

      protected static cAnalysisModel OpenQuickAnalysis(string FileName = null)
      {
         cAnalysisModel goModel = null;

         // The server must be configured before it creates a model, so initialization comes first.
         InitializeAnalysis();
         goModel = cServer.CreateAnalysisModel();

         goModel.VersionGUIGo = 8470;
         goModel.TypeOptimization = cAnalysisModel.eTypeOptimization.LittleMemory;
         goModel.TypeSolver = cAnalysisModel.eTypeSolver.SparseDirectBlocked;
         goModel.TypeProcess = cAnalysisModel.eTypeProcess.Serial;
         goModel.TypeThread = cAnalysisModel.eTypeThread.Serial;
         goModel.SaveAfterRun = false;

         // Without a file name the model gets a random name in the temp folder and keeps its files
         // in core.
         if (string.IsNullOrEmpty(FileName))
         {
            goModel.FilesInCore = true;
            goModel.FileName = Path.GetTempPath() + Path.ChangeExtension(Path.GetRandomFileName(), GoModelExtenstion);
         }
         else
         {
            goModel.FilesInCore = false;
            goModel.FileName = Path.ChangeExtension(FileName, GoModelExtenstion);
         }

         goModel.LogToFile = AllowLogging;
         goModel.LogToMonitor = AllowLogging;
         // Factors are copied now, so changing the static properties later does not alter an open
         // model.
         goModel.ForceToKN = FactorForceToKN;
         goModel.LengthToM = FactorLengthToM;
         goModel.TemperatureToC = FactorTemperatureToC;

         cServer.LogToConsole();

         return goModel;
      }

      protected static int RunQuickAnalysis(cAnalysisModel goModel)
      {
         int numIter = 0, status = 0, solverType = 0;

         if (PrintGoModel)
         {
            // Output is redirected only while the model prints itself; for run.ext the file is
            // run.GOModel.txt, then logging returns to the console.
            cServer.LogToFile(Path.ChangeExtension(goModel.FileName, "GOModel.txt"));
            goModel.PrintSelf();
            cServer.LogToConsole();
         }

         goModel.Run();
         // Only status is returned; the iteration count and solver type are discarded.
         goModel.Job.Response(ref numIter, ref status, ref solverType);

         return status;
      }

      /// <summary>
      /// Runs its body once per process, so ProgramLabel and PROGRAMFORRELEASE changed after the
      /// first open never reach the server.
      /// </summary>
      private static void InitializeAnalysis()
      {
         if (!cServer.IsInitialized)
         {
            string directory = System.IO.Path.GetDirectoryName(Application.ExecutablePath) + System.IO.Path.DirectorySeparatorChar;

            cServer.ProgramType = cServer.eProgramType.GUI;
            cServer.ExePathx32 = directory + cServer.ExeName;
            // The 64-bit executable lives in a subfolder named after the enum value, beside the
            // 32-bit one.
            cServer.ExePathx64 = directory + cServer.eTypeGo.Unsafe_x64.ToString() + System.IO.Path.DirectorySeparatorChar + cServer.ExeName;
            cServer.ProgramLabel = ProgramLabel;
            cServer.IsProgramForRelease = PROGRAMFORRELEASE;
            cServer.ProgramLevel = cServer.eProgramLevel.Components;

            // use the same log file for all programs
            cServer.OutFileName = "C:\\Program Files\\Example Vendor\\CSIout.txt";

            cServer.IsInitialized = true;
         }
      }

      /// <summary>
      /// Column-major with 1-based i and j: i=2, j=2, N1=3 gives 1*3+2 = 5; checked throws
      /// OverflowException instead of wrapping.
      /// </summary>
      protected static int Index2D(int i, int j, int N1)
      {
         return checked((j - 1) * N1 + i);
      }

      /// <summary>
      /// Extends the 2D layout by planes: i=1, j=2, k=2, N1=3, n2=2 gives (1*2+1)*3+1 = 10.
      /// </summary>
      protected static int Index3D(int i, int j, int k, int N1, int n2)
      {
         return checked(((k - 1) * n2 + (j - 1)) * N1 + i);
      }
   }
}
