/*
 * Compiles a CodeDOM snippet unit with CSharpCodeProvider into a DLL with a fixed name inside a
 * given folder, where the temporary files also go. Success logs the path and returns true. On
 * failure, each error's line is shifted back by errorLineOffset and passed to
 * CSharpScriptEngine.ErrorHandler when UseErrorCallback is set and a handler exists; otherwise all
 * messages are gathered into one message box.
 */
using System.CodeDom;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using Microsoft.CSharp;
using evrilix.CSharpScript.Utilities;

namespace evrilix.CSharpScript.Engine
{
    /// <summary>
    /// Compiles the parser's code into an assembly in the item's cache folder. Errors carry the
    /// script's line numbers and go to the error callback or a message box.
    /// </summary>
    internal class Compiler
    {
        private readonly string _directory;
        internal bool IncludeDebugInformation { get; set; }
        internal string CompiledAssemblyPath { get; private set; }

        internal Compiler(string directory, string uniqueName)
        {
            _directory = directory;
            // The file name is fixed, so a second compile into the same folder writes over the
            // first assembly.
            CompiledAssemblyPath = Path.Combine(directory, Constants.COMPILER.ASSEMBLYNAME + ".dll");
        }

        internal bool Compile(CodeSnippetCompileUnit compileUnit, int errorLineOffset)
        {
            CompilerParameters parameters = new CompilerParameters()
            {
                GenerateExecutable = false,
                GenerateInMemory = false,
                OutputAssembly = CompiledAssemblyPath,
                IncludeDebugInformation = IncludeDebugInformation,
                TempFiles = new TempFileCollection(_directory, IncludeDebugInformation)
            };

            CompilerResults results;
            using (CSharpCodeProvider provider = new CSharpCodeProvider())
            {
                results = provider.CompileAssemblyFromDom(parameters, compileUnit);
            }

            if (!results.Errors.HasErrors)
            {
                Logger.WriteLine("Compiled " + CompiledAssemblyPath);
                return true;
            }

            string[] lines = compileUnit.Value.Split('\n');
            List<string> messages = new List<string>();
            foreach (CompilerError error in results.Errors)
            {
                // Warnings are neither reported nor counted; only errors make Compile return
                // false.
                if (error.IsWarning)
                {
                    continue;
                }
                int line = error.Line - errorLineOffset;
                string lineText = error.Line > 0 && error.Line <= lines.Length ? lines[error.Line - 1].Trim() : string.Empty;
                Logger.WriteLine(string.Format("Compile error in line {0}: {1}", line, error.ErrorText), false);

                if (CSharpScriptEngine.UseErrorCallback && CSharpScriptEngine.ErrorHandler != null)
                {
                    CSharpScriptEngine.ErrorHandler(lineText, line, error.Column, error.ErrorText);
                }
                else
                {
                    messages.Add(string.Format("{0} {1}: {2}", LanguageResources.Line, line, error.ErrorText));
                }
            }

            if (messages.Count > 0)
            {
                MessageBox.Show(string.Join("\n", messages), "C# Script", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            // Returns false even when every error went to the callback and no box was shown.
            return false;
        }
    }
}
