using System;
using Sage.Activation;

namespace Sage.AOF
{ 
    /// <summary>
	/// Encapsulates the serializable fields corresponding to a service object that can be created by a .NET <see cref="ServiceFactory"/>.
    /// </summary>
	public class ServiceInfoSet
	{
        #region Constructors
        /// <summary>
        /// Constructs an instance describing a .NET object for which the initial state data is located on disk.
        /// </summary>
        /// <param name="name">A human-readable name used to identify the service. This is presented in the user interface.</param>
        /// <param name="assembly">The name of the .NET assembly from which service requests are handled.</param>
		/// <param name="type">The fully-qualified name identifying the .NET type supporting a service.</param>
        /// <param name="codeBase">The remote class loading path.</param>
        /// <remarks>
        /// The assembly name contains the unique attributes of that assembly. For instance, the culture or the assembly version number.
        /// An example of the assembly name might be:
        /// <para>Sage.AOF, Version=6.0.0.0, Culture=neutral, PublicKeyToken=31fe45c32698da7d</para>
        /// </remarks>
        public ServiceInfoSet (string name, string assembly, string type, string codeBase)
        {
            _name = name;
            _assembly = assembly;
            _type = type;
            _codeBase = codeBase;
        }
		/// <summary>
		/// Constructs an instance describing a .NET object for which the initial state data is <b>not</b> located on disk.
		/// </summary>
		/// <param name="name">A human-readable name used to identify the service. This is presented in the user interface.</param>
		/// <param name="uri">The Endpoint of the .NET remote object from which service requests are handled.</param>
		/// <param name="channel">The well-known .NET remoting channel type.</param>
        public ServiceInfoSet (string name, string uri, string channel)
		{
			// URI-based description. The uri and channel are stored, but CreateService does not
			// use them.
			_name = name;
			_uri = uri;
			_channel = channel;
		}
        #endregion

        #region Properties
		public string Name
		{
			get { return _name; }
		}
        #endregion

        #region Public Methods
		public IService CreateService()
		{
			IService service = null;

            // Null is returned whenever the description has no assembly.
            if (_assembly != null)
            {
                if (_codeBase == null)
                {
                    service = (IService)TypeFactory.CreateDotNetComponent(_assembly, _type);
                }
                else
                {
                    service = (IService)TypeFactory.CreateDotNetComponent(_assembly, _type, _codeBase);
                }
            }
			return service;
		}
        #endregion
        
        #region Fields
        private readonly string _name;
        private readonly string _assembly;
        private readonly string _type;
        private readonly string _codeBase;
		private readonly string _uri;
		private readonly string _channel;
        #endregion
    }
}
