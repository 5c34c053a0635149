/*
 * Turns a user's script text into a CodeDom compile unit that can then be compiled and run. Parse
 * reads the script one line at a time. It removes include directives and some statements, collects
 * assembly references and using namespaces, and notes whether the script declares its own entry
 * point or builds its own cRMApplication. It then builds a generated program class, plus a class
 * for each distinct parent object name in the ScriptObjectsContainer, and renders both with the C#
 * code provider. The script becomes either the body of the generated entry point or the text that
 * replaces a placeholder method. Results are left in CompileUnit, ReferencedAssemblies,
 * HasSpecifiedReferenceCaching, CRMObjectAdded, TypesWithInitializer and ErrorLineOffset; the last
 * two build up on the instance rather than being cleared by Parse.
 */
using System;
using System.Collections.Generic;
using System.CodeDom;
using System.CodeDom.Compiler;
using Microsoft.CSharp;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using evrilix.CSharpScript.Utilities;
using Constants = evrilix.CSharpScript.Utilities.Constants;

namespace evrilix.CSharpScript.Engine
{
    /// <summary>
    /// Handles the preprocessing of user code. Gets it ready for compilation.
    /// </summary>
    public class Parser
    {
        /// <summary>
        /// Source of the host objects, properties and methods that CreateCodeTypeDeclarations and
        /// AddcRMUsings turn into generated fields and members. Parse dereferences it, so it has to
        /// be set before the first call.
        /// </summary>
        internal ScriptObjectsContainer SOC;

        /// <summary>
        /// Engine and interface assemblies that every script references. Parse resolves a bare file
        /// name first against the execution directory and then through the environment-variable
        /// search, and copies the resolved files into the cache location.
        /// </summary>
        private HashSet<string> _predefinedUserReferences = new HashSet<string>() { Constants.MISC.ENGINEMODULENAME + ".dll", Constants.MISC.INTERFACEMODULENAME + ".dll" };
        /// <summary>
        /// Framework assemblies referenced by bare file name; they go into the system reference set
        /// unchanged.
        /// </summary>
        private HashSet<string> _predefinedSystemReferences = new HashSet<string>() { "System.dll", "System.Core.dll", "Microsoft.CSharp.dll" };
        /// <summary>
        /// Namespaces imported by every generated script. AddcRMUsings may add one more to this
        /// instance set, and that addition stays for later Parse calls on the same Parser.
        /// </summary>
        private HashSet<string> _predefinedUsings = new HashSet<string>() { "System" };

        /// <summary>
        /// Gets the <see cref="CodeSnippetCompileUnit"/>.
        /// </summary>
        /// <value>The <see cref="CodeSnippetCompileUnit"/>.</value>
        internal CodeSnippetCompileUnit CompileUnit { get; private set; }

        /// <summary>
        /// Gets a value indicating whether [include debug information].
        /// </summary>
        /// <value><c>true</c> if [include debug information]; otherwise, <c>false</c>.</value>
        internal bool IncludeDebugInformation { get; private set; }

        /// <summary>
        /// Gets a value indicating whether the cRMApplication object has been added.
        /// </summary>
        /// <value><c>true</c> if [cRM object added]; otherwise, <c>false</c>.</value>
        internal bool CRMObjectAdded { get; private set; }

        internal bool HasSpecifiedReferenceCaching { get; private set; }

        /// <summary>
        /// User assemblies referenced by the last Parse, each paired with its last write time in
        /// UTC as read at parse time.
        /// </summary>
        internal List<Cache.ReferencedAssembly> ReferencedAssemblies { get; private set; }

        internal int ErrorLineOffset;

        /// <summary>
        /// The _types with initializer
        /// </summary>
        internal List<string> TypesWithInitializer = new List<string>();


        /// <summary>
        /// Initializes a new instance of the <see cref="Parser"/> class.
        /// </summary>
        /// <param name="SOC">The SOC.</param>
        public Parser(ScriptObjectsContainer SOC)
            : this(SOC, false)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Parser"/> class.
        /// </summary>
        /// <param name="SOC">The SOC.</param>
        /// <param name="includeDebugInformation">if set to <c>true</c> [include debug information].</param>
        public Parser(ScriptObjectsContainer SOC, bool includeDebugInformation)
        {
            this.SOC = SOC;
            this.IncludeDebugInformation = includeDebugInformation;
            // CRMObjectAdded turns true only when CreateCodeTypeDeclarations generates the cRM
            // field, and nothing sets it back to false afterwards.
            this.CRMObjectAdded = false;
        }

