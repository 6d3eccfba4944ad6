/*
 * Maps a command group name and a database type to a command provider factory, loading the mapping
 * once from the XML files in a shared application data folder. The static constructor fills one
 * static table keyed by group name, whose values are tables keyed by database type that hold
 * DbCommandProviderFactory objects. Every instance reads that table under a lock on it. Each
 * instance is bound to one database type at construction, and Commands uses that type to pick an
 * entry within the requested group, while the reserved raw group name bypasses the table entirely.
 */
using System;
using System.Xml;
using System.Xml.XPath;
using System.IO;
using System.Collections;
using System.Globalization;

namespace Sage.Data.AOF
{
    /// <summary>
    /// Class encapsulating Database Command factory operations. 
    /// </summary>
    class DbCommandFactory : IDbCommandsFactory
    {
        #region Public Constructors

        /// <summary>
        /// Constructor 
        /// </summary>
        /// <param name="dbType">The database type</param>
        public DbCommandFactory(string dbType)
        {
            _dbType = dbType;
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Reports the reserved raw group as present even when no map file defines it; any other
        /// name is present only if a loaded map declared it, whatever database types that group
        /// lists.
        /// </summary>
        public bool Contains(string commandGroup)
        {
            bool commandGroupExists = false;
            if(commandGroup == _rawcommandGroup)
            {
                commandGroupExists = true;
            }
            else
            {
                lock (_commandGroups)
                {
                    commandGroupExists = _commandGroups.Contains(commandGroup);
                }
            }
            return commandGroupExists;
        }

        /// <summary>
        /// Commands: Returns an IDbCommands provider for a specific command group.
        /// </summary>
        /// <param name="commandGroup">The command group identified by the data access code.</param>
        /// <returns>Returns an IDbCommands interface</returns>
        public IDbCommands Commands(string commandGroup)
        {
            IDbCommands commands = null;

            // The raw group is checked first, so a map file declaring a group with the same name
            // is never consulted; a new RawCommandProvider is made on every call, regardless of
            // this factory's database type.
            if(commandGroup == _rawcommandGroup)
            {
                commands = new RawCommandProvider();
            }
            else
            {
                lock (_commandGroups)
                {
                    if (_commandGroups.Contains(commandGroup))
                    {
                        Hashtable grouping =
                            (Hashtable)_commandGroups[commandGroup];

                        // A group that exists but has no entry for this factory's database type
                        // leaves commands null, as an unknown group does, so callers get null
                        // rather than an exception.
                        if (grouping.Contains(_dbType))
                        {
                            commands =
                                ((DbCommandProviderFactory)
                                grouping[_dbType]).GetProvider;
                        }
                    }
                }
            }
            return commands;
        }


        #endregion

        #region Private Methods

        /// <summary>
        /// LoadDbCommandMap: initialize the command providers from the command map files.
        ///                  The method holds the lock on the command groups table while loading.
        /// </summary>
        private static void LoadDbCommandMap()
        {
            // Runs from the static constructor, and holding the lock keeps the table consistent
            // with the readers in Contains and Commands. A missing directory yields an empty file
            // list, which leaves only the raw group available.
            lock(_commandGroups)
            {
                foreach(string mapFile in Directory.Exists(CommandMapDirectory) ?
                    Directory.GetFiles(CommandMapDirectory, "*.xml") :
                    new string[0])
                {
                    XPathNavigator navCommandMap = LoadCommandMapFile(mapFile);

                    // Iterate over all command groups
                    XPathNodeIterator itCommandGroups = 
                        navCommandMap.Select("//CommandGroup");

                    while(itCommandGroups.MoveNext())
                    {
                        string commandGroupName = null;

                        // GetAttribute returns an empty string when the attribute is absent, so an
                        // unnamed group is stored under the empty key.
                        commandGroupName = 
                            commandGroupName = 
                                    itCommandGroups.Current.GetAttribute(
                                    "Name",
                                    String.Empty);

                        XPathNodeIterator itCommandsPerDbType =
                            itCommandGroups.Current.SelectChildren("DbType",
                                                                   String.Empty);

                        // The capacity comes from the count of DbType children; each
                        // ActivationInfo child beneath them adds one entry.
                        Hashtable commandsPerDbType = new Hashtable(itCommandsPerDbType.Count);

                        while(itCommandsPerDbType.MoveNext())
                        {
                            string dbType = itCommandsPerDbType.Current.GetAttribute(
                                "Name",
                                String.Empty);

                            XPathNodeIterator itComponentDeclaration =
                                itCommandsPerDbType.Current.SelectChildren(
                                    "ActivationInfo",
                                    String.Empty);

                            while(itComponentDeclaration.MoveNext())
                            {
                                string assembly =
                                    itComponentDeclaration.Current.GetAttribute(
                                        "Assembly",
                                        String.Empty);

                                string type =
                                    itComponentDeclaration.Current.GetAttribute(
                                        "Type",
                                        String.Empty);

                                string codeBase =
                                    itComponentDeclaration.Current.GetAttribute(
                                        "Codebase",
                                        String.Empty);

                                DbCommandProviderFactory providerFactory =
                                    new DbCommandProviderFactory(assembly,
                                                                 type,
                                                                 codeBase);

                                // Hashtable.Add throws on a duplicate key, so loading fails if one
                                // group has two ActivationInfo elements under the same database
                                // type, or two DbType elements with the same name.
                                commandsPerDbType.Add(dbType,providerFactory);
                            }
                        }
                        // The indexer replaces rather than throws, so when the same group name
                        // appears twice, in one file or across files, the one processed last wins.
                        _commandGroups[commandGroupName] = commandsPerDbType;
                    }
                }
            }
        }

        /// <summary>
        /// LoadCommandMapFile: reads a command map file without resolving external entities.
        /// </summary>
        private static XPathNavigator LoadCommandMapFile(string mapFile)
        {
            // DTDs are parsed, but with no resolver any external DTD or entity is not loaded from
            // disk or network.
            XmlReaderSettings settings = new XmlReaderSettings();
            settings.DtdProcessing = DtdProcessing.Parse;
            settings.XmlResolver = null;

            using (XmlReader reader = XmlReader.Create(mapFile, settings))
            {
                // XPathDocument reads the whole file into memory, so the navigator stays usable
                // after the reader is disposed at the end of the using block.
                return new XPathDocument(reader).CreateNavigator();
            }
        }

        #endregion

        #region Private Properties

        /// <summary>
        /// CommandMapDirectory: returns the directory containing the
        ///                      command maps xml files.
        /// </summary>
        private static string CommandMapDirectory
        {
                get
                {
                        // Produces {CommonApplicationData}\Sage\Data\CommandMaps with a fixed
                        // backslash separator, giving the same folder for every user of the
                        // machine.
                        return String.Format(
                                CultureInfo.CurrentCulture,
                                @"{0}\Sage\Data\CommandMaps",
                                Environment.GetFolderPath(
                                        System.Environment.SpecialFolder.CommonApplicationData));
                }
        }
		
		#endregion
	
        #region Private Store

        /// <summary>
        /// Selects which per-type entry Commands returns within a group; the Hashtable's default
        /// string equality is used, so the comparison is case-sensitive.
        /// </summary>
        private readonly string _dbType;

        // Static members - ****************************
        // The table of all command providers that is going to be populated
        // by the LoadDbCommandMap statically (on the static constructor).  
        private static readonly Hashtable _commandGroups;

        /// <summary>
        /// Runs once, before the first use of the type. An exception here, such as malformed XML or
        /// a duplicate key, surfaces as TypeInitializationException, and every later use of the
        /// type fails the same way.
        /// </summary>
        static DbCommandFactory()
        {
            _commandGroups = new Hashtable();
            LoadDbCommandMap();
        }

        /// <summary>
        /// Reserved group name that Contains and Commands recognise without any map file.
        /// </summary>
        public const string _rawcommandGroup = "RAW_DB_COMMANDS";
        
        #endregion

    } // End of DbCommandFactory
    // ****************************
}
