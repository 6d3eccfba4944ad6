[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Sage.Data.CRE.StoredProcedures.Tests")]
