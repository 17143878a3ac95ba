/*
 * Loads a Wavefront .obj model into a WPF 3D element and controls how it is oriented and shaded.
 * At construction the file is parsed by the toolkit's OBJ reader, and every geometry's parsed
 * front and back materials are recorded. A two-stage transform places the model: a quaternion
 * rotation, then an adjustment matrix, each replaceable on its own. Afterwards, whenever a
 * material setting changes, every geometry's materials are rebuilt from those recorded originals,
 * either as a shared front/back override pair or as brightened copies.
 */
using HelixToolkit.Wpf;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Media3D;

namespace ECU3dViewControl
{
    public partial class UserControl1 : System.Windows.Controls.UserControl
    {

        /// <summary>
        /// A 3D model (.obj) with a rotation followed by an adjustment transform,
        /// exposed as a UIElement3D so it renders through the viewport's own camera.
        /// Materials can be replaced by a front/back override or brightened.
        /// </summary>
        public class ModelBase : UIElement3D
        {
            // Material overrides: when set, these replace the parsed object's
            // materials outright.
            private Material frontOverride = null;
            private Material backOverride = null;
            /// <summary>
            /// Exponent for the solid-color curve in BrightenChannel; 1.0 leaves colors unchanged,
            /// and SetBrightness never lets it drop below 0.1.
            /// </summary>
            private double brightness = 1.0;
            /// <summary>
            /// Emissive strength for textured materials; 0 adds no emissive layer, and values above
            /// 1 act as 1.
            /// </summary>
            private double textureBoost = 0.0;

            /// <summary>
            /// These are kept as fields and mutated in place, so Rotate and SetAdjustment change
            /// the live transform without rebuilding the group.
            /// </summary>
            private readonly QuaternionRotation3D rotationTransform = new QuaternionRotation3D(Quaternion.Identity);
            private readonly MatrixTransform3D adjustmentTransform = new MatrixTransform3D(Matrix3D.Identity);

            // Each geometry's originally parsed front/back materials, restored when
            // overrides are cleared.
            private readonly Dictionary<GeometryModel3D, Tuple<Material, Material>> originalMaterials = new Dictionary<GeometryModel3D, Tuple<Material, Material>>();


            /// <summary>
            /// Throws whatever File.ReadAllText or the reader throws when the path is missing or
            /// unreadable.
            /// </summary>
            public ModelBase(string path)
            {
                System.Windows.Media.Media3D.Model3D model = ReadModelFile(path);
                // A frozen model cannot have its materials reassigned later, so a mutable clone is
                // used instead.
                if (model.IsFrozen)
                {
                    model = model.Clone();
                }
                Visual3DModel = model;

                // Recorded once, so brightness and override changes always start from the parsed
                // materials instead of compounding earlier results.
                foreach (GeometryModel3D g in EnumerateGeometry(model))
                {
                    originalMaterials[g] = Tuple.Create(g.Material, g.BackMaterial);
                }

                // Children of a Transform3DGroup apply in order, so the model is first turned by
                // the quaternion and then by the adjustment matrix in world space.
                Transform3DGroup gr = new Transform3DGroup();
                gr.Children.Add(new RotateTransform3D(rotationTransform));
                gr.Children.Add(adjustmentTransform);
                Transform = gr;
            }

            /// <summary>
            /// Captures the rest of each map_Kd line in the .obj text, one match per line because
            /// of Multiline.
            /// </summary>
            private static readonly Regex mtlReferencePattern = new Regex(
                @"^\s*map_Kd\s+(.+)$", RegexOptions.Multiline | RegexOptions.Compiled);

