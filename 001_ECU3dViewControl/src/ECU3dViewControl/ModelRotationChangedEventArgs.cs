using System;
using System.Windows.Media.Media3D;

namespace ECU3dViewControl
{
    /// <summary>
    /// The model rotation a user's drag has just set (UserControl1.ModelRotationChangedByUser).
    /// </summary>
    public class ModelRotationChangedEventArgs : EventArgs
    {
        public ModelRotationChangedEventArgs(Quaternion rotation)
        {
            Rotation = rotation;
        }

        public Quaternion Rotation { get; }
    }
}
