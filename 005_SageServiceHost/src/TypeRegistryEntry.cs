/*
 * Holds one way to create an object, either a TypeFactory or a parameterless delegate, together
 * with an IsPublic flag that defaults to true. The constructors that take type, assembly and url
 * wrap a TypeReader marked "remote" in a TypeFactory. CreateInstance uses the factory when the
 * entry was built with one and otherwise invokes the delegate.
 */
using System;
using Sage.Activation;

namespace Sage.ServiceHost
{
	internal class TypeRegistryEntry
	{
		private enum CreationType : byte
		{
			None	 = 0,
			Factory  = 1,
			Delegate = 2
		}
			
		public delegate object CreateInstanceDelegate();

		public TypeRegistryEntry( CreateInstanceDelegate createInstanceHandler, bool isPublic )
		{   
			_entryType = CreationType.Delegate;
			_isPublic = isPublic;
			_createInstanceHandler = createInstanceHandler;
		}

		public TypeRegistryEntry( CreateInstanceDelegate createInstanceHandler ) : this( createInstanceHandler, true )
		{ }

		public TypeRegistryEntry( TypeFactory factory, bool isPublic )
		{
			_entryType = CreationType.Factory;
			_isPublic = isPublic;
			_factory = factory;
		}

		public TypeRegistryEntry( TypeFactory factory ) : this( factory, true )
		{ }

		public TypeRegistryEntry( string type, string assembly, string url, bool isPublic ):
							 this( new TypeFactory( new TypeReader( type, assembly, string.Empty, url, "remote" ) ), isPublic )
		{ }

		public TypeRegistryEntry( string type, string assembly, string url ) : this( type, assembly, url, true )
		{ }

		public bool IsPublic
		{ 
			get { return _isPublic; } 
		}

		public object CreateInstance()
		{
			object returnValue = null;

			// Every non-factory entry goes to the delegate. If a null delegate was supplied,
			// invoking it throws NullReferenceException.
			if( CreationType.Factory == _entryType )
				returnValue = _factory.GetObject();
			else
				returnValue = _createInstanceHandler();

			return returnValue;
		}


		private CreationType _entryType;
		private bool _isPublic;
		private CreateInstanceDelegate _createInstanceHandler;
		private TypeFactory _factory;
	}
}
