/*
 * Checks how cQuickAnalysis opens and closes an analysis model. A given input path becomes a model
 * file of the same name with extension ".Y~", and a bare name resolves against the working folder.
 * Closing sets the model to null and deletes every file starting with the model's name, unless it
 * is asked to keep them. A model opened with no name lives in core under a temp-folder name.
 */
using System;
using System.IO;
using Xunit;
using ZENLELIX.QuickAnalysis;
using ZENLELIX.SAPFire;

namespace QuickAnalysis.Tests
{
   /// <summary>
   /// Deriving from cQuickAnalysis gives the tests direct calls to its open and close methods.
   /// </summary>
   public class QuickAnalysisTests : cQuickAnalysis
   {
      [Fact]
      public void CloseRemovesEveryFileOfTheModelNameOnlyUnlessKept()
      {
         string dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
         // The working folder is saved so that finally can restore it after the bare-name case
         // changes it.
         string cwd = Environment.CurrentDirectory;
         Directory.CreateDirectory(dir);
         try
         {
            cAnalysisModel model = OpenQuickAnalysis(Path.Combine(dir, "sect.dat"));
            Assert.Equal(Path.Combine(dir, "sect.Y~"), model.FileName);
            foreach (string f in new[] { "sect.Y~", "sect.GOModel.txt", "other.Y~" })
               File.WriteAllText(Path.Combine(dir, f), "");

            // True keeps every file; the model is still set to null through ref.
            CloseQuickAnalysis(ref model, true);
            Assert.Null(model);
            Assert.Equal(3, Directory.GetFiles(dir).Length);

            model = OpenQuickAnalysis(Path.Combine(dir, "sect.dat"));
            CloseQuickAnalysis(ref model);
            // The default close removed sect.Y~ and sect.GOModel.txt but not other.Y~, so files
            // are matched by the model's name.
            Assert.Equal(new[] { Path.Combine(dir, "other.Y~") }, Directory.GetFiles(dir));

            // A bare name lies in the working folder.
            Environment.CurrentDirectory = dir;
            model = OpenQuickAnalysis("sect.dat");
            // The relative path writes into dir, the working folder at this point.
            File.WriteAllText("sect.Y~", "");
            CloseQuickAnalysis(ref model);
            Assert.Null(model);
            Assert.Equal(new[] { Path.Combine(dir, "other.Y~") }, Directory.GetFiles(dir));
         }
         finally
         {
            // The working folder is restored first, so the folder being deleted is no longer the
            // current one.
            Environment.CurrentDirectory = cwd;
            Directory.Delete(dir, true);
         }
      }

      [Fact]
      public void ModelWithoutFileNameIsKeptInCoreUnderATempName()
      {
         cAnalysisModel model = OpenQuickAnalysis();
         Assert.True(model.FilesInCore);
         // GetDirectoryName drops the trailing separator that GetTempPath keeps, so one is added
         // back before comparing.
         Assert.Equal(Path.GetTempPath(), Path.GetDirectoryName(model.FileName) + Path.DirectorySeparatorChar);
         Assert.Equal(".Y~", Path.GetExtension(model.FileName));
         CloseQuickAnalysis(ref model);
      }
   }
}
