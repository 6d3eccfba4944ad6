/*
 * Converts agents to and from a Component XML element. Attributes on that element name the
 * assembly, the type and the registered assembly directory, and a ComponentInfo child holds the
 * public properties that are writable and not marked non-browsable. A CompositeAgent also nests
 * each sub-agent, serialized recursively through Serialize, under SubAgents inside ComponentInfo.
 * DeSerialize creates the component through TypeFactory, sets each listed property by converting
 * its attribute text to the property type, and recursively deserializes and adds the sub-agents.
 * Both directions select properties by the same rule.
 */
using System;
using System.IO;
using System.Xml;
using System.Threading;
using System.Text;
using System.Reflection;
using System.ComponentModel;

using Sage.Activation;
using Sage.Diagnostics;
using Sage.Configuration;

namespace Sage.AOF
{
	public sealed class AgentSerializer
	{
		private AgentSerializer() {}

		/// <summary>
		/// serialize the agent to an xml string
		/// </summary>
		/// <param name="agent">agent to be serialized</param>
		/// <returns>serialized agent</returns>
		public static string Serialize( IAgent agent )
		{
			// Only the exact CompositeAgent type counts as composite, because IsCompositeAgent
			// compares full type names.
			if ( IsCompositeAgent( agent ) )
			{
				return SerializeCompositeAgent( agent );
			}
			else
			{
				return SerializeIndividualAgent( agent );
			}

		}

		/// <summary>
		/// takes an serialized agent xml string, and deserializes it
		/// </summary>
		/// <param name="serializationData">serialized agent data</param>
		/// <returns>an initialized agent</returns>
		public static IAgent DeSerialize( string serializationData )
		{
			IAgent toReturn = null;

			// check to see if this is the type of component we're expecting
			XmlDocument doc = new XmlDocument();
			// With no XmlResolver, LoadXml does not fetch external resources such as DTDs that the
			// input refers to.
			doc.XmlResolver = null;

			doc.LoadXml( serializationData );

			// The first match in document order is the outermost Component. Nested sub-agent
			// components are reached later through ApplyConfigurationToAgent.
			XmlNode componentInfo = doc.SelectSingleNode( "//Component" );

			if ( componentInfo != null 
				&& componentInfo.Attributes.GetNamedItem( "Assembly" ) != null
				&& componentInfo.Attributes.GetNamedItem( "Type" ) != null )
			{
				string assembly = componentInfo.Attributes.GetNamedItem( "Assembly" ).Value;
				string type = componentInfo.Attributes.GetNamedItem( "Type" ).Value;

				// Codebase is optional. Without it, TypeFactory is given only the assembly and the
				// type.
				if ( componentInfo.Attributes.GetNamedItem( "Codebase" ) != null )
				{
					string codebase = componentInfo.Attributes.GetNamedItem( "Codebase" ).Value;
					toReturn = (IAgent)TypeFactory.CreateDotNetComponent( assembly, type, codebase );
				}
				else
				{
					toReturn = (IAgent)TypeFactory.CreateDotNetComponent( assembly, type );
				}

			}

			// Only the direct ComponentInfo child configures this agent. Deeper ComponentInfo
			// elements belong to the sub-agents.
			XmlNode configurationInfo = componentInfo.SelectSingleNode( "child::ComponentInfo" );

			if ( configurationInfo != null )
			{
				ApplyConfigurationToAgent( toReturn, configurationInfo );
			}

			return toReturn;
		}

		private static string SerializeCompositeAgent( IAgent agent )
		{
			// With sub-agents present the output is the opening Component, a ComponentInfo left
			// open with '>', the SubAgents block followed by the closing ComponentInfo, and then
			// </Component>.
			StringBuilder serializedAgent = new StringBuilder( SerializeAgentActivationInfo( agent ) );

			serializedAgent.Append( SerializeAgentProperties( agent ) );
			serializedAgent.Append( SerializeSubAgents( (CompositeAgent)agent ) );

			serializedAgent.Append( "</Component>" );

			return serializedAgent.ToString();
		}
		private static string SerializeIndividualAgent( IAgent agent )
		{
			StringBuilder serializedAgent = new StringBuilder( SerializeAgentActivationInfo( agent ) );

			serializedAgent.Append( SerializeAgentProperties( agent ) );

			serializedAgent.Append( "</Component>" );

			return serializedAgent.ToString();
		}
		private static string SerializeAgentActivationInfo( IAgent agent )
		{
			// The directory of the agent's assembly is mapped to its registered path and written
			// inside square brackets in the Codebase attribute.
			string formatString = "<Component ActivationType='DOT_NET' Assembly='{0}' Type='{1}' Codebase='[{2}]' >";
			string activationInfo = string.Format( 
				Thread.CurrentThread.CurrentCulture, 
				formatString, 
				agent.GetType().Assembly.GetName().Name, 
				agent.GetType().FullName, 
				PathRegistrar.RegisteredPathFromUrl( Path.GetDirectoryName( agent.GetType().Assembly.Location ) ) );
				

			return activationInfo;
		}