        /// <summary>
        /// Returns false without building anything when the script is empty or whitespace only.
        /// Otherwise it fills CompileUnit and the related properties and returns true.
        /// optionalScriptFilePath, when given, lets include ref directives resolve relative to the
        /// script's folder.
        /// </summary>
        internal bool Parse(string codeToParse, string optionalScriptFilePath)
        {
            Logger.WriteLine("Parsing code");

            // Check if code to parse is empty
            if (string.IsNullOrEmpty(codeToParse.Trim()))
            {
                Logger.WriteLine("Given string is empty, no parsing or executing required");
                return false; // No execution required
            }

            // Hash sets, so that a reference or namespace named twice, including one that repeats
            // a predefined entry, is added only once.
            var referencedUserDlls = new HashSet<string>();
            var referencedSystemDlls = new HashSet<string>();

            var usings = new HashSet<string>();

            var executionDir = HelperMethods.GetExecutionDir();

            foreach (var reference in _predefinedUserReferences)
            {
                var absoluteReference = reference;
                if (!reference.Contains("\\")) // If filename only (with no path): try to find directly in application dir
                {
                    absoluteReference = Path.Combine(executionDir, reference);

                    if (!File.Exists(absoluteReference))
                    {
                        absoluteReference = HelperMethods.FindAssemblyPathInEnvironmentVariables(reference);
                    }
                }

                referencedUserDlls.Add(absoluteReference);
            }

            // Runs before any script directive is read, so only the predefined engine assemblies
            // are copied here, not the ones the script includes.
            HelperMethods.CopyAssembliesToDirectory(referencedUserDlls, Cache.CacheFileLocation);

            referencedSystemDlls.UnionWith(_predefinedSystemReferences);

            // Must run before the union below, because it may add a namespace to _predefinedUsings
            // that would otherwise be missed on this call.
            AddcRMUsings();

            usings.UnionWith(_predefinedUsings);

            string code = string.Empty;

            // These two variables indicate that a script has its own main method / its own generated cRM application object
            bool mainMethodFound = false;
            // Starts true: the generated cRM field is added unless a live, uncommented
            // cRMApplication construction is found.
            bool cRMObjectHasToBeAdded = true;

            bool? hasSpecifiedReferenceCaching = null;

            // Create a text reader and read the text
            using (StringReader textReader = new StringReader(codeToParse))
            {
                // Captures the text between the quotes of an include ref directive; the greedy
                // group runs to the last quote followed by --> on the line.
                var refReg = new Regex("<\\!--\\#include ref=\\\"(?<filename>.*)\\\"-->");
                Logger.WriteLine(string.Format("Regular expression to find assemblies to include in script code: \"{0}\"", refReg.ToString()));

                var usingReg = new Regex("<\\!--\\#include using=\\\"(?<using>.*)\\\"-->");
                Logger.WriteLine(string.Format("Regular expression to find usings to include in script code: \"{0}\"", usingReg.ToString()));

                // Finds a void or int method named after the entry-point constant, with optional
                // whitespace before the opening parenthesis.
                var mainReg = new Regex("(?:void|int){1}\\s+" + Constants.PARSER.ENTRYPOINTMETHODNAME + "\\s*\\(");
                Logger.WriteLine(string.Format("Regular expression to find main method in script code: \"{0}\"", mainReg.ToString()));

                // Finds a line that declares var or cRMApplication and assigns a new
                // cRMApplication to it.
                var cRMReg = new Regex("(?:var|cRMApplication).*=.*new cRMApplication");
                Logger.WriteLine(string.Format("Regular expression to find cRM object in script code: \"{0}\"", cRMReg.ToString()));

                string line;

                // Turns true at the first matching cRM, entry-point, debugger-call,
                // Environment.Exit or region-start line and never turns back. Include directives
                // are therefore honoured only at the top of the script; later ones stay in the
                // code as ordinary text.
                bool prevLineReferenceStatement = false;
                // True between the Visual Studio only region markers. Lines in that region are
                // commented out in the output and do not count for the cRM, entry-point and
                // debugger checks.
                bool isInsideVSRegion = false;

                while ((line = textReader.ReadLine()) != null)
                {
                    // ignore lines that contain nothing or only whitespaces
                    if (line.Trim().Length > 0)
                    {
                        if (IncludeDebugInformation)
                        {
                            Logger.WriteLine(string.Format("Currently processing line: {0}", line));
                        }

                        if (!hasSpecifiedReferenceCaching.HasValue
                            && line.IndexOf("<!--#pragma referencecaching-->", StringComparison.InvariantCultureIgnoreCase) > -1)
                        {
                            hasSpecifiedReferenceCaching = true;
                        }

                        if (!prevLineReferenceStatement)
                        {
                            // Check if user wants to add assembly
                            var assemblyReferenceMatch = refReg.Match(line);
                            if (assemblyReferenceMatch.Success)
                            {
                                // Candidates are tried in this order: rooted path, the script's
                                // folder, the working directory, a System-prefixed framework name,
                                // then the GAC. The first that applies wins, and only the last two
                                // add to the system references.
                                var userInclude = assemblyReferenceMatch.Groups["filename"].Value;

                                Logger.WriteLine("Assembly include found: " + userInclude);

                                // Appends .dll unless it is already there (case-insensitive), so
                                // 'Foo' and 'Foo.dll' resolve the same file.
                                var dllName = userInclude.EndsWith(".dll", StringComparison.OrdinalIgnoreCase)
                                    ? userInclude : userInclude + ".dll";

                                // Resolved against the process's current working directory, not
                                // the script's folder.
                                string absolutePath = Path.GetFullPath(dllName);
                                // Built only for a relative include when the script's path is
                                // known; for example, include Lib from C:\s\a.cs gives
                                // C:\s\Lib.dll.
                                string relativeToScriptPath = optionalScriptFilePath != null && !Path.IsPathRooted(userInclude)
                                    ? Path.Combine(Path.GetDirectoryName(optionalScriptFilePath), dllName) : null;

                                // Resolve reference that either is a full Windows path
                                // or a path that is directly relative to the script's working directory
                                if (Path.IsPathRooted(userInclude) && File.Exists(userInclude))
                                {
                                    Logger.WriteLine(string.Format("Resolving '{0}' as '{1}'", userInclude, userInclude));
                                    referencedUserDlls.Add(userInclude);
                                }
                                // If in the directory that the script is in
                                else if (relativeToScriptPath != null && File.Exists(relativeToScriptPath))
                                {
                                    Logger.WriteLine(string.Format("Resolving '{0}' as '{1}'", userInclude, relativeToScriptPath));
                                    referencedUserDlls.Add(relativeToScriptPath);
                                }
                                // If in the current working directory
                                else if (File.Exists(absolutePath))
                                {
                                    Logger.WriteLine(string.Format("Resolving '{0}' as '{1}'", userInclude, absolutePath));
                                    referencedUserDlls.Add(absolutePath);
                                }
                                // If .Net System library
                                else if (userInclude.StartsWith("System."))
                                {
                                    Logger.WriteLine(string.Format("Resolving '{0}' as '{1}'", userInclude, dllName));
                                    referencedSystemDlls.Add(dllName);
                                }
                                // Otherwise try to find it in the GAC
                                else
                                {
                                    try
                                    {
                                        // Loads the assembly by name without running it, only to
                                        // learn its file location for the reference.
                                        var asm = System.Reflection.Assembly.ReflectionOnlyLoad(userInclude);
                                        Logger.WriteLine(string.Format("Resolving '{0}' as '{1}'", userInclude, asm.Location));
                                        referencedSystemDlls.Add(asm.Location);
                                    }
                                    catch (FileLoadException)
                                    {
                                        // Turns the load failure into a message meant for the
                                        // script's author.
                                        throw new UserDisplayableException($"Could not resolve assembly '{userInclude}'. Make sure the file path is correct. To reference an assembly from the GAC, try to specify the fully qualified assembly name.");
                                    }

                                }
                                // The directive line is left out of the code, so the offset
                                // shrinks by one to keep compile errors pointing at the right
                                // script line.
                                ErrorLineOffset--;
                                continue;
                            }

                            var usingReferenceMatch = usingReg.Match(line);
                            if (usingReferenceMatch.Success)
                            {
                                // The captured namespace becomes a using directive in the
                                // generated header, and the directive line itself is dropped.
                                usings.Add(usingReferenceMatch.Groups["using"].Value);
                                Logger.WriteLine("Using include found");

                                ErrorLineOffset--;
                                continue;
                            }
                            else if (line.StartsWith("<!--#include file="))
                            {
                                // File include directives are only removed here, not processed.
                                // They must start at the first column, because the line is not
                                // trimmed before this test.
                                ErrorLineOffset--;
                                continue;
                            }
                        }

                        // Checked on every line, even after a construction was found; any match
                        // also ends the directive section.
                        if (cRMReg.Match(line).Success)
                        {
                            prevLineReferenceStatement = true;

                            // A construction inside the Visual Studio region or behind a comment
                            // marker does not count, so the generated cRM field is still added.
                            if (!isInsideVSRegion && !IsCommentedOut(line, "new cRMApplication"))
                            {
                                Logger.WriteLine("cRM object found");
                                cRMObjectHasToBeAdded = false;
                            }
                        }

                        // Only the first live entry-point declaration counts; after it is found
                        // the check is skipped.
                        if (!mainMethodFound)
                        {
                            if (mainReg.Match(line).Success)
                            {
                                prevLineReferenceStatement = true;

                                // IsCommentedOut throws when the token is absent, so this depends
                                // on the matched entry-point name containing Main.
                                if (!isInsideVSRegion && !IsCommentedOut(line, "Main"))
                                {
                                    Logger.WriteLine("Main method found");
                                    mainMethodFound = true;
                                }
                            }
                        }

                        // Without debug information, live Debugger.Launch and Debugger.Break lines
                        // are left out of the code. Commented ones, and those inside the Visual
                        // Studio region, are kept.
                        if (!IncludeDebugInformation)
                        {
                            if (line.Contains("Debugger.Launch") || line.Contains("Debugger.Break"))
                            {
                                prevLineReferenceStatement = true;

                                // Don't add it
                                if (!isInsideVSRegion && !(line.Contains("Debugger.Launch") ? IsCommentedOut(line, "Debugger.Launch") : IsCommentedOut(line, "Debugger.Break")))
                                {
                                    continue;
                                }
                            }
                        }

                        // Any line containing an Environment.Exit call is dropped, even inside the
                        // Visual Studio region or after a comment marker.
                        if (line.Contains("Environment.Exit("))
                        {
                            prevLineReferenceStatement = true;

                            // Don't add it but reduce the error line offset
                            ErrorLineOffset--;
                        }
                        else
                        {
                            // The end marker is checked before appending, so the #endregion line
                            // itself is written uncommented. ToLower makes the match
                            // case-insensitive.
                            if (isInsideVSRegion && line.ToLower().Contains("#endregion visual studio only"))
                            {
                                isInsideVSRegion = false;

                                Logger.WriteLine("Leaving VS region");
                            }

                            // The separator goes before each appended line, so this branch never
                            // leaves a trailing line break.
                            if (code.Length != 0)
                            {
                                code += Environment.NewLine;
                            }
                            // Inside the region each line gets a // prefix, which keeps the line
                            // count but removes the line from compilation.
                            code += (isInsideVSRegion ? "//" : "") + line;

                            // The start marker is checked after appending, so the #region line
                            // stays uncommented and only the lines after it are disabled.
                            if (!isInsideVSRegion && line.ToLower().Contains("#region visual studio only"))
                            {
                                prevLineReferenceStatement = true;

                                isInsideVSRegion = true;
                                Logger.WriteLine("Entering VS region");
                            }
                        }
                    }
                    else
                    {
                        // Blank lines before any code are dropped and counted off the offset;
                        // later blank lines keep their place as empty lines.
                        if (code.Length == 0)
                        {
                            ErrorLineOffset--;
                        }
                        else
                        {
                            code += Environment.NewLine;
                        }
                    }
                }

                // Inject script into main method with already compiled structure
                var startOffset = 0;
                // The injection point is just after the opening brace of the script's own entry
                // point. The pattern needs the brace on the same line as the signature; when it
                // does not match, startOffset stays 0 and the debug lines go at the very start of
                // the code.
                if (mainMethodFound)
                {
                    var mainMethodRegex = new Regex("(?:void|int){1}\\s+" + Constants.PARSER.ENTRYPOINTMETHODNAME + "\\s*\\(.*\\)\\s*{");
                    var mainMethodMatch = mainMethodRegex.Match(code);

                    if (mainMethodMatch.Success)
                    {
                        // Example: a match starting at index 40 and spanning 25 characters puts
                        // the debug lines at index 65, right after the brace.
                        startOffset = mainMethodMatch.Index + mainMethodMatch.Length;
                    }
                }

                if (IncludeDebugInformation)
                {
                    // Both inserts use the same offset, so the Launch line, inserted second, ends
                    // up before the Break line.
                    code = code.Insert(startOffset, Environment.NewLine + @"if (System.Diagnostics.Debugger.IsAttached) { System.Diagnostics.Debugger.Break(); }");
                    code = code.Insert(startOffset, Environment.NewLine + @"System.Diagnostics.Debugger.Launch();");

                    // Adjust error offset for added lines
                    ErrorLineOffset += 2;
                }
            }

            // The unnamed namespace carries the header comment and the imports, and the named one
            // holds the generated classes; both are written into one text in that order.
            var usingNamespace = AddUsings(usings);

            // The script code goes into the types as the entry-point body only when the script has
            // no entry point of its own.
            var programNamespace = CreateNamespace(CreateCodeTypeDeclarations(mainMethodFound, cRMObjectHasToBeAdded, code));

            // Create actual codedom code
            StringBuilder sb = new StringBuilder();
            using (StringWriter textWriter = new StringWriter(sb))
            {
                // C bracing puts each brace on its own line, and VerbatimOrder keeps members in
                // the order they were added, which the placeholder replacement and the offset
                // count below depend on.
                var cgo = new CodeGeneratorOptions()
                {
                    BracingStyle = "C",
                    VerbatimOrder = true,
                };
                var provider = new CSharpCodeProvider();

                // The unnamed namespace is written first, so its using directives come before the
                // program namespace.
                provider.GenerateCodeFromNamespace(usingNamespace, textWriter, cgo);
                provider.GenerateCodeFromNamespace(programNamespace, textWriter, cgo);

                Logger.WriteLine("Code from namespaces created");
            }

            // Inject script code into dummy void
            string finishedCode = string.Empty;
            if (mainMethodFound)
            {
                // The whole script, with its own classes and entry point, replaces the empty
                // placeholder method. The pattern allows any whitespace, line breaks included,
                // between the tokens the generator emits.
                finishedCode =
                    Regex.Replace(sb.ToString(),
                        "public\\s+static\\s+void\\s+" + Constants.PARSER.DUMMYMETHODNAME + "\\s*\\(\\s*\\)\\s*\\{\\s*\\}",
                        code);

                Logger.WriteLine("Script code injected into codedom-generated framework");
            }
            else
            {
                finishedCode = sb.ToString();
            }

            // Has to run after the final text is known, because it counts the generated lines that
            // come before the first script line.
            CalculateLineOffset(code, finishedCode);

            // The compile unit holds the finished source as one snippet; the references are
            // attached below.
            CompileUnit = new CodeSnippetCompileUnit(finishedCode);

            HasSpecifiedReferenceCaching = hasSpecifiedReferenceCaching.GetValueOrDefault(false);

            // Guarded because Aggregate without a seed throws on an empty set; only the log
            // message needs the guard.
            if (referencedUserDlls.Count > 0)
            {
                Logger.WriteLine(string.Format("Adding user assemblies as reference: {0}{1}{2}", Environment.NewLine, Constants.LOGGER.WHITESPACEINDENT, referencedUserDlls.Aggregate((current, next) => current + Environment.NewLine + Constants.LOGGER.WHITESPACEINDENT + next)));
                CompileUnit.ReferencedAssemblies.AddRange(referencedUserDlls.ToArray());
            }

            // Pairs each user assembly path with its last write time in UTC as read at this
            // moment.
            ReferencedAssemblies = referencedUserDlls.Select(userAssembly => new Cache.ReferencedAssembly(userAssembly, File.GetLastWriteTimeUtc(userAssembly))).ToList();

            if (referencedSystemDlls.Count > 0)
            {
                Logger.WriteLine(string.Format("Adding system assemblies as reference: {0}{1}{2}", Environment.NewLine, Constants.LOGGER.WHITESPACEINDENT, referencedSystemDlls.Aggregate((current, next) => current + Environment.NewLine + Constants.LOGGER.WHITESPACEINDENT + next)));
                CompileUnit.ReferencedAssemblies.AddRange(referencedSystemDlls.ToArray());
            }

            Logger.WriteLine("Created compile unit");
            Logger.WriteLine("Parsing finished");

            return true; // Execution required
        }