            private static Model3DGroup ReadModelFile(string path)
            {
                string fullPath = Path.GetFullPath(path);
                string textureDirectory = Path.GetDirectoryName(fullPath) ?? string.Empty;

                // The reader resolves texture file names against the model's own folder, and parts
                // without a material get the grey default.
                ModelReader reader = new ObjReader(null);
                reader.DefaultMaterial = CreateMaterial(Color.FromRgb(180, 180, 180), specularPower: 40);
                reader.TexturePath = textureDirectory;
                string obj = File.ReadAllText(fullPath);

                // If none of the referenced files exists beside the model, fall back to
                // a .mtl file with the model's own name.
                List<string> references = mtlReferencePattern
                    .Matches(obj)
                    .Cast<Match>()
                    .Select(m => m.Groups[1].Value.Trim().Trim('"'))
                    .ToList();
                // An empty reference list also counts as none existing, so a model with no map_Kd
                // lines still picks up a same-named .mtl.
                if (!references.Any(name => File.Exists(Path.Combine(textureDirectory, name))))
                {
                    string mtlCompanion = Path.ChangeExtension(fullPath, ".mtl");
                    if (File.Exists(mtlCompanion))
                    {
                        // The stale map_Kd lines are removed, and an mtllib line is put first so
                        // the reader loads the companion before any face uses its materials.
                        obj = mtlReferencePattern.Replace(obj, string.Empty);
                        obj = "mtllib " + Path.GetFileName(mtlCompanion) + "\n" + obj;
                    }
                }

                // The edited text, not the file on disk, is what gets parsed.
                using (MemoryStream stream = new MemoryStream(Encoding.UTF8.GetBytes(obj)))
                {
                    return reader.Read(stream);
                }
            }

            /// <summary>
            /// Replaces the whole rotation rather than adding to it.
            /// </summary>
            public void Rotate(Quaternion q)
            {
                rotationTransform.Quaternion = q;
            }

            /// <summary>
            /// Replaces the adjustment stage; it acts after the rotation.
            /// </summary>
            public void SetAdjustment(Matrix3D m)
            {
                adjustmentTransform.Matrix = m;
            }

            /// <summary>
            /// Replaces the parsed object's materials with a single shared front/back
            /// override pair (or, with a null front, restores each object's own
            /// materials).
            /// </summary>
            public void SetMaterialOverride(Material front, Material back)
            {
                frontOverride = front;
                backOverride = back;
                RefreshMaterials();
            }

            /// <summary>
            /// Live material tuning: a brightness exponent for solid colors and an
            /// emissive boost for textured materials, applied from the originals.
            /// </summary>
            public void SetBrightness(double brightness, double textureBoost)
            {
                // Brightness is floored at 0.1 and the boost at 0, so a call with 0 and -1 gives
                // an exponent of 0.1 and no emissive layer.
                this.brightness = Math.Max(0.1, brightness);
                this.textureBoost = Math.Max(0.0, textureBoost);
                RefreshMaterials();
            }

            private void RefreshMaterials()
            {
                // Built fresh each refresh, so geometries that shared one parsed material end up
                // sharing one converted material.
                Dictionary<Material, Material> converted = new Dictionary<Material, Material>();
                foreach (KeyValuePair<GeometryModel3D, Tuple<Material, Material>> kvp in originalMaterials)
                {
                    GeometryModel3D gm = kvp.Key;
                    // A non-null front override wins over brightness entirely; the back override
                    // may be null, which leaves back faces without a material.
                    if (frontOverride != null)
                    {
                        gm.Material = frontOverride;
                        gm.BackMaterial = backOverride;
                    }
                    else
                    {
                        gm.Material = ApplyBrightness(kvp.Value.Item1, converted);
                        gm.BackMaterial = ApplyBrightness(kvp.Value.Item2, converted);
                    }
                }
            }

            /// <summary>
            /// Returns the input itself at neutral settings, a cached conversion when this refresh
            /// has already seen it, or a newly built and, where possible, frozen copy.
            /// </summary>
            private Material ApplyBrightness(Material m, Dictionary<Material, Material> cache)
            {
                if (m == null)
                {
                    return null;
                }
                // Neutral settings skip conversion, so the original instances are reassigned
                // unchanged.
                if (brightness == 1.0 && textureBoost == 0.0)
                {
                    return m;
                }
                Material r;
                if (cache.TryGetValue(m, out r))
                {
                    return r;
                }
                r = BuildBrightenedMaterial(m, cache);
                // Freezing lets the result be shared across geometries without further change
                // notifications.
                if (r.CanFreeze)
                {
                    r.Freeze();
                }
                cache[m] = r;
                return r;
            }

