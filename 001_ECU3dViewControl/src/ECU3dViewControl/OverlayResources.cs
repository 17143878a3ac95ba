/*
 * Builds the 2D vehicle outlines that are drawn over the 3D view for one vehicle type and one view
 * face. Get opens a DrawingContext on a new DrawingGroup and hands it to DrawCar or DrawMotorbike,
 * which choose shapes by face. When asked, it then adds the dashed drag set-up marks on top.
 * Shapes are painted in call order, so a later shape covers an earlier one wherever they overlap.
 * The Frozen helpers and Polygon return frozen objects, which can no longer be modified.
 */
using System.Windows;
using System.Windows.Media;

namespace ECU3dViewControl
{
    public partial class UserControl1
    {
        /// <summary>
        /// The vehicle overlay drawings: a few shapes per face, centred on the origin, about
        /// 100 units long. Top has the nose up (-y), Side the nose right (+x) with the wheels
        /// down, Front and Back stand upright.
        /// </summary>
        private static partial class OverlayResources
        {
            /// <summary>
            /// Returns a new solid brush that is already frozen, so one instance can be reused by
            /// every drawing without being changed.
            /// </summary>
            internal static Brush Frozen(Color color)
            {
                SolidColorBrush brush = new SolidColorBrush(color);
                brush.Freeze();
                return brush;
            }

            /// <summary>
            /// Freezes the given pen in place and returns the same instance, so a pen can be built
            /// with an initializer and frozen in a single expression.
            /// </summary>
            internal static Pen Frozen(Pen pen)
            {
                pen.Freeze();
                return pen;
            }

            /// <summary>
            /// A new drawing on each call: the caller sets its Transform and freezes it.
            /// With dragSetup, the dashed marks of the drag set-up are drawn over it.
            /// </summary>
            internal static DrawingGroup Get(VehicleType vehicle, ViewFace face, bool dragSetup)
            {
                DrawingGroup group = new DrawingGroup();
                // Shapes drawn through the context are written into the group when the using block
                // disposes it.
                using (DrawingContext dc = group.Open())
                {
                    // Any vehicle type other than Car gets the motorbike drawing.
                    if (vehicle == VehicleType.Car)
                    {
                        DrawCar(dc, face);
                    }
                    else
                    {
                        DrawMotorbike(dc, face);
                    }
                    // The marks come after the vehicle, so they stay visible over it.
                    if (dragSetup)
                    {
                        // The turning circle and the two axes the drag strips turn about.
                        dc.DrawEllipse(null, dashedPen, new Point(0, 0), 60, 60);
                        // The axes run out to 64, four units past the radius-60 circle on each
                        // side, so their ends show outside it.
                        dc.DrawLine(dashedPen, new Point(-64, 0), new Point(64, 0));
                        dc.DrawLine(dashedPen, new Point(0, -64), new Point(0, 64));
                    }
                }
                return group;
            }

            private static void DrawCar(DrawingContext dc, ViewFace face)
            {
                switch (face)
                {
                    case ViewFace.Top:
                        // The wheels are painted before the body. A wheel at x = -28 is 6 wide and
                        // ends at -22, exactly on the body's left edge, so each wheel sticks out
                        // beside the body.
                        foreach (double x in new[] { -28.0, 22.0 })
                        {
                            dc.DrawRectangle(blackBrush, null, new Rect(x, -40, 6, 16));
                            dc.DrawRectangle(blackBrush, null, new Rect(x, 24, 6, 16));
                        }
                        // The body spans y from -50 to 50, so the nose is at the top, where the
                        // two lamps at y = -46 sit.
                        dc.DrawRoundedRectangle(accentRedBrush, outlinePen, new Rect(-22, -50, 44, 100), 10, 10);
                        dc.DrawRectangle(slateBrush, lightPen, new Rect(-17, -24, 34, 14));
                        dc.DrawRectangle(darkRedBrush, outlinePen, new Rect(-17, -10, 34, 30));
                        dc.DrawRectangle(slateBrush, lightPen, new Rect(-15, 20, 30, 10));
                        dc.DrawEllipse(ivoryBrush, null, new Point(-14, -46), 4, 2);
                        dc.DrawEllipse(ivoryBrush, null, new Point(14, -46), 4, 2);
                        break;
                    case ViewFace.Side:
                        // The cabin trapezoid runs from y = -26 down to -8, where the body's top
                        // edge starts, so it rests on the roof line. The window polygon is inset a
                        // few units inside it.
                        dc.DrawGeometry(darkRedBrush, outlinePen, Polygon(-30, -8, -18, -26, 16, -26, 30, -8));
                        dc.DrawGeometry(slateBrush, lightPen, Polygon(-25, -10, -16, -23, 14, -23, 25, -10));
                        dc.DrawRoundedRectangle(accentRedBrush, outlinePen, new Rect(-50, -8, 100, 22), 6, 6);
                        // The white lamp sits at the nose (x 45 to 49), and the orange lamp at the
                        // tail (x -49 to -45).
                        dc.DrawRectangle(ivoryBrush, null, new Rect(45, -4, 4, 5));
                        dc.DrawRectangle(orangeBrush, null, new Rect(-49, -4, 4, 5));
                        // The wheels are painted after the body and centred on y = 14, the body's
                        // lower edge, so their upper halves cover it.
                        foreach (double x in new[] { -30.0, 30.0 })
                        {
                            dc.DrawEllipse(blackBrush, null, new Point(x, 14), 11, 11);
                            dc.DrawEllipse(greyBrush, null, new Point(x, 14), 5, 5);
                        }
                        break;
                    // Reached for every face other than Top and Side. The front flag picks the
                    // lamp colour, and whether a grille or a plate is drawn.
                    default:
                        bool front = face == ViewFace.Front;
                        // The tyres (y 14 to 24) are drawn first. The body, which ends at y = 16,
                        // then covers their tops.
                        dc.DrawRectangle(blackBrush, null, new Rect(-24, 14, 8, 10));
                        dc.DrawRectangle(blackBrush, null, new Rect(16, 14, 8, 10));
                        dc.DrawGeometry(darkRedBrush, outlinePen, Polygon(-19, -4, -14, -24, 14, -24, 19, -4));
                        dc.DrawGeometry(slateBrush, lightPen, Polygon(-16, -6, -12, -21, 12, -21, 16, -6));
                        dc.DrawRoundedRectangle(accentRedBrush, outlinePen, new Rect(-25, -4, 50, 20), 4, 4);
                        Brush lamp = front ? ivoryBrush : orangeBrush;
                        dc.DrawEllipse(lamp, null, new Point(-17, 3), 4, 3);
                        dc.DrawEllipse(lamp, null, new Point(17, 3), 4, 3);
                        if (front)
                        {
                            dc.DrawRectangle(charcoalBrush, null, new Rect(-8, 1, 16, 7));
                        }
                        else
                        {
                            dc.DrawRectangle(ivoryBrush, outlinePen, new Rect(-7, 6, 14, 5));
                        }
                        break;
                }
            }