        /// <summary>
        /// Adds the using constructs to the specified <see cref="CodeNamespace"/>.
        /// </summary>
        /// <param name="usingCollection">The usings to add.</param>
        private CodeNamespace AddUsings(HashSet<string> usingCollection)
        {
            // An unnamed CodeNamespace, so the provider writes its imports as top-level using
            // directives with no namespace block around them.
            CodeNamespace usingNamespace = new CodeNamespace();

            // Add copyright header and comment that says that this file has been auto-generated
            usingNamespace = AddCopyrightComment(usingNamespace);

            // Add the collected usings
            if (usingCollection.Count > 0)
            {
                foreach (string s in usingCollection)
                {
                    usingNamespace.Imports.Add(new CodeNamespaceImport(s));
                }
                Logger.WriteLine(string.Format("Created using statements: {0}{1}{2}", Environment.NewLine, Constants.LOGGER.WHITESPACEINDENT, usingCollection.Aggregate((current, next) => current + Environment.NewLine + Constants.LOGGER.WHITESPACEINDENT + next)));
            }

            return usingNamespace;
        }

        /// <summary>
        /// Creates the specified namespace (defaults to Namespaces.Program).
        /// </summary>
        /// <param name="typesCollection">The types collection.</param>
        private CodeNamespace CreateNamespace(List<CodeTypeDeclaration> typesCollection)
        {
            // All generated classes share this one namespace; an empty list still produces the
            // namespace, just with no types.
            CodeNamespace programNamespace = new CodeNamespace(Constants.PARSER.NAMESPACENAME);
            if (typesCollection.Count > 0)
            {
                foreach (CodeTypeDeclaration codeTypeDeclaration in typesCollection)
                {
                    programNamespace.Types.Add(codeTypeDeclaration);
                }
            }

            Logger.WriteLine(string.Format("Created namespace: {0}", programNamespace.Name));

            return programNamespace;
        }

