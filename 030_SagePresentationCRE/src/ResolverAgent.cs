using Sage.AOF;
using System.ComponentModel;

namespace Sage.Presentation.CRE
{
	/// <summary>
	/// Handles the resolution of files for the executable.
	/// </summary>
	public class ResolverAgent : Agent
	{
		public const string ResolverKey = "Resolver";

        private CompositeAgent validationAgents;
        private ResolverCollection resolvers;

		/// <summary>
		/// Initializes a new instance of the ResolverAgent class.
		/// </summary>
		public ResolverAgent() : base()
		{
            validationAgents = new CompositeAgent();
            resolvers = new ResolverCollection();
		}

		#region Properties
        /// <summary>
        /// Gets a value indicating the validation agents that will run after a resolver has resolved.
        /// </summary>
        /// <value>An object implementing <see cref="ICompositeAgent"/> that contains any number of validation agents.</value>
        [Browsable(false)]
        public CompositeAgent ValidationAgents
        {
             get { return validationAgents; }
        }
        
		/// <summary>
		/// Gets a collection of <see cref="TableSetResolver"/>s to be resolved when this agent is activated.
		/// </summary>
		/// <value>A <see cref="ResolverCollection"/> indicating the resolvers to be used when this agent is activated.</value>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public ResolverCollection Resolvers
		{
			get { return resolvers; }
		}
		#endregion

		#region Method Overrides
		protected override void OnActivate()
		{
			// One working set is shared across all resolvers, so each resolved resolver overwrites
			// the ResolverKey entry before its validation agents run.
			WorkingSet workingSet = new WorkingSet();

			foreach (TableSetResolver resolver in resolvers)
			{
				resolver.Resolve();

				switch (resolver.Status)
				{
					case ResolveStatus.Resolved:
						// Validation agents read the resolver under ResolverKey, so it must be
						// stored before Activate is called.
						workingSet.SetValue(ResolverKey, resolver);
                        ValidationAgents.Activate(workingSet);
						break;

					// Optional resolvers that fail or find nothing are skipped silently and the
					// loop continues with the next resolver.
					case ResolveStatus.Error:
						if (!resolver.Optional)
							throw new ResolveErrorException(resolver);
						break;

					case ResolveStatus.NotAvailable:
						if (!resolver.Optional)
							throw new TableSetNotAvailableException(resolver);
						break;

					// A cancel always ends the whole run, even for optional resolvers, and later
					// resolvers are never resolved.
					case ResolveStatus.Cancelled:
						throw new ResolveCancelException();

					case ResolveStatus.BypassResolved:
						break;
				}
			}
		}
		#endregion
    }
}
