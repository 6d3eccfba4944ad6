/*
 * Migrates a desktop configuration in steps. First the raw XML text has its Type namespace
 * prefixes renamed. Then a document parsed from the edited text has one task renamed and one
 * deleted, several web-link URLs replaced, report tasks moved to another assembly, and
 * file-existence policies added. TSOfficeUpdater drives the steps and shares one lazily parsed
 * XmlDocument among them; UpdaterUtil holds the stateless helpers, and DummyTask carries the
 * values that UpdateTask writes. The string edits must come before any ConfigDocument access,
 * because the document is parsed once and later text changes never reach it.
 */
using System;
using System.Xml;
using System.Text.RegularExpressions;

namespace Sage.Desktop
{
	public class TSOfficeUpdater : IConfigUpdateProvider
	{
		private XmlDocument _configDocument = null;
		private string _config = string.Empty;

		private string ConfigXml
		{
		    get{return _config;}
		    set{_config = value;}
		}

		/// <summary>
		/// Parsed from ConfigXml on first read and cached; every document-based step and
		/// UpdatedConfig share this one instance.
		/// </summary>
		private XmlDocument ConfigDocument
		{
		    get
		    {
		        if(_configDocument == null)
		        {
		            _configDocument = new XmlDocument();
		            _configDocument.LoadXml(ConfigXml);
		        }
		        return _configDocument;
		    }
		}

		public string UpdatedConfig{
		    get{return ConfigDocument.OuterXml;}
		}

		public bool Update(string configXml)
		{
		    bool updated = false;
		
		    ConfigXml = configXml;
		
		    // Using |= rather than || keeps every step running after an earlier one reports a
		    // change.
		    updated |= UpdateNamespaces();
		
		    updated |= UpdateBLTasks();
		    updated |= UpdatePJTasks();
		    updated |= UpdateWebLinkTasks();
		    updated |= UpdateCrystalTasks();
		
		    updated |= FileExistsPolicyUpdater.Update(ConfigDocument);
		
		    return updated;
		}

		private bool UpdateNamespaces()
		{
			bool updated = false;
		
			// The longer prefix goes first. Otherwise "Solvinor.PlatformServices.X" would become
			// "Sage.PlatformServices.X" instead of "Sage.X".
			updated |= UpdaterUtil.UpdateNamespace(ref _config, "Solvinor.PlatformServices.", "Sage.");
			updated |= UpdaterUtil.UpdateNamespace(ref _config, "Solvinor.", "Sage.");
		
		    return updated;
		}

		/// <summary>
		/// Renames the BL task and sets its Solvinor task ID and security FeatureID to 3008.
		/// </summary>
		private bool UpdateBLTasks()
		{
		    // URL stays empty, so UpdateTask leaves any URL attribute on the task as it is.
		    DummyTask blCodesTask = new DummyTask();
		
			blCodesTask.LongName = "BL > [303I]-Based [306IP]";
			blCodesTask.ShortName = "[303I]-Based [306IP]";
			blCodesTask.SolvinorTaskID = "3008";
		
		    return UpdaterUtil.UpdateTask(ConfigDocument, "e4e01a8a-5e0c-429e-8b78-5e7b76fece8f", blCodesTask);
		}

		/// <summary>
		/// Removes every task whose TaskInfo has this ID; returns false when none is present.
		/// </summary>
		private bool UpdatePJTasks()
		{
		    //PJ tasks dropped
		    return UpdaterUtil.DeleteTask(ConfigDocument, "ef1c24e1-f941-4635-b1be-dfc3ef81186f");
		}

		private bool UpdateWebLinkTasks()
		{
		    bool updated = false;
		
		    updated |= UpdaterUtil.UpdateUrl(ConfigDocument, "http://www.solvinor.com/company/media/press_releases/index.htm", "http://www.vendor.example/company/media/press_releases/", string.Empty);
		    updated |= UpdaterUtil.UpdateUrl(ConfigDocument, "http://www.solvinor.com/service/index.htm", "http://www.vendor.example/service/", string.Empty);
		
		    // Both forms of the login address are listed because the XPath compares whole
		    // attribute values, not prefixes; an empty name, as for the first two links, keeps the
		    // task's existing names.
		    updated |= UpdaterUtil.UpdateUrl(ConfigDocument, "http://www.solvinor.com/login/index.htm", "http://online.vendor.example", "Solvinor Online");
			updated |= UpdaterUtil.UpdateUrl(ConfigDocument, "http://www.solvinor.com/login/", "http://online.vendor.example", "Solvinor Online");
		
		    return updated;
		}

		private bool UpdateCrystalTasks()
		{
		    // Only tasks matching both assembly and type are moved, and their Type attribute is
		    // kept.
		    return UpdaterUtil.UpdateAssembly(ConfigDocument, "tsShellTasks", "Sage.UI.AppShell.CrystalReportTask", "tsShellReportWindow");
		}
	}

	/// <summary>
	/// Value holder for UpdateTask with empty strings as defaults; for SolvinorTaskID and URL, an
	/// empty value means the attribute is left alone.
	/// </summary>
	internal class DummyTask
	{
		public string ShortName
		{
		    get{return _shortName;}
		    set{_shortName = value;}
		}

