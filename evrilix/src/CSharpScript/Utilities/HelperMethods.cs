using System;
using System.Collections.Generic;
using System.IO;
using evrilix.CSharpScript.Engine;

namespace evrilix.CSharpScript.Utilities
{
    internal static class HelperMethods
    {
        internal static string ReadTextFromFile(string path)
        {
            return File.ReadAllText(path);
        }

        /// <summary>
        /// A host object name such as "cRM.Layout" becomes the class name "cRM_Layout".
        /// </summary>
        internal static string GetCorrectTypeName(string objectName)
        {
            return objectName.Replace('.', '_');
        }

        internal static string GenerateGUID()
        {
            return Guid.NewGuid().ToString("N");
        }

        internal static string GetExecutionDir()
        {
            return AppDomain.CurrentDomain.BaseDirectory;
        }

        /// <summary>
        /// Searches the folders of PATH; the bare name is returned when none holds the file.
        /// </summary>
        internal static string FindAssemblyPathInEnvironmentVariables(string fileName)
        {
            foreach (string directory in (Environment.GetEnvironmentVariable("PATH") ?? string.Empty).Split(Path.PathSeparator))
            {
                try
                {
                    string path = Path.Combine(directory.Trim('"'), fileName);
                    if (File.Exists(path))
                    {
                        return path;
                    }
                }
                catch (ArgumentException)
                {
                }
            }
            return fileName;
        }

        /// <summary>
        /// Copies each existing file whose copy is missing or differs in its write time. A copy
        /// replaces the old file by a new one, so a domain still holding the old one keeps it.
        /// </summary>
        internal static bool CopyAssembliesToDirectory(IEnumerable<string> files, string directory)
        {
            try
            {
                Directory.CreateDirectory(directory);
                foreach (string file in files)
                {
                    string target = Path.Combine(directory, Path.GetFileName(file));
                    if (File.Exists(file) && Path.GetFullPath(file) != Path.GetFullPath(target) && File.GetLastWriteTimeUtc(target) != File.GetLastWriteTimeUtc(file))
                    {
                        File.Delete(target);
                        File.Copy(file, target);
                    }
                }
                return true;
            }
            catch (Exception ex)
            {
                Logger.WriteLine(string.Format("Exception while copying assemblies:{0}{1}{2}", Environment.NewLine, Constants.LOGGER.WHITESPACEINDENT, ex.ToString()), false);
                return false;
            }
        }
    }
}
