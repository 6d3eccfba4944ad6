/*
 * Exposes a COM object to web page script that loads a page from a compiled help file, runs its
 * markup through a formatting service, and writes the result into an element supplied by the
 * caller. ProcessPageText stores the URL fragment and the target element, then points a hidden
 * browser control, held by a BrowserHolder form, at the help page. When the page finishes loading,
 * the DocumentComplete handler reads the page markup, gets a service through GetService, and
 * assigns the rewritten markup to the stored element. The static _appshellId and _fullURL fields
 * are shared by every instance.
 */
using System;
using System.IO;
using Microsoft.Win32;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using AxSHDocVw;
using mshtml;
using Sage.Data.CRE;
using Sage.Business.CRE;
using Sage.Configuration;
using Sage.UI.AppShell;
namespace Sage.Presentation.CRE
{
    /// <summary>
    /// Form that exists only to host the browser control; FSDesktopLink navigates it and reads the
    /// loaded document without showing the form.
    /// </summary>
    public class BrowserHolder : System.Windows.Forms.Form
    {
        private AxSHDocVw.AxWebBrowser axWebBrowser1;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;
        /// <summary>
        /// Browser Holder
        /// </summary>
        public BrowserHolder()
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
        }
        
        /// <summary>
        /// Gives FSDesktopLink the hosted control so it can subscribe to DocumentComplete,
        /// navigate, and read Document.
        /// </summary>
        public AxSHDocVw.AxWebBrowser GetBrowser()
        {
            return axWebBrowser1;
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(BrowserHolder));
            this.axWebBrowser1 = new AxSHDocVw.AxWebBrowser();
            ((System.ComponentModel.ISupportInitialize)(this.axWebBrowser1)).BeginInit();
            this.SuspendLayout();
            // 
            // axWebBrowser1
            // 
            this.axWebBrowser1.Enabled = true;
            this.axWebBrowser1.Location = new System.Drawing.Point(56, 64);
            this.axWebBrowser1.OcxState = ((System.Windows.Forms.AxHost.State)(resources.GetObject("axWebBrowser1.OcxState")));
            this.axWebBrowser1.Size = new System.Drawing.Size(300, 150);
            this.axWebBrowser1.TabIndex = 0;
            // 
            // BrowserHolder
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(292, 266);
            this.Controls.Add(this.axWebBrowser1);
            this.Name = "BrowserHolder";
            this.Text = "BrowserHolder";
            ((System.ComponentModel.ISupportInitialize)(this.axWebBrowser1)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion

        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if (components != null) 
                {
                    components.Dispose();
                }
            }
            // The base call disposes the form together with its child browser control.
            base.Dispose( disposing );
        }


    }
    [ComVisible(true), Guid("FDEC7EB3-F551-4757-BD62-4A766BB35D6C")]
    [ProgId("Sage.Presentation.CRE.FSDesktopLink")]
    [ClassInterface(ClassInterfaceType.None)]
    public class FSDesktopLink : IFormattingServiceDesktopLink,
                                 IObjectSafety
    {
        // Safety options to be implemented.
        const int INTERFACESAFE_FOR_UNTRUSTED_CALLER = 0x00000001;
        const int INTERFACESAFE_FOR_UNTRUSTED_DATA = 0x00000002;
        const int SUPPORTED_INTERFACESAFE_OPTIONS =
            INTERFACESAFE_FOR_UNTRUSTED_CALLER | INTERFACESAFE_FOR_UNTRUSTED_DATA;

       
        /// <summary>
        /// Static, so an id parsed through one instance stays in use by every later instance until
        /// another URL supplies a new one.
        /// </summary>
        private static string _appshellId = "";
        /// <summary>
        /// Replaced only by a URL that differs from it and contains '#'; any other URL leaves the
        /// stored one to be parsed.
        /// </summary>
        private static string _fullURL = "";
        
        private BrowserHolder _holder;
        
        private bool _useRaw = false;
        
        /// <summary>
        /// Target for the formatted markup; DocumentComplete writes nothing while this is null.
        /// </summary>
        private IHTMLElement _element = null;

        /// <summary>
        /// Bits drawn from SUPPORTED_INTERFACESAFE_OPTIONS (0x1, 0x2), changed only through
        /// SetInterfaceSafetyOptions.
        /// </summary>
        private int _interfaceSafeFlags = 0;


        public FSDesktopLink()
        {
            _holder = new BrowserHolder();

            // Navigation is asynchronous, so the page text is only available in this handler, not
            // on return from ReadURL.
            _holder.GetBrowser().DocumentComplete += new AxSHDocVw.DWebBrowserEvents2_DocumentCompleteEventHandler(FSDesktopLink_DocumentComplete); 
            
        }

        public IFormattingService GetService(string URL)
        {

            if (_fullURL != URL && URL.IndexOf("#") != -1)
            {
                _fullURL = URL;
            }
            IFormattingService service = null;
            // For example "a.chm::/p.htm#AppShellInstanceId=42#Topic=t" splits into three parts,
            // and the second sets _appshellId to "42".
            string[] urls = _fullURL.Split('#');
            foreach (string subUrl in urls)
            {
                string[] urlParams = subUrl.Split('=');
                string key = urlParams[0];
                string val = "";
                if (urlParams.Length > 1)
                {
                    val = urlParams[1];
                }
                // The key is compared case-insensitively; a key with no '=' yields an empty id,
                // and a URL without the key keeps the previous id.
                if (key.ToUpper() == "APPSHELLINSTANCEID")
                {
                    _appshellId = val;
                }
            }
            // With no id known, null is returned and callers leave the markup unformatted.
            if (_appshellId.Length > 0)
                service = GetService();

            return service; 
        }
        public void ProcessPageText(string URL, string id, object element, bool useRaw)
        {
            if (_fullURL != URL && URL.IndexOf("#") != -1)
            {
                _fullURL = URL;
            }

            _useRaw = useRaw;
            string[] urls = _fullURL.Split('#');
            // The help file path is taken from the URL passed in, not from _fullURL.
            string helpfile = GetHelpFile(URL);
            // Only a help file in the help folder (tsPath://Accounting.Help) is read into the page.
            if (string.Compare(Path.GetDirectoryName(Path.GetFullPath(helpfile)), Path.GetFullPath(Paths.ResolveUrl("tsPath://Accounting.Help")).TrimEnd(Path.DirectorySeparatorChar), true) != 0)
                return;
            foreach (string subUrl in urls)
            {
                string[] urlParams = subUrl.Split('=');
                string key = urlParams[0];
                // Parts without '=' are skipped. The first part whose key matches id (ignoring
                // case) supplies the page name, and the loop stops there.
                if (urlParams.Length > 1)
                {
                    string val = urlParams[1];
                    if (key.ToUpper() == id.ToUpper())
                    {
                        _element = (IHTMLElement)element;
                        ReadURL(helpfile, val);
                        return;
                    }
                }
            }
        }

        private string GetHelpFile(string URL)
        {
            int First = URL.IndexOf(":", URL.IndexOf(":") + 1);
            URL = URL.Substring(First + 1);
            URL = URL.Substring(0, URL.LastIndexOf("::"));
            return URL;
        }

        private void ReadURL(string helpfile, string page)
        {
            // Example: helpfile "C:\Help\a.chm" and page "t.htm" give
            // "ms-its:C:\Help\a.chm::/t.htm".
            string url = string.Format(@"ms-its:{0}::/{1}", helpfile, page);
            // A null object passed by ref fills each optional Navigate argument (flags, frame,
            // post data, headers).
            Object o = null;
            _holder.GetBrowser().Navigate(url, ref o, ref o, ref o, ref o);
        }
                
        //REGISTRATION: when this dll is registered or unregisterd, this method is called.. 
        //we need to add/remove the value from the registry that identifies us as IE ActiveX control
        [ComRegisterFunction]
        public static void RegisterFunction(Type t)
        {
            RegistryKey key;
            string guid = t.GUID.ToString();
            string subkey;

            // Creates an empty key under this class's CLSID for each of two component categories;
            // the key's existence is the only marker.
            subkey = @"CLSID\{" + guid + @"}\Implemented Categories\{7DD95801-9882-11CF-9FA9-00AA006C42C4}";
            key = Registry.ClassesRoot.CreateSubKey(subkey); //this creates an empty value
            //don't need to do anything with it, only to mark that guid is under this category.
            key.Close();
            subkey = @"CLSID\{" + guid + @"}\Implemented Categories\{7DD95802-9882-11CF-9FA9-00AA006C42C4}";
            key = Registry.ClassesRoot.CreateSubKey(subkey); //this creates an empty value
            //don't need to do anything with it, only to mark that guid is under this category.
            key.Close();
        }

        [ComUnregisterFunction]
        public static void UnregisterFunction(Type t)
        {
            string guid = t.GUID.ToString();
            string subkey;

            subkey = @"CLSID\{" + guid + @"}\Implemented Categories\{7DD95801-9882-11CF-9FA9-00AA006C42C4}";
            // DeleteSubKey(string) throws if the key is absent. The parent "Implemented
            // Categories" key is left in place.
            Registry.ClassesRoot.DeleteSubKey(subkey);
            subkey = @"CLSID\{" + guid + @"}\Implemented Categories\{7DD95802-9882-11CF-9FA9-00AA006C42C4}";
            Registry.ClassesRoot.DeleteSubKey(subkey);
        }        
        private IFormattingService GetService()
        {
            // Connection info is built only once; later calls reuse whatever accounting info is
            // already set.
            if (CurrentConnectionInfo.GetAccountingInfo() == null)
            {
                AppShellInstanceProxy ash = new AppShellInstanceProxy();
                ash.Connect(_appshellId);
                // Shell data is looked up under keys formed by prefixing the instance id, such as
                // "42DataFolder".
                string dpath = (string)ash.GetData(_appshellId + "DataFolder");
                string userid = "";
                string password = "";
                // Failing to read the user id or password leaves both empty, while the data folder
                // read above is not guarded.
                try
                {
                    userid = (string)ash.GetData(_appshellId + "UserID");
                    password = (string)ash.GetData(_appshellId + "Password");
                }
                catch (Exception)
                {}
                CurrentConnectionInfo.SetAccountingInfo(new AccountingConnectionInfo(dpath, userid, password));
            }
            // A new service is created on every call.
            return new FormattingService();            
        }

        private void FSDesktopLink_DocumentComplete(object sender, AxSHDocVw.DWebBrowserEvents2_DocumentCompleteEvent e)
        {
            string HTML = "";
            IHTMLDocument2 _dom = _holder.GetBrowser().Document as IHTMLDocument2;
            if (_dom != null)
            {
                IHTMLElementCollection all = _dom.all;
                if (all != null)
                {
                    // Only the outer HTML of the first element in the document's all collection is
                    // kept, which covers the nested markup under it.
                    foreach (Object o in all)
                    {
                        if (o is IHTMLElement)
                        {
                            HTML = ((IHTMLElement)o).outerHTML;
                            break;
                        }
                    }
                    if (_element != null)
                    {
                        IFormattingService service = null;
                        // Re-parses _fullURL, so the appshell id comes from the most recent URL
                        // that contained '#'.
                        service = GetService(_fullURL);
                        if (service != null)
                        {
                            // The useRaw flag stored by the last ProcessPageText call chooses
                            // between the two replacement methods.
                            if (_useRaw)
                            {
                                HTML = service.ReplaceRawDescriptions(HTML);
                            }
                            else
                            {
                                HTML = service.ReplaceDescriptions(HTML);
                            }
                        }
                        // If no service was available, the unchanged page markup is still written
                        // into the element.
                        _element.innerHTML = HTML;
                    }
                }
            }
        }

        // Implementation of the Object Safety interface    
        public int GetInterfaceSafetyOptions(ref Guid riid,
            out int pdwSupportedOptions, out int pdwEnabledOptions)
        { 
            // The same values are reported for any riid; S_OK is always returned.
            pdwSupportedOptions = SUPPORTED_INTERFACESAFE_OPTIONS;
            pdwEnabledOptions = _interfaceSafeFlags;
            return 0;
        }
        public int SetInterfaceSafetyOptions(ref Guid riid,
            int dwOptionSetMask, int dwEnabledOptions)
        {
            // Make sure we support what the host is asking us to change
            int setMask = dwOptionSetMask & SUPPORTED_INTERFACESAFE_OPTIONS;
            if (setMask != 0)
            {
                // Keeps the current bits outside the mask. Example: flags 3, mask 1, enabled 0
                // gives (~1 & 3) & 3 = 2.
                int newSafetyFlags = (~setMask & _interfaceSafeFlags) &
                    SUPPORTED_INTERFACESAFE_OPTIONS;  // Clear out what needs changing
                int wantedFlags = dwEnabledOptions & setMask;  // What we completely support plus the changes
                // Another example: flags 1, mask 3, enabled 2 gives 0 | 2 = 2. A mask with only
                // unsupported bits, such as 4, leaves the flags as they are and still returns
                // S_OK.
                _interfaceSafeFlags = newSafetyFlags | wantedFlags; // Grab the new flags
            }
            return 0; // S_OK
        }
    }
    #region IFormattingServiceDesktopLink Interface
    /// <summary>
    /// Declares the existing IUnknown-based interface for .NET, so the host can query this object
    /// for it by its interface GUID.
    /// </summary>
    [ComImport, Guid("CB5BDC81-93C1-11CF-8F20-00805F2CD064"), 
     InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    interface IObjectSafety
    {
        /// <summary>
        /// PreserveSig returns the int result to the caller as the HRESULT instead of converting it
        /// into an exception.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig)]
        int GetInterfaceSafetyOptions(ref Guid riid, out int pdwSupportedOptions,
          out int pdwEnabledOptions);

        [MethodImplAttribute(MethodImplOptions.PreserveSig)]
        int SetInterfaceSafetyOptions(ref Guid riid, int dwOptionSetMask, int
            dwEnabledOptions);
    }

    /// <summary>
    /// The dual interface lets page script call these methods by name through late binding.
    /// </summary>
    [GuidAttribute("B129ADBB-18C6-4a45-8936-51687EEE4536"), ComVisible(true),
     InterfaceTypeAttribute(ComInterfaceType.InterfaceIsDual),
     AutomationProxy(true)]
    public interface IFormattingServiceDesktopLink
    {
        /// <summary>
        /// URL carries '#'-separated key=value pairs; id names the key whose value is the help page
        /// to load, and element must be an IHTMLElement.
        /// </summary>
        void ProcessPageText(string URL, string id, object element, bool useRawProcessing);
        IFormattingService GetService(string URL);
    }
    #endregion IFormattingServiceDesktopLink Interface

}
