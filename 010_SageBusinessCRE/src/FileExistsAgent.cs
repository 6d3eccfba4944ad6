/*
 * Answers whether a file is known to the data folder service, and writes a single boolean
 * "FileExists" back to the working set. It reads the name and extension from the working set and
 * asks an entity service about non-corrupt files first. It asks about corrupt files only when that
 * first query finds nothing, and reports true if either query matched.
 */
using System;
using System.Data;
using Sage.Business.AOF;
using Sage.AOF;

namespace Sage.Business.CRE
{
	public class FileExistsAgent : Agent
	{
		private string strFileName	="";
		private string strFileExtension	="";

		public string FileName
		{
			get { return strFileName; }
			set { strFileName = value; }
		}

		public string FileExtension
		{
			get { return strFileExtension; }
			set { strFileExtension = value; }
		}
	
		#region Constructor
	
		public FileExistsAgent()
		{
		}
	
		#endregion
	
		
		#region Agent Overrides
		protected override void OnActivate()
		{
			bool fileExists		=false;
			bool corruptFileExists	=false;

			// The extension is read only when a filename is present. Otherwise both properties
			// keep their earlier values, which are empty strings on a new agent.
			if (workingSet.Contains("@filename"))
			{
				FileName = (string)workingSet.GetValue("@filename");

				if(workingSet.Contains("@extension"))
				{
					FileExtension = (string)workingSet.GetValue("@extension");
				}
			}
			

			
			EntityService es = new EntityService(EntityService.GetDefaultConnection(workingSet));

			//Check normal files
			System.Collections.Hashtable ht = new System.Collections.Hashtable();
			ht.Add("@filename", FileName);
			ht.Add("@extension", FileExtension);
			System.Collections.Hashtable output = 
				es.ExecuteAndReturn("DataFolderConfigurationService:FileExistsNonCorruptOnly", ht, new string[] {"FileExists"});

			// Equals(0) compares with a boxed Int32, so only an Int32 zero counts as not found;
			// any other value counts as found.
			fileExists = !output["FileExists"].Equals(0);

			// The second query runs only after a miss and reuses the same parameters in ht.
			if(!fileExists)
			{
				output.Clear();
				//check corrupt
				output = es.ExecuteAndReturn("DataFolderConfigurationService:FileExistsCorruptOnly", ht, new string[] {"FileExists"});
				corruptFileExists = !output["FileExists"].Equals(0);
			}
			
			//Return either or
			workingSet.SetValue("FileExists", fileExists || corruptFileExists);
		}
		#endregion
	}
}