        /// <summary>
        /// Builds the program class first, then appends one class for each distinct parent object
        /// name from SOC's properties and methods. The list order is the order in which the classes
        /// are emitted.
        /// </summary>
        private List<CodeTypeDeclaration> CreateCodeTypeDeclarations(bool mainMethodFound, bool cRMObjectHasToBeAdded, string unprocessedCode)
        {
            List<CodeTypeDeclaration> returnList = new List<CodeTypeDeclaration>();

            // Main program
            var programType = new CodeTypeDeclaration(Constants.PARSER.MAINCLASSNAME);
            programType.IsClass = true;
            programType.Attributes = MemberAttributes.Public;
            // Deriving from MarshalByRefObject lets a caller in another application domain use the
            // instance by reference instead of by copy.
            programType.BaseTypes.Add(typeof(MarshalByRefObject));
            programType.BaseTypes.Add(typeof(ICSharpDomainProxy));
            Logger.WriteLine(string.Format("Created type: \"{0}\"", programType.Name));

            // Auto-generated cRM application object
            // Only needed if a script is executed through its compiled engine part instead of its own
            string switchCaseEntryCRM = string.Empty;
            string switchCaseEntrySQLShell = string.Empty;
            string switchCaseEntryHostApp = string.Empty;

            // Each recognised host object becomes a public static field on the program class, plus
            // a case string for the InitializeHostApplications switch; an unknown name gets
            // neither.
            foreach (HostObjectDefinition currentHostObject in SOC.HostObjects)
            {
                CodeMemberField hostObject = new CodeMemberField()
                {
                    Attributes = MemberAttributes.Public | MemberAttributes.Static,
                };
                switch (currentHostObject.Name)
                {
                    case "cRM":
                        // When the script builds its own cRMApplication, no field or case is
                        // generated, so hostName cRM falls through to default.
                        if (cRMObjectHasToBeAdded)
                        {
                            hostObject.Name = Constants.PARSER.CRMFIELDNAME;
                            hostObject.Type = new CodeTypeReference("cRMApplication");

                            // A non-zero pid attaches to that process, and zero takes the active
                            // instance. The case assigns the field named by the same constant that
                            // was declared just above.
                            switchCaseEntryCRM = "case \"cRM\": " + Constants.PARSER.CRMFIELDNAME + " = (pid != 0) ? new cRMApplication(pid, true) : new cRMApplication(EApplicationStartType.GetActiveobject); break; ";
                            CRMObjectAdded = true;
                        }
                        else
                        {
                            hostObject = null;
                        }
                        break;

                    case "SQLShell":
                        // The field takes the host object's own name while the case string assigns
                        // the SQLShell field constant, so the two have to agree for the generated
                        // code to compile; the same holds for HostApp below.
                        hostObject.Name = currentHostObject.Name;
                        hostObject.Type = new CodeTypeReference("SQLShellApplication");

                        switchCaseEntrySQLShell = "case \"SQLShell\": " + Constants.PARSER.SQLSHELLFIELDNAME + " = new SQLShellApplication(dispatch); break; ";
                        break;

                    case "HostApp":
                        hostObject.Name = currentHostObject.Name;
                        hostObject.Type = new CodeTypeReference("HostAppApplication");

                        switchCaseEntryHostApp = "case \"HostApp\": " + Constants.PARSER.HOSTAPPFIELDNAME + " = new HostAppApplication(dispatch); break; ";
                        break;

                    default:
                        hostObject = null;
                        break;
                }

                if (hostObject != null)
                {
                    programType.Members.Add(hostObject);
                    Logger.WriteLine(string.Format("Added field \"{0}\" to type \"{1}\"", hostObject.Name, programType.Name));
                }
            }

            // Initialize Host Applications in a switch-case
            var initializeHostApplicationsMethod = new CodeMemberMethod();
            // Generated method taking a host name, a dispatch object and a process id. It assigns
            // only the fields whose case strings were filled above, and an unknown name does
            // nothing.
            initializeHostApplicationsMethod.Name = "InitializeHostApplications";
            initializeHostApplicationsMethod.Attributes = MemberAttributes.Public | MemberAttributes.Final;
            initializeHostApplicationsMethod.ReturnType = new CodeTypeReference(typeof(void));

            var hostNameParameter = new CodeParameterDeclarationExpression(typeof(string), "hostName");
            var dispatchParameter = new CodeParameterDeclarationExpression(typeof(object), "dispatch");
            var pidParameter = new CodeParameterDeclarationExpression(typeof(uint), "pid");

            initializeHostApplicationsMethod.Parameters.Add(hostNameParameter);
            initializeHostApplicationsMethod.Parameters.Add(dispatchParameter);
            initializeHostApplicationsMethod.Parameters.Add(pidParameter);

            // Each case string is either empty or a complete case ending in break, so joining them
            // gives a valid switch, even one with only the default.
            var switchStatement = new CodeSnippetStatement("switch (hostName) { " + switchCaseEntryCRM + switchCaseEntrySQLShell + switchCaseEntryHostApp + " default: break; }");
            initializeHostApplicationsMethod.Statements.Add(switchStatement);

            programType.Members.Add(initializeHostApplicationsMethod);
            Logger.WriteLine(string.Format("Added method \"{0}\" to type \"{1}\"", initializeHostApplicationsMethod.Name, programType.Name));

            // Invoke
            var invokeNakedMethod = new CodeMemberMethod();
            // The generated Invoke(string) looks up a static method of the compiled class by name,
            // public or not, and calls it with no arguments; a name that matches no method makes
            // the call throw.
            invokeNakedMethod.Name = "Invoke";
            invokeNakedMethod.Attributes = MemberAttributes.Public | MemberAttributes.Final;
            invokeNakedMethod.ReturnType = new CodeTypeReference(typeof(void));

            var parameterNakedInvokeExpression = new CodeParameterDeclarationExpression(typeof(string), "mi");
            invokeNakedMethod.Parameters.Add(parameterNakedInvokeExpression);
            var codeNakedInvokeExpression = new CodeSnippetExpression("this.GetType().GetMethod(mi, System.Reflection.BindingFlags.Static | System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Public).Invoke(this, null)");
            invokeNakedMethod.Statements.Add(codeNakedInvokeExpression);
            programType.Members.Add(invokeNakedMethod);
            Logger.WriteLine(string.Format("Added method \"{0}\" to type \"{1}\"", invokeNakedMethod.Name, programType.Name));

            // Invoke a delegate
            var invokeDelegateMethod = new CodeMemberMethod();
            // Overload that just runs a caller-supplied InvokeDelegate on this object.
            invokeDelegateMethod.Name = "Invoke";
            invokeDelegateMethod.Attributes = MemberAttributes.Public | MemberAttributes.Final;
            invokeDelegateMethod.ReturnType = new CodeTypeReference(typeof(void));

            var parameterDelegateInvokeExpression = new CodeParameterDeclarationExpression(typeof(InvokeDelegate), "invokeDelegate");
            invokeDelegateMethod.Parameters.Add(parameterDelegateInvokeExpression);
            var codeDelegateInvokeExpression = new CodeSnippetExpression("invokeDelegate()");
            invokeDelegateMethod.Statements.Add(codeDelegateInvokeExpression);
            programType.Members.Add(invokeDelegateMethod);
            Logger.WriteLine(string.Format("Added method \"{0}\" to type \"{1}\"", invokeDelegateMethod.Name, programType.Name));

            if (!mainMethodFound) // Script is executed via its engine object
            {
                // Main method
                var mainMethod = new CodeEntryPointMethod();
                // The whole preprocessed script becomes the body of a generated public static
                // entry point, so the script has to consist of statements only.
                mainMethod.Name = Constants.PARSER.ENTRYPOINTMETHODNAME;
                mainMethod.Attributes = MemberAttributes.Public | MemberAttributes.Static;
                mainMethod.ReturnType = new CodeTypeReference(typeof(void));

                // Script main code
                var mainCodeSnippet = new CodeSnippetStatement(unprocessedCode);
                mainMethod.Statements.Add(mainCodeSnippet);

                programType.Members.Add(mainMethod);
                Logger.WriteLine(string.Format("Added method \"{0}\" to type \"{1}\"", mainMethod.Name, programType.Name));
            }
            else // Another main was found, a script will be injected
            {
                // Placeholder with an empty body that Parse later replaces with the script text.
                // Its name, its static void signature and its empty body must match the pattern
                // used there.
                var dummyMethod = new CodeMemberMethod();
                dummyMethod.Name = Constants.PARSER.DUMMYMETHODNAME;
                dummyMethod.ReturnType = new CodeTypeReference(typeof(void));
                dummyMethod.Attributes = MemberAttributes.Public | MemberAttributes.Static;
                programType.Members.Add(dummyMethod);
            }

            // Lease request
            var leaseMethod = new CodeMemberMethod();
            // Returning null from InitializeLifetimeService gives the remoted object an infinite
            // lease, so it is not disconnected after the default lease time.
            leaseMethod.Name = "InitializeLifetimeService";
            leaseMethod.Attributes = MemberAttributes.Public | MemberAttributes.Override;
            leaseMethod.ReturnType = new CodeTypeReference(typeof(object));

            var leaseCode = new CodeSnippetExpression("return null");
            leaseMethod.Statements.Add(leaseCode);
            programType.Members.Add(leaseMethod);

            Logger.WriteLine(string.Format("Added method \"{0}\" to type \"{1}\"", leaseMethod.Name, programType.Name));

            // Added first, so a property or method whose parent name maps to the program class's
            // name is placed on that class instead of a new one.
            returnList.Add(programType);

            // Write properties in classes which map PCommand objects, e.g. cRM, cRM.Layout
            foreach (PropertyDefinition currentProp in SOC.Properties)
            {
                // The helper turns the parent name into a type name, but the generated getter,
                // setter and function calls still pass the original parent name.
                string tempTypeName = HelperMethods.GetCorrectTypeName(currentProp.ParentObjectName);

                // Either returns the existing type or creates a new type
                CodeTypeDeclaration parentType = returnList.Find(t => t.Name == tempTypeName);
                // A new class joins the list only after its member is attached; later definitions
                // with the same parent then find it there.
                bool newTypeCreated = false;
                if (parentType == null)
                {
                    newTypeCreated = true;
                    parentType = CreateTypeWithGenericFields(tempTypeName, leaseMethod);
                }

                if (currentProp.IsConst)
                {
                    // TypeName.field _constPropertyName
                    var propType = currentProp.Value.GetType();

                    // Constants are written in: a private static field set from the value and
                    // exposed through a get-only static property. The value has to be one that
                    // CodePrimitiveExpression can emit, such as a number, string or bool.
                    var propField = new CodeMemberField();
                    // The prefix keeps the field's name apart from the property's name in the same
                    // class.
                    propField.Name = Constants.PARSER.CONSTPROPERTYFIELDPREFIX + currentProp.Name;
                    propField.Attributes = MemberAttributes.Private | MemberAttributes.Static;
                    propField.Type = new CodeTypeReference(propType);
                    propField.InitExpression = new CodePrimitiveExpression(currentProp.Value);
                    parentType.Members.Add(propField);

                    Logger.WriteLine(string.Format("Added field \"{0}\" to type \"{1}\"", propField.Name, parentType.Name));

                    // TypeName.codeMemberProperty propertyName { get { return _constPropertyName; } }
                    var propCode = new CodeMemberProperty()
                    {
                        Name = currentProp.Name,
                        Attributes = MemberAttributes.Public | MemberAttributes.Static,
                    };
                    propCode.GetStatements.Add(new CodeMethodReturnStatement(new CodeFieldReferenceExpression(null, propField.Name)));
                    propCode.HasSet = false;
                    propCode.Type = new CodeTypeReference(propType);
                    parentType.Members.Add(propCode);

                    Logger.WriteLine(string.Format("Added property \"{0}\" to type \"{1}\"", propCode.Name, parentType.Name));
                }
                else
                {
                    // TypeName.propertyName { get { return usergenericgetter("TypeName", "propertyName"); } }
                    // TypeName.propertyName { set { usergenericsetter("TypeName", "propertyName", value); } }

                    var propCode = new CodeMemberProperty();
                    // Non-constant properties are typed dynamic and forward to the class's generic
                    // getter field. For example, parent cRM and name Title produce a getter that
                    // returns that field called with "cRM" and "Title".
                    propCode.Name = currentProp.Name;
                    propCode.Attributes = MemberAttributes.Public | MemberAttributes.Static;

                    // Getter
                    propCode.GetStatements.Add(new CodeSnippetStatement("return " + Constants.PARSER.GENERICGETTERNAME
                        + "(\"" + currentProp.ParentObjectName + "\", \"" + currentProp.Name + "\");"));

                    // Setter
                    if (currentProp.CreateSetter)
                    {
                        // The setter forwards the assigned value the same way; without
                        // CreateSetter the property is get-only.
                        propCode.SetStatements.Add(new CodeSnippetStatement(Constants.PARSER.GENERICSETTERNAME
                            + "(\"" + currentProp.ParentObjectName + "\", \"" + currentProp.Name + "\", value);"));
                    }
                    else
                    {
                        propCode.HasSet = false;
                    }

                    // dynamic
                    propCode.Type = new CodeTypeReference("dynamic");
                    parentType.Members.Add(propCode);

                    Logger.WriteLine(string.Format("Added property \"{0}\" to type \"{1}\"", propCode.Name, parentType.Name));
                }

                // Add type to returnList if it has just been created
                if (newTypeCreated)
                {
                    returnList.Add(parentType);
                }
            }

            // Write methods in classes which map PCommand objects, e.g. cRM, cRM.Layout
            foreach (MethodDefinition currentMethod in SOC.Methods)
            {
                // Same find-or-create as for properties, so a parent object's properties and
                // methods end up in one class.
                string tempTypeName = HelperMethods.GetCorrectTypeName(currentMethod.ParentObjectName);

                // Either returns the existing type or creates a new type
                CodeTypeDeclaration parentType = returnList.Find(t => t.Name == tempTypeName);
                bool newTypeCreated = false;
                if (parentType == null)
                {
                    newTypeCreated = true;
                    parentType = CreateTypeWithGenericFields(tempTypeName, leaseMethod);
                }

                // TypeName.methodName(params object[] parameter) { return usergenericfunction("TypeName", "methodName", parameter); }
                var methodCode = new CodeMemberMethod();
                // Every method is public static, returns dynamic and takes params object[]. It
                // passes the argument array unchanged, with the parent and method names, to the
                // generic function field.
                methodCode.Name = currentMethod.Name;
                methodCode.Attributes = MemberAttributes.Public | MemberAttributes.Static;
                methodCode.ReturnType = new CodeTypeReference("dynamic");
                methodCode.Parameters.Add(new CodeParameterDeclarationExpression("params object[]", "parameter"));
                methodCode.Statements.Add(new CodeSnippetStatement("return " + Constants.PARSER.GENERICFUNCTIONNAME + "(\"" + currentMethod.ParentObjectName + "\", \"" + currentMethod.Name + "\", parameter);"));
                parentType.Members.Add(methodCode);
                Logger.WriteLine(string.Format("Added method \"{0}\" to type \"{1}\"", methodCode.Name, parentType.Name));

                // Add type to returnList if it has just been created
                if (newTypeCreated)
                {
                    returnList.Add(parentType);
                }
            }

            return returnList;
        }