		public string LongName
		{
		    get{return _longName;}
		    set{_longName = value;}
		}

		public string SolvinorTaskID
		{
		    get{return _tsTaskId;}
		    set{_tsTaskId =value;}
		}

		public string URL
		{
		    get{return _url;}
		    set{_url = value;}
		}

		private string _shortName = string.Empty;
		private string _longName = string.Empty;
		private string _tsTaskId = string.Empty;
		private string _url = string.Empty;
	}

	/// <summary>
	/// The private constructor blocks instantiation. Each XPath here wraps its argument in single
	/// quotes, so an argument containing an apostrophe yields an invalid or different query.
	/// </summary>
	internal class UpdaterUtil
	{
		private UpdaterUtil()
		{
		}

		/// <summary>
		/// Changes every TaskInfo with the given ID. ShortName and LongName must exist on each
		/// match, or the access throws. SolvinorTaskID and URL are written only when the task
		/// supplies a non-empty value and the attribute already exists.
		/// </summary>
		public static bool UpdateTask(XmlDocument doc, string taskID, DummyTask task)
		{
		    bool updated = false;
		
		    string xpath = string.Format("//TaskInfo[@ID='{0}']", taskID);
		    var nodes = doc.SelectNodes(xpath);
		
		    foreach(XmlNode node in nodes)
		    {
		        if(task.SolvinorTaskID != string.Empty && node.Attributes.GetNamedItem("SolvinorTaskID") != null)
		        {
		            node.Attributes.GetNamedItem("SolvinorTaskID").Value = task.SolvinorTaskID;
		        }
		
		        if(task.URL != string.Empty && node.Attributes.GetNamedItem("URL") != null)
		        {
		            node.Attributes["URL"].Value = task.URL;
		        }
		
		        node.Attributes.GetNamedItem("ShortName").Value = task.ShortName;
		        node.Attributes.GetNamedItem("LongName").Value = task.LongName;
		
		        var securityInfoNode = node.SelectSingleNode(string.Format(".//SecurityInfo"));
		        // This test checks for null rather than empty, so an empty SolvinorTaskID would
		        // blank FeatureID; only the first descendant SecurityInfo is touched.
		        if(securityInfoNode != null && task.SolvinorTaskID != null
		           && securityInfoNode.Attributes.GetNamedItem("FeatureID") != null )
		        {
		            securityInfoNode.Attributes.GetNamedItem("FeatureID").Value = task.SolvinorTaskID;
		        }
		
		        // A match counts as an update even when none of its values actually change.
		        updated = true;
		    }
		
		    return updated;
		}

		public static bool DeleteTask(XmlDocument doc, string taskID)
		{
		    bool updated = false;
		
		    string xpath = string.Format("//TaskInfo[@ID='{0}']", taskID);
		    var nodes = doc.SelectNodes(xpath);
		
		    foreach(XmlNode node in nodes)
		    {
		        // The TaskInfo's parent is the task element itself, so the whole task, including
		        // the siblings of TaskInfo, is removed from its container.
		        var task = node.ParentNode;
		        if(task != null)
		        {
		            var group = task.ParentNode;
		            if(group != null)
		            {
		                group.RemoveChild(task);
		                updated = true;
		            }
		        }
		    }
		
		    return updated;
		}

		public static bool UpdateNamespace(ref string docString, string oldNameSpace, string newNameSpace)
		{
		    bool updated = false;
		
		    // The phrase is used as a regular-expression pattern, so each dot matches any
		    // character, and with no boundary before Type it also matches inside attributes such
		    // as ActivationType. Example: with old A. and new B., Type="A.Foo" becomes
		    // Type="B.Foo", and every occurrence in the text is replaced.
		    string oldTypePhrase = "Type=\"" + oldNameSpace;
		    if(Regex.IsMatch(docString, oldTypePhrase))
		    {
		        string newTypePhrase = "Type=\"" + newNameSpace;
		        docString = Regex.Replace(docString, oldTypePhrase, newTypePhrase);
		        updated = true;
		    }
		
		    return updated;
		}

		public static bool UpdateUrl(XmlDocument doc, string oldUrl, string newUrl, string newName)
		{
		    bool updated = false;
		
		    string xpath = string.Format("//TaskInfo[@URL='{0}']", oldUrl);
		    var nodes = doc.SelectNodes(xpath);
		
		    foreach(XmlNode node in nodes)
		    {
		        node.Attributes["URL"].Value = newUrl;
		        updated = true;
		        // When newName is non-empty, ShortName and LongName must already exist on the
		        // match, or the access throws.
		        if(newName != string.Empty)
		        {
		            node.Attributes["ShortName"].Value = newName;
		            node.Attributes["LongName"].Value = newName;
		        }
		    }
		
		    return updated;
		}

		public static bool UpdateAssembly(XmlDocument doc, string oldAssembly, string oldType, string newAssembly)
		{
		    bool updated = false;
		
		    string xpath = string.Format("//Task[@Assembly='{0}'][@Type='{1}']", oldAssembly, oldType);
		    var nodes = doc.SelectNodes(xpath);
		
		    foreach(XmlNode node in nodes)
		    {
		        node.Attributes["Assembly"].Value = newAssembly;
		        updated = true;
		    }
		
		    return updated;
		}
	}
}
