// Stand-in for the part of HelixToolkit.Wpf that ECU3dViewControl calls (no NuGet package of it
// is served here): ModelReader with DefaultMaterial, TexturePath and Read(Stream), and ObjReader,
// a Wavefront .obj reader. It reads v, vt, vn and f (v, v/vt, v//vn, v/vt/vn, negative indices;
// polygons become triangle fans), usemtl, and mtllib files found in TexturePath (newmtl, Kd, d,
// map_Kd as an image brush), and gives one GeometryModel3D per material, DefaultMaterial for
// faces that name none.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using System.Windows.Media.Media3D;
using System.Windows.Threading;

namespace HelixToolkit.Wpf
{
    /// <summary>Reads a 3D model from a stream.</summary>
    public abstract class ModelReader
    {
        protected ModelReader(Dispatcher dispatcher)
        {
            Dispatcher = dispatcher;
        }

        /// <summary>The dispatcher the model is meant for; may be null.</summary>
        public Dispatcher Dispatcher { get; }

        /// <summary>The material of faces that have none of their own.</summary>
        public Material DefaultMaterial { get; set; }

        /// <summary>The folder in which material libraries and textures are looked up.</summary>
        public string TexturePath { get; set; }

        public abstract Model3DGroup Read(Stream s);
    }

    /// <summary>Reads Wavefront .obj models.</summary>
    public class ObjReader : ModelReader
    {
        private readonly List<Point3D> positions = new List<Point3D>();
        private readonly List<Point> textureCoordinates = new List<Point>();
        private readonly List<Vector3D> normals = new List<Vector3D>();
        private readonly Dictionary<string, Material> materials = new Dictionary<string, Material>(StringComparer.Ordinal);
        private readonly Dictionary<string, MeshGeometry3D> meshes = new Dictionary<string, MeshGeometry3D>(StringComparer.Ordinal);
        private readonly List<string> meshOrder = new List<string>();

        public ObjReader(Dispatcher dispatcher = null) : base(dispatcher)
        {
        }

        public override Model3DGroup Read(Stream s)
        {
            positions.Clear();
            textureCoordinates.Clear();
            normals.Clear();
            materials.Clear();
            meshes.Clear();
            meshOrder.Clear();

            string currentMaterial = string.Empty;
            using (StreamReader reader = new StreamReader(s))
            {
                string line;
                while ((line = reader.ReadLine()) != null)
                {
                    string[] parts = Split(line);
                    if (parts.Length == 0)
                    {
                        continue;
                    }
                    switch (parts[0])
                    {
                        case "v":
                            positions.Add(new Point3D(Number(parts, 1), Number(parts, 2), Number(parts, 3)));
                            break;
                        case "vt":
                            // .obj counts v from the bottom of the image, WPF from the top.
                            textureCoordinates.Add(new Point(Number(parts, 1), 1 - Number(parts, 2)));
                            break;
                        case "vn":
                            normals.Add(new Vector3D(Number(parts, 1), Number(parts, 2), Number(parts, 3)));
                            break;
                        case "f":
                            AddFace(currentMaterial, parts);
                            break;
                        case "usemtl":
                            currentMaterial = Rest(line);
                            break;
                        case "mtllib":
                            ReadMaterialLibrary(Rest(line));
                            break;
                    }
                }
            }

            Model3DGroup group = new Model3DGroup();
            foreach (string name in meshOrder)
            {
                Material material;
                if (!materials.TryGetValue(name, out material))
                {
                    material = DefaultMaterial;
                }
                group.Children.Add(new GeometryModel3D(meshes[name], material) { BackMaterial = material });
            }
            return group;
        }

        private void AddFace(string material, string[] parts)
        {
            MeshGeometry3D mesh;
            if (!meshes.TryGetValue(material, out mesh))
            {
                mesh = new MeshGeometry3D();
                meshes[material] = mesh;
                meshOrder.Add(material);
            }

            int first = mesh.Positions.Count;
            for (int i = 1; i < parts.Length; i++)
            {
                string[] indexes = parts[i].Split('/');
                mesh.Positions.Add(positions[Index(indexes, 0, positions.Count)]);
                if (indexes.Length > 1 && indexes[1].Length > 0)
                {
                    mesh.TextureCoordinates.Add(textureCoordinates[Index(indexes, 1, textureCoordinates.Count)]);
                }
                if (indexes.Length > 2 && indexes[2].Length > 0)
                {
                    mesh.Normals.Add(normals[Index(indexes, 2, normals.Count)]);
                }
            }
            // A polygon of n corners becomes the fan (0, k, k + 1) for k = 1 .. n - 2.
            for (int k = first + 1; k + 1 < mesh.Positions.Count; k++)
            {
                mesh.TriangleIndices.Add(first);
                mesh.TriangleIndices.Add(k);
                mesh.TriangleIndices.Add(k + 1);
            }
        }

        private void ReadMaterialLibrary(string fileName)
        {
            string path = Path.Combine(TexturePath ?? string.Empty, fileName);
            if (!File.Exists(path))
            {
                return;
            }

            string name = null;
            Color diffuse = Colors.White;
            double opacity = 1;
            string texture = null;
            foreach (string line in File.ReadAllLines(path))
            {
                string[] parts = Split(line);
                if (parts.Length == 0)
                {
                    continue;
                }
                switch (parts[0])
                {
                    case "newmtl":
                        AddMaterial(name, diffuse, opacity, texture);
                        name = Rest(line);
                        diffuse = Colors.White;
                        opacity = 1;
                        texture = null;
                        break;
                    case "Kd":
                        diffuse = Color.FromRgb(Channel(parts, 1), Channel(parts, 2), Channel(parts, 3));
                        break;
                    case "d":
                        opacity = Number(parts, 1);
                        break;
                    case "map_Kd":
                        texture = Rest(line).Trim('"');
                        break;
                }
            }
            AddMaterial(name, diffuse, opacity, texture);
        }

        private void AddMaterial(string name, Color diffuse, double opacity, string texture)
        {
            if (name == null)
            {
                return;
            }
            Brush brush = new SolidColorBrush(diffuse);
            string texturePath = texture == null ? null : Path.Combine(TexturePath ?? string.Empty, texture);
            if (texturePath != null && File.Exists(texturePath))
            {
                brush = new ImageBrush(new BitmapImage(new Uri(Path.GetFullPath(texturePath))))
                {
                    ViewportUnits = BrushMappingMode.Absolute,
                };
            }
            brush.Opacity = opacity;
            materials[name] = new DiffuseMaterial(brush);
        }

        // A 1-based index, or counted back from the end when negative.
        private static int Index(string[] indexes, int which, int count)
        {
            int value = int.Parse(indexes[which], CultureInfo.InvariantCulture);
            return value < 0 ? count + value : value - 1;
        }

        private static double Number(string[] parts, int index)
        {
            return index < parts.Length ? double.Parse(parts[index], CultureInfo.InvariantCulture) : 0;
        }

        // A colour component from 0 to 1 as a byte.
        private static byte Channel(string[] parts, int index)
        {
            return (byte)Math.Round(Math.Max(0, Math.Min(1, Number(parts, index))) * 255);
        }

        private static string[] Split(string line)
        {
            int comment = line.IndexOf('#');
            if (comment >= 0)
            {
                line = line.Substring(0, comment);
            }
            return line.Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries);
        }

        // The line after its keyword, for names that may hold blanks.
        private static string Rest(string line)
        {
            string trimmed = line.Trim();
            int space = trimmed.IndexOfAny(new[] { ' ', '\t' });
            return space < 0 ? string.Empty : trimmed.Substring(space + 1).Trim();
        }
    }
}