        /// <summary>
        /// Creates the class for one parent object, with private static handler fields that its
        /// generated members call through and an InitializeFields method that fills them. It
        /// receives the program class's lease method.
        /// </summary>
        private CodeTypeDeclaration CreateTypeWithGenericFields(string typeName, CodeMemberMethod leaseMethod)
        {
            var type = new CodeTypeDeclaration(typeName);
            type.IsClass = true;
            type.Attributes = MemberAttributes.Public | MemberAttributes.Static;
            type.BaseTypes.Add(typeof(MarshalByRefObject));
            type.BaseTypes.Add(typeof(ICSharpDomainFieldInitializerProxy));

            // The same lease method declaration is shared by the program class and every generated
            // class, so a change to it shows up in all of them.
            Logger.WriteLine(string.Format("Created type \"{0}\"", type.Name));

            // Lease request
            type.Members.Add(leaseMethod);
            Logger.WriteLine(string.Format("Added method \"{0}\" to type \"{1}\"", leaseMethod.Name, type.Name));

            // Initialize fields
            var initializeFieldsMethod = new CodeMemberMethod();
            initializeFieldsMethod.Name = "InitializeFields";
            initializeFieldsMethod.Attributes = MemberAttributes.Public | MemberAttributes.Final;
            initializeFieldsMethod.ReturnType = new CodeTypeReference(typeof(void));

            var fieldValuesParameter = new CodeParameterDeclarationExpression(typeof(List<KeyValuePair<string, object>>), "fieldValues");
            initializeFieldsMethod.Parameters.Add(fieldValuesParameter);

            // The generated loop looks up each key as a static non-public field of this class and
            // sets it, skipping keys that match no field. This reaches the three handler fields
            // and also the constant-property fields.
            var initializeFieldsCode = new CodeSnippetExpression("foreach (System.Collections.Generic.KeyValuePair<string, object> fieldValue in fieldValues) { System.Reflection.FieldInfo info = this.GetType().GetField(fieldValue.Key, System.Reflection.BindingFlags.Static | System.Reflection.BindingFlags.NonPublic); if (info != null) { info.SetValue(null /* field is static */, fieldValue.Value); } }");
            initializeFieldsMethod.Statements.Add(initializeFieldsCode);

            // Recorded so that, after Parse, the names of all classes with an InitializeFields
            // method are available.
            TypesWithInitializer.Add(type.Name);

            type.Members.Add(initializeFieldsMethod);
            Logger.WriteLine(string.Format("Added method \"{0}\" to type \"{1}\"", initializeFieldsMethod.Name, type.Name));

            // VarHandlerGet field for the generic getter
            var genericGetField = new CodeMemberField()
            {
                Name = Constants.PARSER.GENERICGETTERNAME,
                Attributes = MemberAttributes.Private | MemberAttributes.Static,
                Type = new CodeTypeReference(typeof(VarHandlerGet))
            };
            // The handler fields are private static and stay null until InitializeFields sets
            // them, so a generated member called before that dereferences a null delegate.
            type.Members.Add(genericGetField);
            Logger.WriteLine(string.Format("Added field \"{0}\" to type \"{1}\"", genericGetField.Name, type.Name));

            // VarHandlerSet field for the generic setter
            var genericSetField = new CodeMemberField()
            {
                Name = Constants.PARSER.GENERICSETTERNAME,
                Attributes = MemberAttributes.Private | MemberAttributes.Static,
                Type = new CodeTypeReference(typeof(VarHandlerSet))
            };
            type.Members.Add(genericSetField);
            Logger.WriteLine(string.Format("Added field \"{0}\" to type \"{1}\"", genericSetField.Name, type.Name));

            // FunctionHandler field for the generic function
            var genericFuncField = new CodeMemberField()
            {
                Name = Constants.PARSER.GENERICFUNCTIONNAME,
                Attributes = MemberAttributes.Private | MemberAttributes.Static,
                Type = new CodeTypeReference(typeof(FunctionHandler))
            };
            type.Members.Add(genericFuncField);
            Logger.WriteLine(string.Format("Added field \"{0}\" to type \"{1}\"", genericFuncField.Name, type.Name));

            return type;
        }

