/*
 * Builds nodes directly, without a FileSet, and checks volume IDs, that two UNC volumes are
 * unequal, and which nodes DirectoryNode.Add accepts.
 */
using System;
using NUnit.Framework;

namespace Sage.Data.File
{
	/// <summary>
	/// Summary description for DirectoryNodeTest.
	/// </summary>
	[TestFixture]
	public class TestNodes
	{
		[Test]
		public void Root() {
			VolumeNode n1 = new VolumeNode(@"c:\");
			Assert.AreEqual(@"c:", n1.ID);

			IFileSystemNode n2 = n1;
			// The same object reports c: through a VolumeNode reference but \ through
			// IFileSystemNode or DirectoryNode, so the reference's static type chooses the ID.
			Assert.AreEqual(@"\", n2.ID);

			DirectoryNode n3 = n1;
			Assert.AreEqual(@"\", n3.ID);
		}

		[Test]
		public void UncRoot() {
			VolumeNode n1 = new VolumeNode(@"\\machine\share\");
			VolumeNode n2 = new VolumeNode(@"\\machine2\share\");
			Assert.IsTrue(n1 != n2);
		}

		[Test]
		public void ImmediateChild() {
			DirectoryNode n1 = new DirectoryNode( @"c:\parent\" );
			DirectoryNode n2 = new DirectoryNode ( @"c:\parent\child\" );
			FileNode f3 = new FileNode ( @"c:\parent\child.txt" );

			n1.Add(n2);
			n1.Add(f3);
		}

		[Test]
		public void NoCommonBase() {
			DirectoryNode n1 = new DirectoryNode(@"c:\parent\");
			DirectoryNode n2 = new DirectoryNode(@"c:\other\child\");

			try {
				// c:\other\child\ does not lie under c:\parent\, so Add must throw
				// ArgumentException, whereas ImmediateChild shows that direct children are
				// accepted.
				n1.Add( n2 );
				Assert.Fail( "Successfully added directory without a common base." );
			} catch ( ArgumentException ) {
				// Successful
			}
		}

	}
}
