/*
 * Tests the C# script engine wrapper as a host uses it. NewWrapper builds a wrapper with a host
 * method and a host property, and attaches handlers on the unmanaged peer that record calls and
 * errors in per-instance lists. Scripts run through LoadScript, and the tests check the recorded
 * calls, the compiled-script cache folder, compile error reporting and aborting a running script.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;
using Xunit;
using zaltaRix;

namespace CSharpScriptTests
{
    [Collection("CSharpScript")] // the engine's cache and error callback are static
    public class CSharpScriptTests
    {
        /// <summary>
        /// Static, so every wrapper created in this test class uses the same cache folder, which
        /// the cache test relies on.
        /// </summary>
        static readonly string CacheDir = Path.Combine(Path.GetTempPath(), "csscript_" + Guid.NewGuid().ToString("N"));
        readonly List<string> calls = new List<string>();
        readonly List<string> errors = new List<string>();

        // A wrapper as the host sets it up: options, error callback, host method "Host.Call"
        // and property "Host.Value" (getter returns 5), all recorded in calls/errors.
        CSharpScriptManagedWrapper NewWrapper()
        {
            var w = new CSharpScriptManagedWrapper();
            w.SetOption("evrilixCSharpScriptCacheDir", CacheDir);
            w.SetOption("evrilixCSharpScriptUseErrorCallback", "true");
            w.AddErrorCallback();
            w.InitializeDomain(1);
            w.AddMethod("Host", "Call");
            w.AddProperty("Host", "Value", true);
            var peer = w.GetCSharpScriptUnmanagedWrapper();
            // The function handler records Object.Name(args) and returns the argument count.
            // Host.Call(2, "x") therefore returns 2 to the script, and the next call records
            // Host.Call(2).
            peer.FunctionHandlers.Add((o, n, p) => { calls.Add(o + "." + n + "(" + string.Join(",", p) + ")"); return p.Length; });
            // The getter returns 5 for any property, so Host.Value + 1 makes the setter record 6.
            peer.VarHandlerGets.Add((o, n) => 5);
            peer.VarHandlerSets.Add((o, n, v) => calls.Add(o + "." + n + "=" + v));
            // Each error is recorded as line:text:message, for example 3:int a = undefinedName;:
            // followed by the compiler's message.
            peer.ErrorHandlers.Add((text, line, pos, msg) => errors.Add(line + ":" + text + ":" + msg));
            return w;
        }

        [Fact]
        public void PlainScript_CallsHostMethodWithArguments()
        {
            NewWrapper().LoadScript("int n = Host.Call(2, \"x\");\nHost.Call(n);");
            Assert.Empty(errors);
            Assert.Equal(new[] { "Host.Call(2,x)", "Host.Call(2)" }, calls);
        }

        [Fact]
        public void ScriptWithOwnMain_Runs()
        {
            NewWrapper().LoadScript("static int Twice(int x) { return 2 * x; }\nstatic void Main()\n{\n Host.Call(Twice(21));\n}");
            Assert.Equal(new[] { "Host.Call(42)" }, calls);
        }

        [Fact]
        public void Property_ReadAndWrittenThroughGenericGetterAndSetter()
        {
            NewWrapper().LoadScript("Host.Value = Host.Value + 1;");
            Assert.Equal(new[] { "Host.Value=6" }, calls);
        }

        [Fact]
        public void SecondRunOfSameText_HitsCache()
        {
            string script = "Host.Call(\"cached\");";
            NewWrapper().LoadScript(script);
            // Counts the cache folders after the first run. An identical script must reuse its
            // entry, so the count stays the same while both runs still call the host.
            int folders = Directory.GetDirectories(CacheDir).Length;
            NewWrapper().LoadScript(script);
            Assert.Equal(folders, Directory.GetDirectories(CacheDir).Length);
            Assert.Equal(new[] { "Host.Call(cached)", "Host.Call(cached)" }, calls);
        }

        [Fact]
        public void CompileError_ReachesErrorCallbackWithScriptLine()
        {
            NewWrapper().LoadScript("Host.Call(1);\n\nint a = undefinedName;");
            Assert.Empty(calls);
            Assert.StartsWith("3:int a = undefinedName;:", Assert.Single(errors));
        }

        [Fact]
        public void AbortExecution_EndsLoopingScript()
        {
            var w = NewWrapper();
            var run = new Thread(() => w.LoadScript("Host.Call(\"started\");\nwhile (true) { }"));
            run.Start();
            // Waits up to 30 s (300 × 100 ms) for the first call, so AbortExecution hits the
            // endless loop. The thread must then end within 20 s.
            for (int i = 0; i < 300 && calls.Count == 0; i++) Thread.Sleep(100);
            Assert.Single(calls);
            w.AbortExecution();
            Assert.True(run.Join(20000));
        }
    }
}