        /// <summary>
        /// Adds the copyright comment.
        /// </summary>
        /// <param name="commentNamespace">The comment namespace.</param>
        /// <returns>The enlarged <see cref="CodeNamespace"/>.</returns>
        private CodeNamespace AddCopyrightComment(CodeNamespace commentNamespace)
        {
            var copyrightComment = new CodeCommentStatement(Constants.PARSER.COPYRIGHTTEXT + Environment.NewLine);
            commentNamespace.Comments.Add(copyrightComment);

            return commentNamespace;
        }

        /// <summary>
        /// Calculates the line offset that occurs on compilation of user code via the generated CodeDom code. This offset is then used to modify IL offsets in stack traces thrown by user code that has been compiled with debug information.
        /// </summary>
        /// <param name="unprocessedCode">The unprocessed code (where the first line matters).</param>
        /// <param name="finishedCode">The finished code.</param>
        private void CalculateLineOffset(string unprocessedCode, string finishedCode)
        {
            string firstLine = string.Empty;

            // If more than line, only get the first one
            if (unprocessedCode.Contains(Environment.NewLine))
            {
                // Only the first line of the preprocessed script, trimmed, is used as the marker
                // to search for.
                firstLine = unprocessedCode.Substring(0, unprocessedCode.IndexOf(Environment.NewLine));
            }
            else
            {
                firstLine = unprocessedCode;
            }
            firstLine = firstLine.Trim();

            using (StringReader textReader = new StringReader(finishedCode))
            {
                string line = string.Empty;
                // Counts generated lines until one equals the marker after trimming; if it is the
                // 15th line, 14 is added. An earlier generated line equal to the marker stops the
                // count there, and with no match every line is counted.
                while ((line = textReader.ReadLine()) != null)
                {
                    line = line.Trim();
                    if (line == firstLine)
                    {
                        return;
                    }
                    else
                    {
                        ErrorLineOffset++;
                    }
                }
            }
        }

