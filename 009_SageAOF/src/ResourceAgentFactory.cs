using System;
using System.Reflection;
using System.Resources;

namespace Sage.AOF
{
	/// <summary>
	/// This class enables one to creates an IAgent object based on its ID from an XML resource file.
    /// 
	/// The Agent Objects can be stored in an XML Serialized format in .resx file.
	/// All the Agent that make the Agent Library can be put in one XML file.
	/// 
	/// The class uses the ResourceManager class to enable you to store Large collections of agents
	/// in the form of XML serialized IAgent objects Contained in a .resx resource file (See 
	/// System.Resources.ResourceManager).
	/// 
	/// ResourceAgentFactory uses Keys in the resx file to find the right agent.
	/// The Key is the same as the AgentID for an agent object that is stored in serialized form.
	/// </summary>
    public class ResourceAgentFactory : IAgentFactory, IDisposable
    {
        private Assembly _assembly;
        private ResourceManager _resourceManager;
        private string _baseName = "AgentLibrary.Res";

        public ResourceAgentFactory()
        {
        }

        public ResourceAgentFactory(string resourceBaseId, Assembly assembly)
        {
            ResourceBaseId = resourceBaseId;
            ResourceAssembly = assembly;
        }

        /// <summary>
        /// The base name of the Resource file.
        /// For XXX.resx that is "XXX".
        /// </summary>
        public string ResourceBaseId
        {
            get
            {
                return _baseName;
            }

            set
            {
                // The manager is freed only when the name really changes, so the next lookup
                // builds one for the new name.
                if (_baseName != value)
                {
                    FreeResourceManager();
                    _baseName = value;
                }
            }
        }

        /// <summary>
        /// The assembly where the resource file has been added.
        /// </summary>
        public Assembly ResourceAssembly
        {
            get
            {
                if (_assembly == null)
                {
                    // The first read caches the assembly of whatever called this getter. Reached
                    // through Resources, that caller is this class's own assembly, so set
                    // ResourceAssembly before the first lookup to use another one.
                    _assembly = Assembly.GetCallingAssembly();
                }

                return _assembly;
            }

            set
            {
                if (_assembly != null)
                {
                    // Assemblies are compared by FullName, so a different Assembly object with the
                    // same name keeps the cached manager. Setting null frees it, and the next read
                    // falls back to the calling assembly.
                    if ((value == null) || (_assembly.FullName != value.FullName))
                    {
                        FreeResourceManager();
                    }
                }

                _assembly = value;
            }
        }

        /// <summary>
        /// ResourceManager for the base name and assembly.
        /// Lazy Evaluation is used.
        /// </summary>
        private ResourceManager Resources
        {
            get
            {
                if (_resourceManager == null)
                {
                    _resourceManager = new ResourceManager(ResourceBaseId, ResourceAssembly);
                }

                return _resourceManager;
            }
        }

        /// <summary>
        /// Returns requested IAgent object from the agents resource file.
        /// </summary>
        /// <param name="agentId">AgentID of the Agent Required.</param>
        /// <returns>IAgent Object.</returns>
        public IAgent GetAgent(string agentId)
        {
            // GetString returns null for an unknown key and throws when the resource file cannot
            // be found in the assembly.
            string s = Resources.GetString(agentId);
            return AgentSerializer.DeSerialize(s);
        }

        /// <summary>
        /// Diposal Support.
        /// </summary>
        public void Dispose()
        {
            // Dispose this instance.
            Dispose(true);

            // Remove this instance from the finalization queue.
            System.GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Standard protected Dispose method.  Releases the Resource Manager.
        /// </summary>
        /// <param name="disposing"></param>
        protected virtual void Dispose(bool disposing)
        {
            // Only the managed ResourceManager is held, so nothing is released when disposing is
            // false.
            if (disposing)
            {
                FreeResourceManager();
            }
        }

        /// <summary>
        /// Frees the Resource Manager.
        /// </summary>
        private void FreeResourceManager()
        {
            if (_resourceManager != null)
            {
                _resourceManager.ReleaseAllResources();
                // Clearing the field makes Resources rebuild on next use and makes a second call
                // do nothing.
                _resourceManager = null;
            }
        }
    }
}
