// MetaDataTableValidator is internal; the first commit's tests (010 src/Tests) build into Sage.Business.CRE.Tests.
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Sage.Business.CRE.Tests")]
