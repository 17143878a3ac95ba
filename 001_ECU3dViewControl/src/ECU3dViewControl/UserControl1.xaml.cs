/*
 * Hosts a 3D viewport that shows one loaded model and lets the user rotate it by dragging. The
 * pointer's zone decides the turn axis: the top strip, the right strip, or the rest of the view.
 * Each drag step either updates a world-space adjustment matrix or updates the model's own
 * quaternion, and raises the matching event. A 2D vehicle drawing in the corner is chosen and
 * rotated to match the current camera, and three lights are kept fixed relative to the screen.
 * Camera changes made through SetCamera refresh both the lights and the overlay, and LoadModel
 * reapplies the stored rotation, adjustment, brightness and color to each newly loaded model.
 */
using HelixToolkit.Wpf;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using System.Windows.Media.Media3D;


namespace ECU3dViewControl
{
    public partial class UserControl1 : UserControl
    {
        public enum VehicleType { Car, Motorbike }
        public enum CameraPosition { TOP, RIGHT, BACK }

        /// <summary>
        /// None marks that no drag is in progress; the other three select the rotation axis and
        /// handle.
        /// </summary>
        private enum ViewZone { None, Center, RightEdge, TopEdge }
        /// <summary>
        /// Which vehicle drawing is requested from OverlayResources.
        /// </summary>
        private enum ViewFace { Top, Side, Front, Back }

        /// <summary>
        /// Stored values below are kept even without a model so that LoadModel can apply them.
        /// </summary>
        private VehicleType vehicle = VehicleType.Car;
        private ModelBase model = null;
        private bool overlayEnabled = true;
        private bool dragSetupEnabled = true;
        // Overlay image size as a fraction of the smaller control dimension.
        private double overlayScale = 0.4;

        // World "forward" direction, and an "up" direction. The overlay renders these
        // as straight up and straight sideways. Defaults match a Z-up coordinate
        // system (forward = +Y, up = +Z); set VehicleForward/VehicleUp if your model
        // uses a different layout.
        private Vector3D forwardVector = new Vector3D(0, 1, 0);
        /// <summary>
        /// The overlay code normalizes both vectors, so any non-zero length works, but they must
        /// not be parallel.
        /// </summary>
        private Vector3D upVector = new Vector3D(0, 0, 1);

        // Light directions fixed in the camera's (screen) frame.
        private static readonly Vector3D keyLightDirection = new Vector3D(0.6, -0.7, 0.5);
        /// <summary>
        /// Components are in screen terms: X along the camera's side axis, Y along its up axis, Z
        /// along the line of sight.
        /// </summary>
        private static readonly Vector3D fillLightDirection = new Vector3D(-0.7, 0.3, 0.6);
        /// <summary>
        /// The negative Z component points this light back toward the viewer.
        /// </summary>
        private static readonly Vector3D rimLightDirection = new Vector3D(-0.2, -0.5, -0.85);

        /// <summary>
        /// Element fields from InitializeComponent must exist before any of the setup calls that
        /// follow.
        /// </summary>
        public UserControl1()
        {
            InitializeComponent();
            // Each strip stops EdgeZoneSize short of the other, which leaves the top-right corner
            // free, matching ZoneAt's treatment of that corner as Center.
            topEdgeBar.Height = EdgeZoneSize;
            topEdgeBar.Margin = new Thickness(0, 0, EdgeZoneSize, 0);
            sideEdgeBar.Width = EdgeZoneSize;
            sideEdgeBar.Margin = new Thickness(0, EdgeZoneSize, 0, 0);
            // Only size changes are hooked here; camera changes made outside SetCamera do not
            // refresh the overlay or lights.
            SizeChanged += OnSizeChanged;
            UpdateVehicleOverlay();
            UpdateEdgeVisibility();
            UpdateLightDirections();
        }

        public bool ShowVehicleOverlay
        {
            get { return overlayEnabled; }
            set { overlayEnabled = value; UpdateVehicleOverlay(); }
        }

        public VehicleType Vehicle
        {
            get { return vehicle; }
            set { vehicle = value; UpdateVehicleOverlay(); }
        }

        public bool DragSetup
        {
            get { return dragSetupEnabled; }
            set { dragSetupEnabled = value; UpdateVehicleOverlay(); }
        }

