using System;
using System.Reflection;

// Reflection Agent factory
namespace Sage.AOF
{
	/// <summary>
	/// An Agent factory that can create Agents based on reflected methods defined by its type.
	/// </summary>
	/// <remarks>
	/// This is the default Agent Factory used by Services to locate and instantiate Agents. If
	/// an assembly has a class with the AgentFactoryAttribute set on it, then this class can
	/// find the method in that class whose attributes also mark it with an 
	/// <see cref="AgentIdAttribute"/>. When the factory invokes that method, the created 
	/// <see cref="IAgent"/> is returned.
	/// </remarks>
	public class ReflectionAgentFactory : IAgentFactory
	{
		private Assembly _factoryAssembly;

		/// <summary>
		/// Initializes an instance of the ReflectionAgentFactory class using the calling assembly to produce Agents.
		/// </summary>
		public ReflectionAgentFactory()
		{
			// GetCallingAssembly is fixed when the factory is built, so a factory created inside a
			// helper method binds to that helper's assembly.
			_factoryAssembly = System.Reflection.Assembly.GetCallingAssembly();
		}

		/// <summary>
		/// Gets a new instance of an Agent capable of handling a specific request, as indicated by its AgentId property. 
		/// </summary>
		/// <param name="agentId">An ID, of the request that the agent will handle.</param>
		/// <returns> An <see cref="IAgent"/>, ready to handle the request, or null if no matching method is found.</returns>
		public IAgent GetAgent(string agentId)
		{
			IAgent agentInstance = null;
			
			// Every call scans all types and attributes with no caching, so each lookup costs a
			// full reflection pass. The first matching factory type wins.
			Type[] types = _factoryAssembly.GetTypes();
			foreach(Type t in types)
			{
				if(TypeIsAgentFactory(t))
				{
					MethodInfo mi = this.GetMethodInfoForAgentId(t, agentId);
					if(mi != null)
					{
						agentInstance = GetAgent(t, mi);
						break;
					}
				}
			}
			return agentInstance;
		}

		private IAgent GetAgent(Type agentFactoryType, MethodInfo agentFactoryMethod)
		{
			IAgent agent = null;

			// Create An instance of the type, to which the methodinfo belongs.
			object typeInstance = _factoryAssembly.CreateInstance(agentFactoryType.FullName);
			if(typeInstance != null)
			{
				// Invoke the methodinfo on the created type instance. The Agent 
				// will be returned as a result of invoking the method.
				agent = (IAgent)agentFactoryMethod.Invoke(typeInstance, null);
			}
			return agent;	
		}

		private MethodInfo GetMethodInfoForAgentId(Type agentFactoryType, string agentId)
		{
			MethodInfo mi = null;

			MethodInfo[] candidateMethodInfos = agentFactoryType.GetMethods();
			foreach(MethodInfo mif in candidateMethodInfos)
			{
				if(this.MethodHasAgentId(mif, agentId))
				{ 
					mi = mif;
					break;
				}
			}
			return mi;
		}

		private bool MethodHasAgentId(MethodInfo info, string agentId)
		{
			bool hasAgentId = false;

			object[] attributes = info.GetCustomAttributes(true);
			foreach(object attr in attributes)
			{
				if(attr is AgentIdAttribute)
				{
					// The ID comparison is ordinal and case-sensitive. A null agentId matches only
					// an attribute whose AgentID is null.
					if(agentId == ((AgentIdAttribute)attr).AgentID)
					{
						hasAgentId = true;
						break;
					}
				}
			}			
			return hasAgentId;
		}

		private bool TypeIsAgentFactory(Type t)
		{
			bool isFactory = false;

			object[] attributes = t.GetCustomAttributes(true);

			foreach(object attr in attributes)
			{
				if(attr is AgentFactoryAttribute)
				{
					isFactory = true;
					break;
				}
			}

			return isFactory;
		}
	}
}