		private static string SerializeAgentProperties( IAgent agent )
		{
			StringBuilder serializedAgent = new StringBuilder();

			bool serializedInfo = false;
			bool hasSubAgents = false;

			// A composite with sub-agents opens ComponentInfo even when no property qualifies,
			// because SerializeSubAgents writes the closing tag.
			if ( IsCompositeAgent( agent ) && ((CompositeAgent)agent)._subAgents.Count > 0 )
			{
				serializedAgent.Append( "<ComponentInfo " );
				serializedInfo = true;
				hasSubAgents = true;
			}

			foreach ( System.Reflection.PropertyInfo propInfo in agent.GetType().GetProperties(
							BindingFlags.Instance | BindingFlags.Public | BindingFlags.FlattenHierarchy ) )
			{
				// if it's a read-only property, then do not serialize
				bool hasDesignerVisibility = propInfo.CanWrite;

				// A writable property is included unless a Browsable attribute says otherwise. The
				// first BrowsableAttribute found decides.
				if ( hasDesignerVisibility )
				{
					// find out if this property has the appropriate attribute settings
					object[] attributes = propInfo.GetCustomAttributes( true );

					for ( int i = 0; i < attributes.Length; i++ ) 
					{
						object attribute = attributes[i];

						BrowsableAttribute browsableAttribute = attribute as BrowsableAttribute;

						if ( browsableAttribute != null ) 
						{
							hasDesignerVisibility = browsableAttribute.Browsable;
							break;
						}
					}
				}

				if ( hasDesignerVisibility == true )
				{
					if ( serializedInfo == false )
					{
						serializedAgent.Append( "<ComponentInfo " );
						serializedInfo = true;
					}

					// Each value is converted with the current culture and escaped, so a value
					// O'Neil on InstanceName is written as InstanceName='O&apos;Neil' and cannot
					// end the single-quoted attribute early.
					serializedAgent.Append( string.Format( Thread.CurrentThread.CurrentCulture, @"{0}='{1}' ", propInfo.Name, System.Security.SecurityElement.Escape( Convert.ToString( propInfo.GetValue( agent, null ), Thread.CurrentThread.CurrentCulture ) ) ) );
				}
			}

			// Without qualifying properties or sub-agents nothing is written, and the Component
			// element has no ComponentInfo child.
			if ( serializedInfo == true )
			{
				if ( hasSubAgents == true )
				{
					serializedAgent.Append( ">" );
				}
				else
				{
					serializedAgent.Append( "/>" );
				}
			}

			return serializedAgent.ToString();
		}

		private static string SerializeSubAgents( CompositeAgent agent )
		{
			StringBuilder serializedSubAgents = new StringBuilder();

			// An empty composite adds nothing, matching the self-closed or absent ComponentInfo
			// written by SerializeAgentProperties.
			if ( agent._subAgents.Count > 0 )
			{
				serializedSubAgents.Append( "<SubAgents>" );

				foreach ( IAgent subagent in agent._subAgents )
				{
					serializedSubAgents.Append( AgentSerializer.Serialize( subagent ) );
				}

				serializedSubAgents.Append( "</SubAgents>" );
				serializedSubAgents.Append( "</ComponentInfo>" );
			}
			return serializedSubAgents.ToString();
		}

		private static void ApplyConfigurationToAgent( IAgent agent, XmlNode componentInfo )
		{
			System.Reflection.PropertyInfo[] properties = agent.GetType().GetProperties(
				 BindingFlags.Instance | BindingFlags.Public | BindingFlags.FlattenHierarchy );

			foreach ( System.Reflection.PropertyInfo propInfo in properties )
			{
				// if it's a read-only property, then do not serialize
				bool hasDesignerVisibility = propInfo.CanWrite;

				if ( hasDesignerVisibility == true )
				{
					// find out if this property has the appropriate attribute settings
					foreach ( object attribute in propInfo.GetCustomAttributes( true ) )
					{
						BrowsableAttribute browsableAttribute = attribute as BrowsableAttribute;
						if ( browsableAttribute != null ) 
						{
							hasDesignerVisibility = browsableAttribute.Browsable;
							break;
						}
					}
				}

				if ( hasDesignerVisibility == true )
				{
					// Properties with no attribute of the same name keep the values the agent was
					// constructed with.
					if ( componentInfo.Attributes.GetNamedItem( propInfo.Name ) != null )
					{
						string valueToSet = componentInfo.Attributes.GetNamedItem( propInfo.Name ).Value;

						// Enums are parsed from their names, such as Machine. Other types go
						// through Convert.ChangeType with the current culture, so values read back
						// as written when both directions run under the same culture. A value that
						// cannot be converted throws and ends the deserialization.
						propInfo.SetValue( agent, propInfo.PropertyType.IsEnum ? Enum.Parse( propInfo.PropertyType, valueToSet ) : Convert.ChangeType( valueToSet, propInfo.PropertyType, Thread.CurrentThread.CurrentCulture ), null );
					}
				}
			}

			// Each SubAgents/Component node's OuterXml goes through DeSerialize again, and the
			// result is added to the composite in document order.
			if ( IsCompositeAgent( agent ) )
			{
				XmlNodeList subAgents = componentInfo.SelectNodes( "child::SubAgents/Component" );

				if ( subAgents != null )
				{
					foreach ( XmlNode classDescriptor in subAgents )
					{
						((CompositeAgent)agent).AddAgent( DeSerialize( classDescriptor.OuterXml ) );
					}
				}
			}
		}

		private static bool IsCompositeAgent( IAgent agent )
		{
			return agent.GetType().FullName == typeof( CompositeAgent ).FullName;
		}
	}
}