        public double VehicleOverlayScale
        {
            get { return overlayScale; }
            // Clamped to 0.1–1.0, so setting 5 stores 1.0.
            set { overlayScale = Math.Max(0.1, Math.Min(1.0, value)); ApplyOverlaySize(); }
        }

        public Vector3D VehicleForward
        {
            get { return forwardVector; }
            set { forwardVector = value; UpdateVehicleOverlay(); }
        }

        public Vector3D VehicleUp
        {
            get { return upVector; }
            set { upVector = value; UpdateVehicleOverlay(); }
        }

        // The overlay image is limited to a fraction of the smaller control
        // dimension, never below 80px.
        private void ApplyOverlaySize()
        {
            // Guards calls made before the named XAML elements exist.
            if (vehicleImage == null)
            {
                return;
            }
            // In a 600×400 control at scale 0.4 the limit is 160; in a 150×100 control it would be
            // 40, so 80 is used.
            double size = Math.Max(
                80.0,
                Math.Min(ActualWidth, ActualHeight) * overlayScale);
            vehicleImage.MaxWidth = size;
            vehicleImage.MaxHeight = size;
        }

        private void OnSizeChanged(object sender, SizeChangedEventArgs e)
        {
            ApplyOverlaySize();
        }

        /// <summary>
        /// Redraws the vehicle overlay to match the camera: the view face is chosen from
        /// the world axis the camera looks along most, and the drawing is rotated so the
        /// vehicle's axes line up with their on-screen projection.
        /// </summary>
        public void UpdateVehicleOverlay()
        {
            // Returns without drawing if the forward/up vectors or the camera basis are
            // degenerate, which leaves the previous image in place.
            if (vehicleImage == null || overlayHost == null || camera == null)
            {
                return;
            }

            // When disabled, the image source is cleared as well as hidden, so re-enabling always
            // rebuilds the drawing.
            if (!overlayEnabled)
            {
                overlayHost.Visibility = Visibility.Collapsed;
                vehicleImage.Source = null;
                return;
            }

            overlayHost.Visibility = Visibility.Visible;
            ApplyOverlaySize();

            Vector3D fwd = forwardVector;
            fwd.Normalize();
            Vector3D up = upVector;
            up.Normalize();
            // Right-handed screen basis, perpendicular to the upright up-axis.
            Vector3D right = Vector3D.CrossProduct(fwd, up);
            if (right.LengthSquared < 1e-12)
            {
                return; // forward and up are parallel; nothing reliable to draw.
            }
            right.Normalize();

            Vector3D look = camera.LookDirection;
            Vector3D cameraUp = camera.UpDirection;
            Transform3D transform = camera.Transform;
            // The camera's own transform, if any, is folded in so that the face choice follows the
            // actual viewing direction.
            if (transform != null && !transform.Value.IsIdentity)
            {
                Matrix3D m = transform.Value;
                look = m.Transform(look);
                cameraUp = m.Transform(cameraUp);
            }
            look.Normalize();
            Vector3D cameraRight = Vector3D.CrossProduct(look, cameraUp);
            if (cameraRight.LengthSquared < 1e-12)
            {
                return;
            }
            cameraRight.Normalize();
            // The recomputed vertical is at right angles to both look and cameraRight even when
            // the camera's up vector is tilted.
            Vector3D cameraVert = Vector3D.CrossProduct(cameraRight, look);
            cameraVert.Normalize();

            // These are the sizes of the look direction's parts along the vehicle's up, right and
            // forward axes, in that order; the largest picks the face.
            double fwdLook = Math.Abs(Vector3D.DotProduct(look, up));
            double fwdCamRight = Math.Abs(Vector3D.DotProduct(look, right));
            double fwdCamVert = Math.Abs(Vector3D.DotProduct(look, fwd));

            ViewFace view;
            Vector3D overlayRight, overlayUp;
            // With the defaults, the TOP camera (look 0,0,−1) selects Top and the RIGHT camera
            // (look −1,0,0) selects Side; ties go to Top, then Side.
            if (fwdLook >= fwdCamRight && fwdLook >= fwdCamVert)
            {
                view = ViewFace.Top;
                overlayRight = right;
                overlayUp = -fwd;
            }
            else if (fwdCamRight >= fwdCamVert)
            {
                view = ViewFace.Side;
                overlayRight = fwd;
                overlayUp = -up;
            }
            else
            {
                // Looking along +forward means the vehicle is seen from behind; the BACK camera
                // (look 0,1,0) lands here with the defaults.
                if (Vector3D.DotProduct(look, fwd) > 0)
                {
                    view = ViewFace.Back;
                    overlayRight = right;
                }
                else
                {
                    view = ViewFace.Front;
                    overlayRight = -right;
                }
                overlayUp = -up;
            }

            // The overlay's axes re-expressed in terms of the camera's screen axes.
            Matrix a = new Matrix(
                Vector3D.DotProduct(overlayRight, cameraRight),
                -Vector3D.DotProduct(overlayRight, cameraVert),
                Vector3D.DotProduct(overlayUp, cameraRight),
                -Vector3D.DotProduct(overlayUp, cameraVert),
                0, 0);

            DrawingGroup content = OverlayResources.Get(vehicle, view, dragSetupEnabled);
            // For the TOP camera with default axes, the matrix is the identity, so the drawing
            // appears unrotated; Y is negated because screen Y grows downward.
            content.Transform = new MatrixTransform(a);
            // The content is frozen after its transform is set, so each call needs a DrawingGroup
            // that can still be changed.
            content.Freeze();

            DrawingImage drawingImage = new DrawingImage(content);
            drawingImage.Freeze();
            vehicleImage.Source = drawingImage;
        }

