using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Drawing2D;

namespace Syncfusion.Windows.Forms.Tools
{
	/// <summary>
	/// Represents a utility class, containing tabbing helper routines.
	/// </summary>
	public class TabUtils
	{
		/// <summary>
		/// Applies transform to transform from normal atlignment to any alignment.
		/// </summary>
		/// <param name="g">the graphics object to transform</param>
		/// <param name="align">the desired alignment</param>
		/// <param name="rect">the rectangle to be transformed</param>
		/// <param name="apply">whether or not to apply</param>
		/// <returns></returns>
		public static RectangleF ApplyTransform(Graphics g, TabAlignment align, RectangleF rect, bool apply )
		{
			if( align == TabAlignment.Top )
			{
				return rect;
			}

			PointF [] points = new PointF[2];
			Matrix m = null;
			switch(align)
			{
				case TabAlignment.Left :
				{
					if(apply)
					{
						// Rotating 90° then mirroring horizontally maps the top-aligned layout
						// onto the left edge; the reverse order is used below to undo it.
						g.RotateTransform(90);
						g.ScaleTransform(-1,1,MatrixOrder.Append );
						// apply to our points
						points[0].X = rect.Left;
						points[0].Y = rect.Top;
						// Right and Bottom are reduced by one so the corners are inclusive pixel
						// positions, giving back the original size after the +1 below.
						points[1].X = rect.Right-1;
						points[1].Y = rect.Bottom-1;
					}
					else
					{
						g.ScaleTransform(-1,1);
						g.RotateTransform(-90,MatrixOrder.Append );
						// apply to our points
						points[0].X = rect.Left;
						points[0].Y = rect.Top;
						points[1].X = rect.Right-1;
						points[1].Y = rect.Bottom-1;
					}
					break;
				}
				case TabAlignment.Right :
				{
					if( apply )
					{
						// The corners are picked so that after rotation points[0] is the top-left
						// and the resulting width and height stay positive.
						g.RotateTransform(270);
						points[0].X = rect.Right-1;
						points[0].Y = rect.Top;
						points[1].X = rect.Left;
						points[1].Y = rect.Bottom-1;
					}
					else
					{
						g.RotateTransform(-270);
						points[0].X = rect.Left;
						points[0].Y = rect.Bottom-1;
						points[1].X = rect.Right-1;
						points[1].Y = rect.Top;
					}
					break;
				}
				case TabAlignment.Bottom :
				{
					if(apply)
					{
						// Flipping vertically turns a top strip into a bottom one; the flip undoes
						// itself, so both branches are identical.
						g.ScaleTransform(1,-1);
						points[0].X = rect.Left;
						points[0].Y = rect.Bottom-1;
						points[1].X = rect.Right-1;
						points[1].Y = rect.Top;
					}
					else
					{
						g.ScaleTransform(1,-1);
						points[0].X = rect.Left;
						points[0].Y = rect.Bottom-1;
						points[1].X = rect.Right-1;
						points[1].Y = rect.Top;
					}
					break;
				}
			}

			// The transform is only used to map the rectangle and is cleared from g afterwards, so
			// drawing is left untransformed.
			m = g.Transform;
			g.ResetTransform();
			m.TransformPoints(points);

			points[0] = Point.Round(points[0] );
			points[1] = Point.Round(points[1] );

			return new RectangleF(points[0].X,points[0].Y,
				points[1].X - points[0].X+1,points[1].Y-points[0].Y+1);
		}
	}
}