        /// <summary>
        /// Adds to the instance's _predefinedUsings rather than to a per-call set, so once added
        /// the namespace stays for every later Parse.
        /// </summary>
        private void AddcRMUsings()
        {
            // Any of the three host object names triggers the extra namespace.
            if (SOC.HostObjects.Find(h => (h.Name == Constants.PARSER.CRMFIELDNAME || h.Name == Constants.PARSER.HOSTAPPFIELDNAME || h.Name == Constants.PARSER.SQLSHELLFIELDNAME)) != null)
            {
                _predefinedUsings.Add("evrilix.cRM.COM");
            }
        }

        /// <summary>
        /// Checks if the token is commented out. The token has to be unique in this line.
        /// </summary>
        /// <param name="line">The line to check.</param>
        /// <param name="token">The token.</param>
        /// <returns>True if commented out, false if not.</returns>
        private bool IsCommentedOut(string line, string token)
        {
            // Callers pass a token that their matching test requires on the line; a token not on
            // the line throws.
            if (!line.Contains(token))
            {
                throw new ArgumentException("Token not found in line");
            }

            // Only the first occurrence of each marker and of the token is compared, and markers
            // inside string literals count the same. Example: in x(); // new cRMApplication the //
            // comes first, so the result is true.
            bool hasSingleLine = line.IndexOf("//") >= 0 && line.IndexOf("//") < line.IndexOf(token);
            bool hasMultiLine = line.IndexOf("/*") >= 0 && line.IndexOf("/*") < line.IndexOf(token);
            bool hasMultiLineClosingCommentSignBehindTokenAsWell = line.IndexOf("*/") == -1 || line.IndexOf(token) < line.IndexOf("*/");

            return hasSingleLine || hasMultiLine && hasMultiLineClosingCommentSignBehindTokenAsWell;
        }
    }
}