        // ---- Rotation adjustment (draggable overlay) ----

        // Width of the draggable strips along the viewport's top and right edges.
        public const double EdgeZoneSize = 26;

        /// <summary>
        /// Turning it off ends any drag in progress before the edge strips are hidden.
        /// </summary>
        public bool AllowDragRotation
        {
            get { return dragRotationAllowed; }
            set
            {
                dragRotationAllowed = value;
                if (!value)
                {
                    EndDrag();
                }
                UpdateEdgeVisibility();
            }
        }

        /// <summary>
        /// At the default 0.5, moving 10 px along an edge strip turns 5 degrees.
        /// </summary>
        public double DragDegreesPerPixel
        {
            get { return dragSensitivity; }
            set { dragSensitivity = value; }
        }

        public event EventHandler RotationAdjustmentChanged;

        /// <summary>
        /// Setting the property also updates the model if one is loaded, and raises
        /// RotationAdjustmentChanged every time, including on each drag step.
        /// </summary>
        public Matrix3D RotationAdjustment
        {
            get { return rotationAdjustmentMatrix; }
            set
            {
                rotationAdjustmentMatrix = value;
                model?.SetAdjustment(rotationAdjustmentMatrix);
                RotationAdjustmentChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        // When set, dragging rotates the model itself instead of the rotation
        // adjustment.
        private bool dragRotatesModel = false;
        /// <summary>
        /// When true, drag steps update ModelRotation and raise ModelRotationChangedByUser;
        /// RotationAdjustment is left alone.
        /// </summary>
        public bool DragRotatesModel
        {
            get { return dragRotatesModel; }
            set { dragRotatesModel = value; }
        }

        /// <summary>
        /// Raised only from drags, not from SetModelRotation.
        /// </summary>
        public event EventHandler<ModelRotationChangedEventArgs> ModelRotationChangedByUser;

        public Quaternion ModelRotation
        {
            get { return modelRotationQuaternion; }
        }

        /// <summary>
        /// Goes through the property, so the model and listeners are updated.
        /// </summary>
        public void ResetRotationAdjustment()
        {
            RotationAdjustment = Matrix3D.Identity;
        }

        public void LoadModel(string path)
        {
            // The old model is removed before the new file is read, so a load that throws leaves
            // no model shown.
            if (model != null)
            {
                modelContainer.Children.Remove(model);
                model = null;
            }
            model = new ModelBase(path);
            // The stored rotation and adjustment carry over to each new model.
            model.Rotate(modelRotationQuaternion);
            model.SetAdjustment(rotationAdjustmentMatrix);
            modelContainer.Children.Add(model);
            // Brightness is applied before the color, so a set ModelColor replaces the brightened
            // materials.
            model.SetBrightness(modelBrightnessValue, textureBrightnessBoost);
            ApplyModelColor();
            UpdateEdgeVisibility();
        }

        /// <summary>
        /// Applies the rotation to the model if one is loaded, without raising
        /// ModelRotationChangedByUser.
        /// </summary>
        public void SetModelRotation(Quaternion q)
        {
            modelRotationQuaternion = q;
            model?.Rotate(q);
        }


        /// <summary>
        /// Each preset puts the camera 800 units from the origin along one axis and aims it at the
        /// origin.
        /// </summary>
        public void SetCamera(CameraPosition camreaPos)
        {
            if (camreaPos == CameraPosition.RIGHT)
            {
                camera.Position = new Point3D(800, 0, 0);
                camera.LookDirection = new Vector3D(-1, 0, 0);
                camera.UpDirection = new Vector3D(0, 0, 1);
            }
            else if (camreaPos == CameraPosition.BACK)
            {
                camera.Position = new Point3D(0, -800, 0);
                camera.LookDirection = new Vector3D(0, 1, 0);
                camera.UpDirection = new Vector3D(0, 0, 1);
            }
            else
            {
                // Default (TOP): straight down the Z axis.
                camera.Position = new Point3D(0, 0, 800);
                camera.LookDirection = new Vector3D(0, 0, -1);
                camera.UpDirection = new Vector3D(0, 1, 0);
            }

            UpdateLightDirections();
            UpdateVehicleOverlay();
        }

        /// <summary>
        /// Keeps the scene lights fixed relative to the screen rather than the world:
        /// each light direction is given in the camera's own frame and transformed
        /// into world space as the view changes.
        /// </summary>
        private void UpdateLightDirections()
        {
            Vector3D sideAxis, upAxis, lookAxis;
            if (!TryGetCameraAxes(out sideAxis, out upAxis, out lookAxis))
            {
                return;
            }
            // Maps a screen-frame direction to world space, so the key light (0.6, −0.7, 0.5)
            // becomes 0.6·side − 0.7·up + 0.5·look, normalized.
            Func<Vector3D, Vector3D> screenSpaceTo3D = dir =>
            {
                Vector3D v = dir.X * sideAxis + dir.Y * upAxis + dir.Z * lookAxis;
                v.Normalize();
                return v;
            };

            // DirectionalLight direction is the way the light travels, so positive Z shines into
            // the scene.
            keyLight.Direction = screenSpaceTo3D(keyLightDirection);
            fillLight.Direction = screenSpaceTo3D(fillLightDirection);
            rimLight.Direction = screenSpaceTo3D(rimLightDirection);
        }

        /// Returns an orthonormal camera basis (side, up, look) in world space, or
        /// false if it can't be formed reliably.
        private bool TryGetCameraAxes(out Vector3D side, out Vector3D up, out Vector3D look)
        {
            look = camera.LookDirection;
            up = camera.UpDirection;
            Transform3D transform = camera.Transform;
            // The camera's own transform is folded in, matching what UpdateVehicleOverlay does.
            if (transform != null)
            {
                look = transform.Transform(look);
                up = transform.Transform(up);
            }

            // Fails when look is zero or parallel to up, since no side axis can be formed.
            side = Vector3D.CrossProduct(look, up);
            if (look.LengthSquared < 1e-12 || side.LengthSquared < 1e-12)
            {
                return false;
            }

            look.Normalize();
            side.Normalize();
            // Up is rebuilt at right angles to side and look, so the three axes are orthonormal
            // even if the camera's up was tilted.
            up = Vector3D.CrossProduct(side, look);
            up.Normalize();
            return true;
        }

        // ---- Drag behavior ----

        private bool CanDragModel()
        {
            // Dragging needs both the setting and a loaded model.
            return dragRotationAllowed && model != null;
        }

        // Top strip rotates about the camera's up axis, right strip about its side
        // axis, the rest of the viewport about the line of sight.
        private ViewZone ZoneAt(Point p)
        {
            double w = viewport.ActualWidth;
            // With a 500 px wide viewport, points with Y < 26 are in the top strip and points with
            // X > 474 in the right strip.
            bool inTop = p.Y < EdgeZoneSize;
            bool inRight = p.X > w - EdgeZoneSize;
            // The corner where both strips would meet counts as Center.
            if (inTop && inRight)
            {
                return ViewZone.Center;
            }
            if (inTop)
            {
                return ViewZone.TopEdge;
            }
            if (inRight)
            {
                return ViewZone.RightEdge;
            }
            return ViewZone.Center;
        }

        /// <summary>
        /// Wired to the viewport surface; ignored unless dragging is possible.
        /// </summary>
        private void OnViewportMouseDown(object sender, MouseButtonEventArgs e)
        {
            if (!CanDragModel())
            {
                return;
            }

            // A double-click is consumed even in model mode, so it never starts a drag.
            if (e.ClickCount == 2)
            {
                // Double-click resets the rotation adjustment, unless dragging rotates
                // the model itself.
                if (!DragRotatesModel)
                {
                    ResetRotationAdjustment();
                }
                e.Handled = true;
                return;
            }

            // Without capture the drag would lose moves outside the control, so none is started.
            if (!dragSurface.CaptureMouse())
            {
                return;
            }

            Point pos = e.GetPosition(viewport);
            isDragging = true;
            // The zone is fixed for the whole drag, so leaving the strip does not change the axis.
            dragZone = ZoneAt(pos);
            accumulatedAngle = 0;
            lastPoint = pos;
            // Both the point and the angle are recorded, so whichever zone is active has a
            // starting reference.
            lastAngle = AngleFromCenter(pos);
            ShowHandle(dragZone, e.GetPosition(overlayCanvas), true);
            e.Handled = true;
        }

        private void OnViewportMouseMove(object sender, MouseEventArgs e)
        {
            // Without a drag, moving only repositions the hover handle.
            Point pos = e.GetPosition(viewport);
            if (!isDragging)
            {
                ShowHandleAt(pos);
                return;
            }
            switch (dragZone)
            {
                case ViewZone.Center:
                    {
                        // Turning around the viewport center; ignored too close to it.
                        Point center = ViewportCenter();
                        double angle = AngleFromCenter(pos);
                        // Within 6 px of the center small moves swing the angle wildly, so no
                        // rotation is applied, but lastAngle still updates so the next step starts
                        // from here.
                        if ((pos - center).Length >= 6)
                        {
                            // Wraps across the ±180° seam: going from 179° to −179° gives −358,
                            // which becomes +2.
                            double delta = NormalizeAngle(angle - lastAngle);
                            if (Math.Abs(delta) > 1e-6)
                            {
                                accumulatedAngle += delta;
                                RotateModelAlongAxis(ViewZone.Center, delta);
                            }
                        }
                        lastAngle = angle;
                        break;
                    }
                case ViewZone.TopEdge:
                    {
                        // Only horizontal motion counts in the top strip.
                        double dx = (pos.X - lastPoint.X) * DragDegreesPerPixel;
                        if (Math.Abs(dx) > 1e-6)
                        {
                            accumulatedAngle += dx;
                            RotateModelAlongAxis(ViewZone.TopEdge, dx);
                        }
                        break;
                    }
                case ViewZone.RightEdge:
                    {
                        // Only vertical motion counts in the right strip.
                        double dy = (pos.Y - lastPoint.Y) * DragDegreesPerPixel;
                        if (Math.Abs(dy) > 1e-6)
                        {
                            accumulatedAngle += dy;
                            RotateModelAlongAxis(ViewZone.RightEdge, dy);
                        }
                        break;
                    }
            }
            // Updated for every zone, so edge deltas are always measured from the previous move.
            lastPoint = pos;
            ShowHandle(dragZone, e.GetPosition(overlayCanvas), true);
        }

        /// <summary>
        /// Ends only a drag in progress, so a mouse-up with no drag is left unhandled.
        /// </summary>
        private void OnMouseUp(object sender, MouseButtonEventArgs e)
        {
            if (!isDragging)
            {
                return;
            }
            EndDrag();
            e.Handled = true;
        }

        /// <summary>
        /// Handles are kept while dragging, because mouse capture still delivers moves outside the
        /// control.
        /// </summary>
        private void OnMouseLeave(object sender, MouseEventArgs e)
        {
            if (!isDragging)
            {
                HideHandles();
            }
        }

        /// <summary>
        /// Ends the drag if capture is taken away, for example by another window.
        /// </summary>
        private void OnLostMouseCapture(object sender, MouseEventArgs e)
        {
            EndDrag();
        }

        private void EndDrag()
        {
            if (!isDragging)
            {
                return;
            }
            // The flag is cleared before releasing capture; the release raises LostMouseCapture,
            // whose EndDrag call then returns at once.
            isDragging = false;
            dragZone = ViewZone.None;
            dragSurface.ReleaseMouseCapture();
            // Returns to hover display at the current pointer, or hides the handles if it is
            // outside the viewport.
            ShowHandleAt(Mouse.GetPosition(viewport));
        }

        // Rotates by a small angle about a camera axis: the side axis for the right
        // strip, the up axis for the top strip, the line of sight otherwise. The
        // rotation is pre-multiplied so it is expressed in world space.
        private void RotateModelAlongAxis(ViewZone zone, double degrees)
        {
            Vector3D worldAxis;
            Vector3D sideAxis, upAxis, lookAxis;
            if (!TryGetCameraAxes(out sideAxis, out upAxis, out lookAxis))
            {
                return;
            }
            switch (zone)
            {
                case ViewZone.RightEdge:
                    worldAxis = sideAxis;
                    break;
                case ViewZone.TopEdge:
                    worldAxis = upAxis;
                    break;
                default:
                    worldAxis = lookAxis;
                    break;
            }
            // WPF quaternions take the angle in degrees.
            Quaternion q = new Quaternion(worldAxis, degrees);

            if (DragRotatesModel)
            {
                // Normalized after every step so rounding does not build up over many small
                // rotations.
                Quaternion combined = q * modelRotationQuaternion;
                combined.Normalize();
                modelRotationQuaternion = combined;
                model?.Rotate(modelRotationQuaternion);
                ModelRotationChangedByUser?.Invoke(this, new ModelRotationChangedEventArgs(modelRotationQuaternion));
                return;
            }

            // Matrix3D.Rotate appends the rotation after the existing adjustment.
            Matrix3D m = rotationAdjustmentMatrix;
            m.Rotate(q);
            RotationAdjustment = m;
        }

        /// <summary>
        /// Center of the viewport in its own coordinates, the pivot for Center-zone angles.
        /// </summary>
        private Point ViewportCenter()
        {
            return new Point(viewport.ActualWidth / 2.0, viewport.ActualHeight / 2.0);
        }

        /// <summary>
        /// Angle in degrees from −180 to 180, growing clockwise on screen because Y points down.
        /// </summary>
        private double AngleFromCenter(Point p)
        {
            Point center = ViewportCenter();
            return Math.Atan2(p.Y - center.Y, p.X - center.X) * 180.0 / Math.PI;
        }

        /// <summary>
        /// Brings any angle into −180..180: 350 becomes −10 and −190 becomes 170.
        /// </summary>
        private static double NormalizeAngle(double angle)
        {
            while (angle > 180)
            {
                angle -= 360;
            }
            while (angle < -180)
            {
                angle += 360;
            }
            return angle;
        }

        /// <summary>
        /// Also hides the handles when dragging is unavailable, so no stale cursor replacement
        /// remains.
        /// </summary>
        private void UpdateEdgeVisibility()
        {
            Visibility visibility = CanDragModel() ? Visibility.Visible : Visibility.Collapsed;
            topEdgeBar.Visibility = visibility;
            sideEdgeBar.Visibility = visibility;
            if (!CanDragModel())
            {
                HideHandles();
            }
        }

        private void ShowHandleAt(Point pos)
        {
            // The bounds check is needed because captured or window-level positions can fall
            // outside the viewport.
            bool overViewport = pos.X >= 0 && pos.Y >= 0
                && pos.X < viewport.ActualWidth && pos.Y < viewport.ActualHeight;
            if (!CanDragModel() || !overViewport)
            {
                HideHandles();
                return;
            }
            // Zones are worked out in viewport coordinates, while the handle is placed in
            // overlay-canvas coordinates.
            Point pWin = viewport.TranslatePoint(pos, overlayCanvas);
            ShowHandle(ZoneAt(pos), pWin, false);
        }

        /// <summary>
        /// Picks the handle element shown for each zone; None gets no handle.
        /// </summary>
        private FrameworkElement GetHandle(ViewZone zone)
        {
            switch (zone)
            {
                case ViewZone.RightEdge:
                    return topHandle;
                case ViewZone.TopEdge:
                    return sideHandle;
                case ViewZone.Center:
                    return centerHandle;
                default:
                    return null;
            }
        }

        private void ShowHandle(ViewZone zone, Point pWin, bool active)
        {
            FrameworkElement handle = GetHandle(zone);
            // Only the chosen handle stays visible; with no handle all are collapsed.
            foreach (FrameworkElement c in new FrameworkElement[] { centerHandle, sideHandle, topHandle })
            {
                c.Visibility = ReferenceEquals(c, handle) ? Visibility.Visible : Visibility.Collapsed;
            }
            if (handle == null)
            {
                HideHandles();
                return;
            }

            // The handle graphic replaces the system cursor; HideHandles restores it.
            dragSurface.Cursor = Cursors.None;

            handle.Opacity = active ? 1.0 : 0.85;
            Canvas.SetLeft(handle, pWin.X - handle.Width / 2);
            Canvas.SetTop(handle, pWin.Y - handle.Height / 2);

            // Only an active Center drag turns the handle graphic, by the degrees turned so far in
            // this drag.
            handleRotation.Angle = active && zone == ViewZone.Center ? accumulatedAngle : 0;
            topEdgeBar.Opacity = zone == ViewZone.TopEdge ? 1.0 : 0.55;
            sideEdgeBar.Opacity = zone == ViewZone.RightEdge ? 1.0 : 0.55;

            if (active)
            {
                ShowTooltip(zone, pWin, handle);
                return;
            }
            tooltipBorder.Visibility = Visibility.Collapsed;
        }

        // Shows the accumulated drag angle next to the handle, flipped to the other
        // side when it would leave the canvas.
        private void ShowTooltip(ViewZone zone, Point pWin, FrameworkElement handle)
        {
            string turning;
            switch (zone)
            {
                case ViewZone.TopEdge:
                    turning = "yawing(vertical axis)";
                    break;
                case ViewZone.RightEdge:
                    turning = "pitching(forward axis)";
                    break;
                default:
                    turning = "banking(lateral axis)";
                    break;
            }
            // Invariant culture keeps the decimal point fixed: 12.345 shows as "12.3 deg".
            tooltipText.Text = turning + " " + accumulatedAngle.ToString("F1", CultureInfo.InvariantCulture) + " deg";
            tooltipBorder.Visibility = Visibility.Visible;

            // Measured with unlimited space so DesiredSize is its natural size, needed before it
            // has been laid out.
            tooltipBorder.Measure(new Size(double.PositiveInfinity, double.PositiveInfinity));
            Size size = tooltipBorder.DesiredSize;

            // Placed just right of the handle; if that would pass the canvas edge, it goes to the
            // left.
            double labelX = pWin.X + handle.Width / 2 + 2;
            if (labelX + size.Width > overlayCanvas.ActualWidth)
            {
                labelX = pWin.X - handle.Width / 2 - 2 - size.Width;
            }
            // Likewise placed below the pointer, or above it if it would run off the bottom.
            double labelY = pWin.Y + 4;
            if (labelY + size.Height > overlayCanvas.ActualHeight)
            {
                labelY = pWin.Y - 4 - size.Height;
            }

            Canvas.SetLeft(tooltipBorder, labelX);
            Canvas.SetTop(tooltipBorder, labelY);
        }

        private void HideHandles()
        {
            centerHandle.Visibility = Visibility.Collapsed;
            sideHandle.Visibility = Visibility.Collapsed;
            topHandle.Visibility = Visibility.Collapsed;
            tooltipBorder.Visibility = Visibility.Collapsed;
            topEdgeBar.Opacity = 0.55;
            sideEdgeBar.Opacity = 0.55;
            // Clearing the local cursor value undoes the Cursors.None set in ShowHandle.
            dragSurface.ClearValue(FrameworkElement.CursorProperty);
        }


        // ---- Color override ----
        // Null = no override; otherwise a single color applied to every part of the
        // model via SetMaterialOverride.
        public Color? ModelColor
        {
            get { return modelColor; }
            set { modelColor = value; ApplyModelColor(); }
        }

        /// <summary>
        /// Does nothing without a model; LoadModel calls it again after loading.
        /// </summary>
        private void ApplyModelColor()
        {
            if (model == null)
            {
                return;
            }
            if (modelColor.HasValue)
            {
                // The front gets the chosen color; the back gets a dimmed version of it.
                Color c = modelColor.Value;
                // Integer division by 3: (200, 90, 30) gives (66, 30, 10).
                Color dim = Color.FromRgb((byte)(c.R / 3), (byte)(c.G / 3), (byte)(c.B / 3));
                model.SetMaterialOverride(
                      ModelBase.CreateMaterial(c, specularPower: 40),
                      ModelBase.CreateMaterial(dim, specularPower: 10));
            }
            else
            {
                // Null front restores each geometry's own materials, brightened as currently set.
                model.SetMaterialOverride(null, null);
            }
        }

        /// <summary>
        /// Passed to ModelBase, which raises values below 0.1 to 0.1.
        /// </summary>
        private double modelBrightnessValue = 2.2;
        public double ModelBrightness
        {
            get { return modelBrightnessValue; }
            set { modelBrightnessValue = value; model?.SetBrightness(modelBrightnessValue, textureBrightnessBoost); }
        }

        /// <summary>
        /// Starts at 0, so textured parts get no emissive layer by default.
        /// </summary>
        private double textureBrightnessBoost;
        public double TextureBrightnessBoost
        {
            get { return textureBrightnessBoost; }
            set { textureBrightnessBoost = value; model?.SetBrightness(modelBrightnessValue, textureBrightnessBoost); }
        }

        // ---- Draggable overlay state ----

        private bool dragRotationAllowed = true;
        /// <summary>
        /// Degrees per pixel for edge-strip drags.
        /// </summary>
        private double dragSensitivity = 0.5;

        private bool isDragging = false;
        private ViewZone dragZone = ViewZone.None;
        /// <summary>
        /// Previous pointer angle around the center, used for Center-zone deltas.
        /// </summary>
        private double lastAngle;
        /// <summary>
        /// Previous pointer position, used for edge-strip deltas.
        /// </summary>
        private Point lastPoint;

        // Degrees turned this drag; reset to 0 on drag start.
        private double accumulatedAngle = 0;

        /// <summary>
        /// Kept here rather than read back from the model, so it survives LoadModel and is used
        /// before any model exists.
        /// </summary>
        private Quaternion modelRotationQuaternion = Quaternion.Identity;
        /// <summary>
        /// World-space adjustment applied after the model rotation.
        /// </summary>
        private Matrix3D rotationAdjustmentMatrix = Matrix3D.Identity;
        private Color? modelColor = null;

        /// <summary>
        /// Brushes and pens for the vehicle overlay drawings.
        /// </summary>
        private static partial class OverlayResources
        {
            /// <summary>
            /// Static readonly, so each one is created once and shared by every instance of the
            /// control.
            /// </summary>
            private static readonly Brush accentRedBrush = Frozen(Color.FromRgb(196, 18, 36));
            private static readonly Brush darkRedBrush = Frozen(Color.FromRgb(126, 8, 20));
            private static readonly Brush slateBrush = Frozen(Color.FromRgb(46, 54, 66));
            private static readonly Brush blackBrush = Frozen(Color.FromRgb(26, 26, 26));
            private static readonly Brush charcoalBrush = Frozen(Color.FromRgb(48, 48, 48));
            private static readonly Brush greyBrush = Frozen(Color.FromRgb(184, 184, 184));
            private static readonly Brush ivoryBrush = Frozen(Color.FromRgb(244, 244, 236));
            private static readonly Brush orangeBrush = Frozen(Color.FromRgb(255, 90, 54));
            private static readonly Brush darkGreyBrush = Frozen(Color.FromRgb(34, 34, 34));
            private static readonly Brush steelBrush = Frozen(Color.FromRgb(51, 59, 69));

            private static readonly Pen outlinePen = Frozen(new Pen(Frozen(Color.FromRgb(42, 5, 8)), 1.2) { LineJoin = PenLineJoin.Round });
            private static readonly Pen lightPen = Frozen(new Pen(Frozen(Color.FromRgb(200, 200, 200)), 1.2));
            private static readonly Pen roundCapPen = Frozen(new Pen(Frozen(Color.FromRgb(37, 37, 37)), 2) { StartLineCap = PenLineCap.Round, EndLineCap = PenLineCap.Round });
            private static readonly Pen dashedPen = Frozen(new Pen(Frozen(Color.FromRgb(96, 96, 96)), 1.2) { DashStyle = DashStyles.Dash });
        }
    }

}