            /// <summary>
            /// Groups are rebuilt child by child through ApplyBrightness, so nested materials also
            /// use the cache.
            /// </summary>
            private Material BuildBrightenedMaterial(Material m, Dictionary<Material, Material> c)
            {
                MaterialGroup mg = m as MaterialGroup;
                if (mg != null)
                {
                    MaterialGroup out_ = new MaterialGroup();
                    foreach (Material child in mg.Children)
                    {
                        out_.Children.Add(ApplyBrightness(child, c));
                    }
                    return out_;
                }
                DiffuseMaterial dm = m as DiffuseMaterial;
                if (dm == null)
                {
                    // Specular/emissive/etc. - nothing to tune.
                    return m;
                }
                // Solid colors are remapped per channel while brush opacity, material Color and
                // AmbientColor are carried over.
                SolidColorBrush scb = dm.Brush as SolidColorBrush;
                if (scb != null)
                {
                    SolidColorBrush nb = new SolidColorBrush(BrightenColor(scb.Color));
                    // The new brush is built from a color only, so opacity has to be copied
                    // separately.
                    nb.Opacity = scb.Opacity;
                    return new DiffuseMaterial(nb)
                    {
                        Color = dm.Color,
                        AmbientColor = dm.AmbientColor,
                    };
                }
                // A texture with no boost, or any other brush type, falls through and is returned
                // as is.
                if (dm.Brush != null && textureBoost > 0.0)
                {
                    // Textured material: add the texture again as an emissive layer.
                    byte lk = (byte)(Math.Min(1.0, textureBoost) * 255.0);
                    // The original textured material stays as the first layer, and the same brush
                    // is added as emissive light tinted a uniform grey: a boost of 0.5 gives 127
                    // on each channel.
                    MaterialGroup headlamped = new MaterialGroup();
                    Material photometric = dm;
                    headlamped.Children.Add(photometric);
                    headlamped.Children.Add(new EmissiveMaterial(dm.Brush) { Color = Color.FromRgb(lk, lk, lk) });
                    return headlamped;
                }
                return m;
            }

            /// <summary>
            /// Alpha is kept as is; only R, G and B go through the curve.
            /// </summary>
            private Color BrightenColor(Color c)
            {
                Func<byte, byte> ch = v => BrightenChannel(v);
                return Color.FromArgb(c.A, ch(c.R), ch(c.G), ch(c.B));
            }

            /// <summary>
            /// The diffuse layer carries the color and the specular layer adds a fixed grey
            /// highlight of the given sharpness.
            /// </summary>
            public static Material CreateMaterial(Color color, double specularPower = 40)
            {
                MaterialGroup group = new MaterialGroup
                {
                    Children = {
                        new DiffuseMaterial(new SolidColorBrush(color)),
                        new SpecularMaterial(new SolidColorBrush(Color.FromRgb(112, 112, 112)), specularPower),
                    }
                };
                // Frozen so one instance can be assigned to many geometries.
                group.Freeze();
                return group;
            }

            /// <summary>
            /// Walks the model tree depth-first; anything that is neither a geometry nor a group,
            /// such as a light, yields nothing.
            /// </summary>
            private static IEnumerable<GeometryModel3D> EnumerateGeometry(System.Windows.Media.Media3D.Model3D m)
            {
                GeometryModel3D geometry = m as GeometryModel3D;
                if (geometry != null)
                {
                    yield return geometry;
                    yield break;
                }
                Model3DGroup group = m as Model3DGroup;
                if (group == null)
                {
                    yield break;
                }
                foreach (System.Windows.Media.Media3D.Model3D child in group.Children)
                {
                    foreach (GeometryModel3D g in EnumerateGeometry(child))
                    {
                        yield return g;
                    }
                }
            }

            /// <summary>
            /// Computes 255 × (1 − (1 − v/255)^brightness), which fixes 0 and 255 and lifts
            /// midtones when brightness &gt; 1: at 2.2, a channel of 128 becomes 200.
            /// </summary>
            private byte BrightenChannel(byte v)
            {
                return (byte)Math.Round(255.0 * (1.0 - Math.Pow(1.0 - v / 255.0, brightness)));
            }
        }
    }
}
