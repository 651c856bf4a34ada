// Stand-in for Microsoft.JScript.JScriptCodeProvider: there is no JScript compiler here,
// so it compiles nothing and reports that as a compiler error; the caller's error path runs.
using System;
using System.CodeDom;
using System.CodeDom.Compiler;

namespace Microsoft.JScript
{
    /// <summary>
    /// Hands out a null generator and a compiler whose every compile call returns one error with
    /// native return value 1, so callers always see a failed compile.
    /// </summary>
    public class JScriptCodeProvider : CodeDomProvider
    {
        [Obsolete]
        public override ICodeGenerator CreateGenerator() { return null; }

        [Obsolete]
        public override ICodeCompiler CreateCompiler() { return new NoCompiler(); }

        class NoCompiler : ICodeCompiler
        {
            CompilerResults Fail(CompilerParameters options)
            {
                CompilerResults results = new CompilerResults(options != null ? options.TempFiles : null);
                results.Errors.Add(new CompilerError("", 0, 0, "JS0000", "No JScript compiler is available on this system."));
                results.NativeCompilerReturnValue = 1;
                return results;
            }
            public CompilerResults CompileAssemblyFromDom(CompilerParameters options, CodeCompileUnit compilationUnit) { return Fail(options); }
            public CompilerResults CompileAssemblyFromDomBatch(CompilerParameters options, CodeCompileUnit[] compilationUnits) { return Fail(options); }
            public CompilerResults CompileAssemblyFromFile(CompilerParameters options, string fileName) { return Fail(options); }
            public CompilerResults CompileAssemblyFromFileBatch(CompilerParameters options, string[] fileNames) { return Fail(options); }
            public CompilerResults CompileAssemblyFromSource(CompilerParameters options, string source) { return Fail(options); }
            public CompilerResults CompileAssemblyFromSourceBatch(CompilerParameters options, string[] sources) { return Fail(options); }
        }
    }
}