            private static void DrawMotorbike(DrawingContext dc, ViewFace face)
            {
                switch (face)
                {
                    case ViewFace.Top:
                        dc.DrawRectangle(darkGreyBrush, null, new Rect(-3, -50, 6, 22));
                        dc.DrawRectangle(darkGreyBrush, null, new Rect(-4, 28, 8, 22));
                        dc.DrawRoundedRectangle(accentRedBrush, outlinePen, new Rect(-9, -28, 18, 56), 8, 8);
                        dc.DrawRectangle(charcoalBrush, null, new Rect(-7, 4, 14, 20));
                        dc.DrawLine(roundCapPen, new Point(-20, -30), new Point(20, -30));
                        dc.DrawEllipse(ivoryBrush, null, new Point(0, -36), 3, 3);
                        break;
                    case ViewFace.Side:
                        // The wheels go first, so the frame, fork and tank are painted over them.
                        foreach (double x in new[] { -32.0, 32.0 })
                        {
                            dc.DrawEllipse(darkGreyBrush, null, new Point(x, 16), 14, 14);
                            dc.DrawEllipse(greyBrush, null, new Point(x, 16), 5, 5);
                        }
                        dc.DrawGeometry(steelBrush, outlinePen, Polygon(-22, 0, 20, -4, 28, 12, -8, 14));
                        dc.DrawRectangle(greyBrush, null, new Rect(-36, 8, 24, 3));
                        // The fork runs from the front hub at (32, 16) up to (24, -16), and the
                        // next line continues it to the handlebar end.
                        dc.DrawLine(roundCapPen, new Point(32, 16), new Point(24, -16));
                        dc.DrawLine(roundCapPen, new Point(24, -16), new Point(17, -21));
                        dc.DrawEllipse(accentRedBrush, outlinePen, new Point(8, -6), 14, 7);
                        dc.DrawRectangle(charcoalBrush, null, new Rect(-26, -9, 22, 6));
                        dc.DrawEllipse(ivoryBrush, null, new Point(29, -10), 3, 3);
                        break;
                    default:
                        dc.DrawRectangle(darkGreyBrush, null, new Rect(-4, 4, 8, 26));
                        dc.DrawLine(roundCapPen, new Point(-6, -14), new Point(-4, 8));
                        dc.DrawLine(roundCapPen, new Point(6, -14), new Point(4, 8));
                        dc.DrawRoundedRectangle(accentRedBrush, outlinePen, new Rect(-10, -16, 20, 18), 5, 5);
                        dc.DrawLine(roundCapPen, new Point(-24, -18), new Point(24, -18));
                        // The lamp is white when seen from the front and orange for any other face
                        // reaching this branch.
                        dc.DrawEllipse(face == ViewFace.Front ? ivoryBrush : orangeBrush, null, new Point(0, -8), 4, 4);
                        break;
                }
            }

            // A closed, filled outline through the points (x0, y0, x1, y1, ...).
            private static Geometry Polygon(params double[] xy)
            {
                StreamGeometry geometry = new StreamGeometry();
                using (StreamGeometryContext context = geometry.Open())
                {
                    // The first pair starts the figure, and each later pair adds a straight
                    // segment. With isFilled and isClosed both true, the last point joins back to
                    // the first, so the four pairs of the car's side cabin make a closed
                    // trapezoid.
                    context.BeginFigure(new Point(xy[0], xy[1]), true, true);
                    for (int i = 2; i < xy.Length; i += 2)
                    {
                        context.LineTo(new Point(xy[i], xy[i + 1]), true, true);
                    }
                }
                // Once frozen, the geometry can no longer be modified.
                geometry.Freeze();
                return geometry;
            }
        }
    }
}
