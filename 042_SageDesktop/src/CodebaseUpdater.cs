/*
 * Adds a Codebase attribute to task, policy and provider elements that name one of a fixed set of
 * assemblies, and separately appends a file-existence policy to tasks of two task types.
 * CodebaseUpdater parses the string it is given and keeps the rewritten text for UpdatedConfig
 * only when it added an attribute. FileExistsPolicyUpdater changes a document the caller already
 * holds, in place, and CreateFileExistsPolicy builds each policy subtree for it to attach.
 */
using System;
using System.Xml;

namespace Sage.Desktop
{
	public class CodebaseUpdater :IConfigUpdateProvider
	{
		public CodebaseUpdater()
		{
		}

		public bool Update(string configXml)
		{
		    // Each path selects elements of that name anywhere in the document; the four names
		    // differ, so no element is visited twice.
		    string[] configXpaths = {"//Task", "//TaskPolicy", "//ExecutePolicy", "//DynamicProvider"};
		    bool containsCodebaseUpdates = false;
		    var doc = new XmlDocument();
		    doc.LoadXml(configXml);
		    foreach(string xpath in configXpaths)
		    {
		        var nodes = doc.SelectNodes(xpath);
		
		        foreach(XmlNode node in nodes)
		        {
		            if(node.Attributes.GetNamedItem("Assembly") != null
		               && IsSolvinorSpecificAssembly(node.Attributes.GetNamedItem("Assembly").Value))
		            {
		                XmlAttribute newCodebaseAttribute = null;
		
		                // An existing Codebase keeps its value; only elements that lack one count
		                // as a change.
		                if(node.Attributes.GetNamedItem("Codebase") != null)
		                {
		                    newCodebaseAttribute = (XmlAttribute)node.Attributes.GetNamedItem("Codebase");
		                }
		                else
		                {
		                    newCodebaseAttribute = doc.CreateAttribute("Codebase");
		                    newCodebaseAttribute.Value = "[tspath://shared]";
		
		                    node.Attributes.Append(newCodebaseAttribute);
		                    containsCodebaseUpdates = true;
		                }
		
		            }
		
		        }
		    }
		
		    // Serializing only on change means UpdatedConfig stays null until some call adds an
		    // attribute, and a call that adds none keeps the earlier result.
		    if(containsCodebaseUpdates){
		        _updatedConfig = doc.OuterXml;
		    }
		
		    return containsCodebaseUpdates;
		}

		/// <summary>
		/// Exact, case-sensitive match against five fixed assembly names.
		/// </summary>
		private bool IsSolvinorSpecificAssembly(string assemblyName)
		{
		    return (assemblyName == "tsDesktopTasks"
		            || assemblyName == "tsDesktopTaskProviders"
		            || assemblyName == "tsDesktopTaskPolicies"
		            || assemblyName == "tsInqMnu"
		            || assemblyName == "tsShellReportWindow");
		}

		public string UpdatedConfig
		{
		    get{ return _updatedConfig; }
		}

		private string _updatedConfig = null;
	}

	internal class FileExistsPolicyUpdater
	{
		public static bool Update(XmlDocument doc)
		{
			bool updated = false;

		    string[] taskTypes = { "Sage.ApplicationServices.UI.Desktop.SingleInstanceTask" , "Sage.ApplicationServices.UI.Desktop.MultiInstanceTask" };

		    foreach(string taskType in taskTypes)
		    {
				XmlNodeList tasks = doc.SelectNodes(string.Format("//Task[@Type='{0}']", taskType));

				foreach(XmlNode task in tasks)
				{
					// Only the first TaskInfo child is used, and a task without one is skipped.
					// Its Application attribute must exist, or the Value access throws.
					XmlNode taskInfo = task.SelectSingleNode("child::TaskInfo");

					if(taskInfo != null)
					{
						string appPath = taskInfo.Attributes["Application"].Value;

						XmlNode policies = taskInfo.SelectSingleNode("child::TaskPolicies");
						if(policies == null)
						{
							//No policies node so we will add one
							policies = doc.CreateElement("TaskPolicies");
							taskInfo.AppendChild(policies);
						}

						// No check looks for an existing file-existence policy, so running Update
						// twice on one document appends a second one.
						policies.AppendChild(CreateFileExistsPolicy(doc, appPath));
						updated = true;
					}

				}
			}

			return updated;
		}
	    /// <summary>
	    /// Builds a TaskPolicy element whose FileExistsInfo child names appPath as its FileSpec,
	    /// but does not attach it; the caller appends it, and doc is passed in to own the new
	    /// nodes.
	    /// </summary>
	    static	XmlNode CreateFileExistsPolicy(XmlDocument doc, string appPath)
		{
			//Create the new policy node
			XmlNode policy = doc.CreateElement("TaskPolicy");

			XmlAttribute activationTypeAttribute = doc.CreateAttribute("ActivationType");
			XmlAttribute assemblyAttribute = doc.CreateAttribute("Assembly");
			XmlAttribute typeAttribute = doc.CreateAttribute("Type");
			XmlAttribute codebaseAttribute = doc.CreateAttribute("Codebase");

			activationTypeAttribute.Value = "DOT_NET";
			assemblyAttribute.Value = "tsShellTaskPolicies";
			typeAttribute.Value = "Sage.UI.AppShell.FileExistsPolicy";
			codebaseAttribute.Value = "[tspath://shared]";

			policy.Attributes.Append(activationTypeAttribute);
			policy.Attributes.Append(assemblyAttribute);
			policy.Attributes.Append(typeAttribute);
			policy.Attributes.Append(codebaseAttribute);

			//Add the PolicyInfo node
			XmlNode policyInfo = doc.CreateElement("PolicyInfo");
			policy.AppendChild(policyInfo);

			//Add the FileExistsInfo to the PolicyInfo
			XmlNode fileExistsInfo = doc.CreateElement("FileExistsInfo");
			XmlAttribute fileSpecAttribute = doc.CreateAttribute("FileSpec");
			fileSpecAttribute.Value = appPath;
			fileExistsInfo.Attributes.Append(fileSpecAttribute);
			policyInfo.AppendChild(fileExistsInfo);

			return policy;
		}
	}
}
