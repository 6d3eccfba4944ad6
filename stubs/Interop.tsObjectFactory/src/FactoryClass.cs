// Stand-in for Interop.tsObjectFactory.FactoryClass (the object factory COM server): creates an
// object by its ProgID. With no COM here, the ProgID names a class of a loaded assembly marked
// [ProgId] (the stand-ins of the COM servers); an unknown ProgID fails as COM does ("class not
// registered"). DeveloperID is kept as given; nothing is checked against it.
using System;
using System.Runtime.InteropServices;

namespace Interop.tsObjectFactory
{
    public class FactoryClass
    {
        private const int REGDB_E_CLASSNOTREG = unchecked((int)0x80040154);

        public string DeveloperID { get; set; }

        public object CreateObject(string progId)
        {
            foreach (var assembly in AppDomain.CurrentDomain.GetAssemblies())
            {
                Type[] types;
                try
                {
                    types = assembly.GetTypes();
                }
                catch (System.Reflection.ReflectionTypeLoadException e)
                {
                    types = e.Types;
                }
                foreach (Type type in types)
                {
                    if (type == null || type.IsAbstract)
                        continue;
                    var progIdAttribute = (ProgIdAttribute)Attribute.GetCustomAttribute(type, typeof(ProgIdAttribute), false);
                    if (progIdAttribute != null && string.Equals(progIdAttribute.Value, progId, StringComparison.OrdinalIgnoreCase))
                        return Activator.CreateInstance(type);
                }
            }
            throw new COMException("Class not registered: " + progId, REGDB_E_CLASSNOTREG);
        }
    }
}
