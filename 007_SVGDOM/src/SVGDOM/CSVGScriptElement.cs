namespace SVGDOM {
    using System;
    using System.IO;
    using System.Drawing.Drawing2D;
    using System.Runtime.InteropServices;
    using System.Reflection;
    using System.Security;
    using System.Security.Policy;
    using System.Security.Permissions;
    using System.Windows.Forms;
    using System.Xml;
    using System.CodeDom.Compiler;
    using Microsoft.CSharp;

    using SVGDOM;
    using DOM;

    [ComVisible(false)]
    internal class CSVGScriptElement : CSVGElement, ISvgScriptElement, ISvgURIReference, ISvgExternalResourcesRequired {
        internal static bool ProtectedFromEvilCode = true;

        private IApplication _ApplicationObject;
        private CompilerParameters _compileParmeters = null;
        private SVGDOM.ISvgAnimatedString _href;
        private String _type;
        internal CodeType codeType;
        private CompilerResults results;
        internal String ScriptSource;

        internal CSVGScriptElement(String prefix, String localName, String namespaceURI, XmlDocument doc)
            : base(prefix, localName, namespaceURI, doc) {
            ScriptSource = "";
            codeType = CodeType.JScript;
            this._href = new CSVGAnimatedString();
        }

        internal CompilerResults CompileScript(String Source, String Reference, CodeDomProvider Provider) {
            ICodeCompiler compiler = Provider.CreateCompiler();
            CompilerParameters parms;
            if (_compileParmeters != null) {
                parms = _compileParmeters;
            } else {
                parms = new CompilerParameters();
            }
            CompilerResults results;
            if (_compileParmeters == null) {
                SVGVIEW.SVGViewControl document = ((CSVGDocument)(this.OwnerDocument)).window as SVGVIEW.SVGViewControl;

                parms.GenerateExecutable = false;
                if (document.IsInternetExplorer) {
                    parms.GenerateInMemory = false;
                } else {
                    parms.GenerateInMemory = true;
                }
                parms.IncludeDebugInformation = false;

                if (document.IsInternetExplorer) {
                    Module resourceModule = Assembly.GetExecutingAssembly().GetModule("SVGViewPlus.dll");
                    String fileName = Application.StartupPath + "\\SVGViewPlus.dll";
                    System.IO.File.Copy(resourceModule.FullyQualifiedName, fileName, true);
                    parms.ReferencedAssemblies.Add(fileName);
                    Reference = "";
                }

                String wrk = Source;
                String[] SourceTokens = wrk.Split(';');

                //Add reference to the compiler for each using/import found
                String SearchingFor;
                if (codeType == CodeType.JScript) {
                    SearchingFor = "import";
                } else {
                    SearchingFor = "using";
                }
                foreach (String s in SourceTokens) {
                    String sTok = s.TrimStart();
                    if (sTok.StartsWith(SearchingFor + " ") && sTok.IndexOf("System.IO") == -1) {
                        //fix common errors in name
                        sTok = (sTok.Replace(".*", "").Replace(";", "")).Replace(" ", "").Replace(SearchingFor, "");
                        sTok = GetDLLfromName(parms, sTok);
                        if (sTok.Length > 0 && sTok.IndexOf("SVGDOM") < 0 && !parms.ReferencedAssemblies.Contains(sTok)) {
                            parms.ReferencedAssemblies.Add(sTok);
                        }
                    }
                }

                if (Reference != null && Reference.Length != 0 && !parms.ReferencedAssemblies.Contains(Reference)) {
                    parms.ReferencedAssemblies.Add(Reference);
                }
            }

            {
                results = compiler.CompileAssemblyFromSource(parms, Source);
                parms = null;
                return results;
            }
        }

        public override void Dispose() {
            if (_ApplicationObject != null) {
                if (_ApplicationObject is IDisposable) {
                    ((IDisposable)_ApplicationObject).Dispose();
                }
                _ApplicationObject = null;
            }
        }

        bool DOM.IXmlElement.IsEmpty {
            get {
                return IsEmpty;
            }
            set {
                IsEmpty = value;
            }
        }

        public Object FindInterface(Assembly DLL, String InterfaceName) {
            foreach (Type T in DLL.GetTypes()) {
                if (T.GetInterface(InterfaceName, true) != null) {
                    return DLL.CreateInstance(T.FullName);
                }
            }
            return null;
        }

        private String GetDLLfromName(CompilerParameters parms, String dllName) {
            // System	Carga el espacio de nombres del sistema. 
            // System.Collections	Carga el espacio de nombres de recopilaciones. 
            // System.Collections.Specialized	Carga el espacio de nombres System.Collections.Specialized. 
            // System.Configuration	Carga el espacio de nombres System.Configuration. 
            // System.Configuration.Assemblies	Carga el espacio de nombres System.Configuration.Assemblies. 
            // System.Data	Carga el espacio de nombres System.Data. 
            // System.Data.Common	Carga el espacio de nombres System.Data.Common. 
            // System.Data.OleDb	Carga el espacio de nombres System.Data.OleDb. 
            // System.Data.SqlTypes	Carga el espacio de nombres System.Data.SqlTypes. 
            // System.Diagnostics	Carga el espacio de nombres System.Diagnostics. 
            // System.Diagnostics.SymbolStore	Carga el espacio de nombres System.Diagnostics.SymbolStore. 
            // System.Drawing	Carga el espacio de nombres del dibujo. 
            // System.Drawing.Design	Carga el espacio de nombres de dibujo System.Drawing.Design. 
            // System.Drawing.Drawing2D	Carga el espacio de nombres de dibujo System.Drawing.Drawing2D. 
            // System.Drawing.Imaging	Carga el espacio de nombres System.Drawing.Imaging. 
            // System.Drawing.Printing	Carga el espacio de nombres de impresión System.Drawing.Printing. 
            // System.Drawing.Text	Carga el espacio de nombres System.Drawing.Text. 
            // System.Globalization	Carga el espacio de nombres Globalization. 
            // System.IO	Carga el espacio de nombres de entrada y salida. 
            // System.IO.IsolatedStorage	Carga el espacio de nombres System.IO.IsolatedStorage. 
            // System.Net	Carga el espacio de nombres System.Net. 
            // System.Net.Sockets	Carga el espacio de nombres System.Net.Sockets. 
            // System.Reflection	Carga el espacio de nombres System.Reflection. 
            // System.Reflection.Cache	Carga el espacio de nombres System.Reflection.Cache. 
            // System.Reflection.Emit	Carga el espacio de nombres System.Reflection.Emit. 
            // System.Resources	Carga el espacio de nombres System.Resources. 
            // System.Runtime.CompilerServices	Carga el espacio de nombres System.Runtime.CompilerServices. 
            // System.Runtime.InteropServices	Carga el espacio de nombres System.Runtime.InteropServices. 
            // System.Runtime.InteropServices.Expando	Carga el espacio de nombres System.Runtime.InteropServices.Expando. 
            // System.Runtime.InteropServices.TCEAdapterGen	Carga el espacio de nombres System.Runtime.InteropServices.TCEAdapterGen. 
            // System.Runtime.Remoting	Carga el espacio de nombres System.Runtime.Remoting. 
            // System.Runtime.Remoting.Activation	Carga el espacio de nombres System.Runtime.Remoting.Activation. 
            // System.Runtime.Remoting.Channels	Carga el espacio de nombres System.Runtime.Remoting.Channels. 
            // System.Runtime.Remoting.Contexts	Carga el espacio de nombres System.Runtime.Remoting.Contexts. 
            // System.Runtime.Remoting.Lifetime	Carga el espacio de nombres System.Runtime.Remoting.Lifetime. 
            // System.Runtime.Remoting.Messaging	Carga el espacio de nombres System.Runtime.Remoting.Messaging. 
            // System.Runtime.Remoting.Metadata	Carga el espacio de nombres System.Runtime.Remoting.Metadata. 
            // System.Runtime.Remoting.Metadata.W3cXsd2001	Carga el espacio de nombres System.Runtime.Remoting.Metadata.W3cXsd2001. 
            // System.Runtime.Remoting.Proxies	Carga el espacio de nombres System.Runtime.Remoting.Proxies. 
            // System.Runtime.Remoting.Services	Carga el espacio de nombres System.Runtime.Remoting.Services. 
            // System.Runtime.Serialization	Carga el espacio de nombres System.Runtime.Serialization. 
            // System.Runtime.Serialization.Formatters	Carga el espacio de nombres System.Runtime.Serialization.Formatters. 
            // System.Runtime.Serialization.Formatters.Binary	Carga el espacio de nombres System.Runtime.Serialization.Formatters.Binary. 
            // System.Security	Carga el espacio de nombres System.Security. 
            // System.Security.Cryptography	Carga el espacio de nombres System.Security.Cryptography. 
            // System.Security.Cryptography.X509Certificates	Carga el espacio de nombres System.Security.Cryptography.X509Certificates. 
            // System.Security.Permissions	Carga el espacio de nombres System.Security.Permissions. 
            // System.Security.Policy	Carga el espacio de nombres System.Security.Policy. 
            // System.Security.Principal	Carga el espacio de nombres System.Security.Principal. 
            // System.Security.Util	Carga el espacio de nombres System.Security.Util. 
            // System.Text	Carga el espacio de nombres de texto. 
            // System.Threading	Carga el espacio de nombres System.Threading. 
            // System.Web	Carga el espacio de nombres System.Web. 
            // System.Web.Cache	Carga el espacio de nombres System.Web.Cache. 
            // System.Web.Caching	Carga el espacio de nombres System.Web.Caching. 
            // System.Web.Configuration	Carga el espacio de nombres System.Web.Configuration. 
            // System.Web.Hosting	Carga el espacio de nombres System.Web.Hosting. 
            // System.Web.Management	Carga el espacio de nombres System.Web.Management. 
            // System.Web.Mobile	Carga el espacio de nombres System.Web.Mobile. 
            // System.Web.Security	Carga el espacio de nombres System.Web.Security. 
            // System.Web.Services	Carga el espacio de nombres System.Web.Services. 
            // System.Web.SessionState	Carga el espacio de nombres System.Web.SessionState. 
            // System.Web.UI	Carga el espacio de nombres System.Web.UI. 
            // System.Web.UI.Design	Carga el espacio de nombres System.Web.UI.Design. 
            // System.Web.UI.HtmlControls	Carga el espacio de nombres System.Web.UI.HtmlControls. 
            // System.Web.UI.MobileControls	Carga el espacio de nombres System.Web.UI.MobileControls. 
            // System.Web.UI.WebControls	Carga el espacio de nombres System.Web.UI.WebControls. 
            // System.Windows.Forms	Carga el espacio de nombres de formularios Windows Forms. 
            // System.Windows	Carga el espacio de nombres Microsoft.Win32. 
            // System.Windows.Forms.Design	Carga el espacio de nombres System.Windows.Forms.Design. 
            // System.Windows.Forms.PropertyGridInternal	Carga el espacio de nombres System.Windows.Forms.PropertyGridInternal. 
            switch (dllName) {
            case "System.Diagnostics":
            case "System.Collections":
            case "System.IO":
            case "System.Configuration.Assemblies":
            case "System.Diagnostics.SymbolStore":
            case "System.Globalization":
            case "System.IO.IsolatedStorage":
            case "System.Reflection":
            case "System.Reflection.Cache":
            case "System.Reflection.Emit":
            case "System.Resources":
            case "System.Runtime.CompilerServices":
            case "System.Runtime.InteropServices":
            case "System.Runtime.InteropServices.Expando":
            case "System.Runtime.InteropServices.TCEAdapterGen":
            case "System.Runtime.Remoting":
            case "System.Runtime.Remoting.Activation":
            case "System.Runtime.Remoting.Channels":
            case "System.Runtime.Remoting.Contexts":
            case "System.Runtime.Remoting.Lifetime":
            case "System.Runtime.Remoting.Messaging":
            case "System.Runtime.Remoting.Metadata":
            case "System.Runtime.Remoting.Metadata.W3cXsd2001":
            case "System.Runtime.Remoting.Proxies":
            case "System.Runtime.Remoting.Services":
            case "System.Runtime.Serialization":
            case "System.Runtime.Serialization.Formatters":
            case "System.Runtime.Serialization.Formatters.Binary":
            case "System.Security":
            case "System.Security.Cryptography":
            case "System.Security.Cryptography.X509Certificates":
            case "System.Security.Permissions":
            case "System.Security.Policy":
            case "System.Security.Principal":
            case "System.Security.Util":
            case "System.Text":
            case "System.Threading":
            case "Microsoft.Win32":
                dllName = "mscorlib.dll";
                break;

            case "System.Windows":
            case "System.Windows.Forms":
            case "System.Windows.Forms.Design":
            case "System.Windows.Forms.PropertyGridInternal":
                dllName = "System.Windows.Forms.dll";
                break;

            default:
                dllName += ".dll";
                break;
            }
            if (parms.ReferencedAssemblies.Contains(dllName)) {
                return "";
            } else {
                return dllName;
            }
        }

        internal override SVGResult LoadSVGElementFromXMLNode(String attrName, String attrValue) {
            try {
                switch (attrName) {
                case "href":
                case "xlink:href":
                    this._href.baseVal = attrValue;
                    break;

                case "type":
                    _type = attrValue;
                    if (_type.IndexOf("csharp") != -1) {
                        codeType = CodeType.CSharp;
                    }
                    break;

                default:
                    return base.LoadSVGElementFromXMLNode(attrName, attrValue);
                }
            } catch (Exception e) {
                this.LastException = e;
                return SVGResult.Exception;
            }

            return SVGResult.OK;
        }

        private void PrepareScript(String data) {
            if (((CSVGDocument)(this.OwnerDocument)).SecurityLevel == 0) {
                ProtectFromEvilCode();
                String svgLibPath = typeof(CSVGScriptElement).Assembly.Location;
                ScriptSource = ScriptSource + data;

                if (ScriptSource.Length > 2000) {
                    ScriptSource = ScriptSource.Replace(" { ", " {\n ");
                }

                ScriptSource = ScriptSource.Trim(); ;
                if (codeType != CodeType.JScript) {
                    results = CompileScript(ScriptSource, svgLibPath, new CSharpCodeProvider());
                    if (results.Errors.Count > 0) {
                        ScriptSource = "";
                        foreach (CompilerError e in results.Errors) {
                            if (e.IsWarning) {
                                ScriptSource = ScriptSource + "Warning: ";
                            } else {
                                ScriptSource = ScriptSource + "Error: ";
                            }
                            ScriptSource = ScriptSource + e.ErrorNumber + e.ErrorText + " Line - " + e.Line.ToString() + "\n";
                        }
                        MessageBox.Show(ScriptSource, "Compile Error");
                        return;
                    }
                    _ApplicationObject = FindInterface(results.CompiledAssembly, "IApplication") as IApplication;
                    if (_ApplicationObject != null) {
                        _ApplicationObject.Initialize(this.OwnerDocument as SVGDOM.ISvgDocument);
                    }
                }
            }
        }

        internal static void ProtectFromEvilCode() {
            //stop to prevent assembly to be an evil code
            if (!ProtectedFromEvilCode) {
                ProtectedFromEvilCode = true;
                PolicyLevel MyPolicyLevel = PolicyLevel.CreateAppDomainLevel();
                PermissionSet Permission = new PermissionSet(PermissionState.None);

                SecurityPermissionFlag flags = 0;
                flags = flags | SecurityPermissionFlag.Execution // run managed code
                    | SecurityPermissionFlag.ControlThread; // control threads


                Permission.AddPermission(new SecurityPermission(flags));
                Permission.AddPermission(new UIPermission(PermissionState.Unrestricted));
                Permission.Demand(); //check if code has access, throw if not
                MyPolicyLevel.RootCodeGroup.PolicyStatement = new PolicyStatement(Permission);
                AppDomain.CurrentDomain.SetAppDomainPolicy(MyPolicyLevel);
            }
        }

        internal override void Reset() {
            base.Reset();
        }

        internal void ResetScript() {
            ProtectFromEvilCode();

            base.Reset();
            this._compileParmeters = ((CSVGDocument)this.OwnerDocument).compileParmeters;
            this._href.animVal = this._href.baseVal;

            foreach (XmlNode n in this.ChildNodes) {
                if (n is XmlCDataSection) {
                    this.PrepareScript(((XmlCDataSection)n).Data);
                    break;
                } else if (n is XmlText) {
                    this.PrepareScript(((XmlText)n).InnerText);
                }
            }
            String data = this._href.animVal;
            if (this._href.animVal.Length > 0) {
                String Script = "";
                bool bIsWeb = false;

                if (!System.IO.File.Exists(this._href.animVal)) {
                    if (this._href.animVal.IndexOf("http") == 0) {
                        bIsWeb = true;
                    } else {
                        string BaseURIPath = MiscWeb.BasePathFromString(((CSVGDocument)OwnerDocument).referrer);
                        this._href.animVal = BaseURIPath + this._href.animVal;
                        bIsWeb = !System.IO.File.Exists(this._href.animVal);
                    }
                } else {
                    FileInfo info = new FileInfo(this._href.animVal);
                    this._href.animVal = info.FullName;
                }

                if (bIsWeb) {
                    this._href.animVal = MiscWeb.CacheURL(this._href.animVal,
                        ((CSVGDocument)this.OwnerDocument).proxyUrl,
                        ((CSVGDocument)this.OwnerDocument).proxyUserName,
                        ((CSVGDocument)this.OwnerDocument).proxyPassword);
                }

                data = this._href.animVal;
                if (data.Length > 0) {
                    if (data.ToUpper().EndsWith(".DLL")) {
                        //precompiled script
                        Assembly CodeDLL = Assembly.LoadFile(data);
                        if (CodeDLL != null) {
                            this._ApplicationObject = this.FindInterface(CodeDLL, "IApplication") as IApplication;
                            if (_ApplicationObject != null) {
                                _ApplicationObject.Initialize(this.OwnerDocument as SVGDOM.ISvgDocument);
                                return;
                            }
                        } else {
                            throw new FileNotFoundException();
                        }
                    } else {
                        if (_type == null) {
                            if (data.ToUpper().EndsWith(".CS")) {
                                codeType = CodeType.CSharp;
                            } else if (data.ToUpper().EndsWith(".JS")) {
                                codeType = CodeType.JScript;
                            }
                        }

                        String line;
                        using (StreamReader sr = System.IO.File.OpenText(data)) {
                            while ((line = sr.ReadLine()) != null) {
                                Script = Script + "\n";
                                Script += line;
                            }
                        }
                        this.PrepareScript(Script);
                    }
                }
            }
        }

        public ISvgAnimatedBoolean externalResourcesRequired {
            get {
                return null;
            }
        }

        public ISvgAnimatedString href {
            get {
                return _href;
            }
        }

        public String type {
            get {
                return _type;
            }
            set {
                _type = value;
            }
        }
    }
}
