/*
 * Adds a private helper to the nested 3D element type that flattens a model tree into its geometry
 * leaves, walking groups depth-first in child order.
 */
#pragma warning disable CS1591

namespace ECU3dViewControl {
    using System.Collections.Generic;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Markup;
    using System.Windows.Media.Media3D;
    
    
    public partial class UserControl1 : System.Windows.Controls.UserControl, System.Windows.Markup.IComponentConnector {
        public class ModelBase : UIElement3D {
            private static IEnumerable<GeometryModel3D> EnumerateGeometry(Model3D model) {
                GeometryModel3D geometry = model as GeometryModel3D;
                if (geometry != null) {
                    yield return geometry;
                    // A geometry model has no children to walk, so enumeration ends after yielding
                    // it.
                    yield break;
                }

                Model3DGroup group = model as Model3DGroup;
                // Null input, or any model that is neither geometry nor a group (a light, for
                // example), yields nothing.
                if (group == null)
                    yield break;

                foreach (Model3D child in group.Children) {
                    // Recursing here yields a nested group's geometry in place, with one extra
                    // iterator per level of nesting.
                    foreach (GeometryModel3D childGeometry in EnumerateGeometry(child)) {
                        yield return childGeometry;
                    }
                }
            }
        }
    }
}
