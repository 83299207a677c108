/*
 * A Windows form that runs one raytrace on a HeliosStandalone engine and shows it as it renders.
 * The constructor subscribes to the engine's progress, display and complete events through the
 * Helios property. Load resets the progress readouts, and Shown starts the render, keeping the
 * returned RaytraceResult. The handlers then refresh the labels and picture until the
 * RaytraceComplete flag is set, after which Save and Copy are enabled. Closing before completion
 * cancels the render, and disposal releases the result.
 */
using System;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Valrefen.Helios;
using Valrefen.UI;
using Valrefen.Core;
using System.Runtime.Versioning;
using Microsoft.VisualBasic;

namespace Valrefen.HeliosViewer
{
    [SupportedOSPlatform("windows")]
    public class RaytraceViewerForm : ValrefenForm
    {
        // Private Fields
        private HeliosStandalone _Helios;
        /// <summary>
        /// Null until Shown starts the render; Paint and Disposed check for null. The form owns it
        /// and disposes it in RaytraceViewerForm_Disposed.
        /// </summary>
        private RaytraceResult RaytraceResult;

        private Viewport Viewport;
        private Viewpoint Viewpoint;
        private Color4 BackgroundColor;
        /// <summary>
        /// Set once by Helios_RaytraceComplete. Every event handler checks it, so late progress or
        /// display events cannot overwrite the final state. It also picks the paint scaling and the
        /// DialogResult on closing.
        /// </summary>
        private bool RaytraceComplete = false;

        // Designer Fields
        private System.ComponentModel.IContainer components;
        internal ValrefenHelpButton btnHelp;
        internal Button btnClose;
        internal Button btnSave;
        internal DevExpress.XtraEditors.ProgressBarControl prgProgress;
        internal Label lblProgress;
        internal PictureBox picImage;
        internal Label lblDuration;
        internal Button btnCopy;

        /// <summary>
        /// The setter detaches all three handlers from the previous engine before attaching them to
        /// the new one, so reassigning never leaves handlers on an old engine or subscribes them
        /// twice. Both accessors lock on the form instance.
        /// </summary>
        private HeliosStandalone Helios
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get
            {
                return _Helios;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                if (_Helios != null)
                {
                    _Helios.RaytraceProgress -= Helios_RaytraceProgress;
                    _Helios.RaytraceDisplay -= Helios_RaytraceDisplay;
                    _Helios.RaytraceComplete -= Helios_RaytraceComplete;
                }
                _Helios = value;
                if (_Helios != null)
                {
                    _Helios.RaytraceProgress += Helios_RaytraceProgress;
                    _Helios.RaytraceDisplay += Helios_RaytraceDisplay;
                    _Helios.RaytraceComplete += Helios_RaytraceComplete;
                }
            }
        }

        /// <summary>
        /// Passes null for the settings info and help provider.
        /// </summary>
        public RaytraceViewerForm(HeliosStandalone helios, Viewport viewport, Viewpoint viewpoint, Color4 backgroundColor)
            : this(helios, viewport, viewpoint, backgroundColor, null, null)
        {
        }

        public RaytraceViewerForm(HeliosStandalone helios, Viewport viewport, Viewpoint viewpoint, Color4 backgroundColor, ValrefenSettingsProviderInfo info, ValrefenHelpTopicProvider help)
            : base(info, help)
        {
            InitializeComponent();

            // Goes through the property so the event handlers are attached before Shown starts the
            // render.
            Helios = helios;
            Viewport = viewport;
            Viewpoint = viewpoint;
            BackgroundColor = backgroundColor;

            // Configure form
            Text = string.Format("{0} -- {1}", Text, helios.EnvironmentName);
            Icon = System.Drawing.Icon.FromHandle(My.Resources.Resources.Raytrace_Large.GetHicon());
        }


        /// <summary>Raised once when the window is loaded.</summary>
        private void RaytraceViewerForm_Load(object sender, EventArgs e)
        {
            // Shows 0%, "0 rays processed" and 00:00:00. Close reads "Cancel" because closing now
            // cancels the render.
            Helios_RaytraceProgress(0, 0, TimeSpan.Zero);
            btnClose.Text = "Cancel";
            btnSave.Enabled = false;
            btnCopy.Enabled = false;
        }

        /// <summary>
        /// Raised when the form is first displayed.
        /// </summary>
        /// <remarks>
        /// Not triggered again when displayed non-modal, i.e. when closed using Hide() instead of Close().
        /// </remarks>
        private void RaytraceViewerForm_Shown(object sender, EventArgs e)
        {
            // Started from Shown rather than Load so the window is already visible while
            // rendering.
            Raytrace();
        }

        /// <summary>
        /// Raised once when the window is closed (when showing non-modal).
        /// </summary>
        private void RaytraceViewerForm_Disposed(object sender, EventArgs e)
        {
            if (RaytraceResult != null)
            {
                RaytraceResult.Dispose();
            }
        }


        /// <summary>Renders a view of the terrain, and displays the result.</summary>
        private void Raytrace()
        {
            picImage.Focus();
            // Keeps the result so picImage_Paint can draw its RgbImage each time a display event
            // invalidates the picture.
            RaytraceResult = Helios.StartRaytrace(Viewport, Viewpoint, BackgroundColor);
        }

        private void Helios_RaytraceProgress(double fractionComplete, int raysProcessed, TimeSpan duration)
        {
            if (!RaytraceComplete)
            {
                // Converts the fraction to a percentage, for example 0.456 becomes 45.6 and rounds
                // to 46.
                prgProgress.Position = (int)System.Math.Round(fractionComplete * 100);
                // "#,##0" groups thousands, for example 1234567 becomes "1,234,567".
                lblProgress.Text = Strings.Format(raysProcessed, "#,##0") + " " + "rays processed".LocalizeOrDefault();
                // Shows the hours component, so 1 h 2 min 5 s gives "01:02:05"; whole days are not
                // shown.
                lblDuration.Text = duration.ToString(@"hh\:mm\:ss");

                // Calling Application.DoEvents() multiple times and forcing repaints 
                // mitigates issue where UI becomes unresponsive when GPU renderer halts due to driver exceptions.
                Application.DoEvents();
                prgProgress.Refresh();
                lblProgress.Refresh();
                lblDuration.Refresh();
                Application.DoEvents();
            }
        }

        private void Helios_RaytraceDisplay()
        {
            if (!RaytraceComplete)
            {
                // Triggers picImage_Paint, which redraws the partial image at preview size.
                picImage.Invalidate();

                // Calling Application.DoEvents() multiple times and forcing repaints 
                // mitigates issue where UI becomes unresponsive when GPU renderer halts due to driver exceptions.
                Application.DoEvents();
            }
        }

        private void Helios_RaytraceComplete()
        {
            if (!RaytraceComplete)
            {
                // Set first so any repeated completion event is ignored.
                RaytraceComplete = true;
                btnClose.Text = "Close".LocalizeOrDefault();
                btnSave.Enabled = true;
                btnCopy.Enabled = true;

                picImage.Invalidate();
                // Use the rendered image as the Window Icon
                var scaledIcon = ResizeImage(RaytraceResult.RgbImage, 32, 32);
                Icon = System.Drawing.Icon.FromHandle(scaledIcon.GetHicon());

                // Calling Application.DoEvents() multiple times and forcing repaints 
                // mitigates issue where UI becomes unresponsive when GPU renderer halts due to driver exceptions.
                Application.DoEvents();
            }
        }

        // Display the provided image
        private void picImage_Paint(object sender, PaintEventArgs e)
        {
            // Before the render starts nothing is drawn.
            if (RaytraceResult != null)
            {
                System.Drawing.Bitmap img = RaytraceResult.RgbImage;
                if (RaytraceComplete)
                {
                    // Fits within both the image and the box, so a finished image is never
                    // enlarged. For a 1920x1080 image in an 818x515 box the scale factors are
                    // 0.426 and 0.477, so the image is drawn at 818x460.
                    img = ScaleImage(img, Math.Min(img.Width, picImage.Width), Math.Min(img.Height, picImage.Height));
                }
                else
                {
                    // During rendering a small preview is drawn, for example 256x144 for a
                    // 1920x1080 image.
                    img = ScaleImage(img, 256, 256);
                }
                int left = (int)Math.Round((picImage.Width - img.Width) / 2.0);
                // Centres the image. With the numbers above, (515 - 460) / 2 = 27.5 rounds to 28.
                int top = (int)Math.Round((picImage.Height - img.Height) / 2.0);
                e.Graphics.DrawImage(img, new System.Drawing.Point(left, top));
                // Disposes only the scaled copy; the result's RgbImage is kept.
                img.Dispose();
            }
        }

        /// <summary>
        /// Computes a width factor and a height factor and uses the smaller one, so both limits
        /// hold and the aspect ratio is kept. If both limits exceed the image, the image is
        /// enlarged.
        /// </summary>
        public static System.Drawing.Bitmap ScaleImage(System.Drawing.Bitmap image, int maxWidth, int maxHeight)
        {
            double maxAspectRatio = (double)maxWidth / (double)image.Width;
            double minAspectRatio = (double)maxHeight / (double)image.Height;

            double aspectRatio = Math.Min(maxAspectRatio, minAspectRatio);

            int newWidth = (int)Math.Round(image.Width * aspectRatio);
            int newHeight = (int)Math.Round(image.Height * aspectRatio);

            return ResizeImage(image, newWidth, newHeight);
        }

        public static System.Drawing.Bitmap ResizeImage(System.Drawing.Bitmap image, int width, int height)
        {
            var destRect = new System.Drawing.Rectangle(0, 0, width, height);
            // Returns a new bitmap that the caller owns and must dispose.
            var destImage = new System.Drawing.Bitmap(width, height);

            // Keeps the source DPI, so the resized copy reports the same resolution; a bitmap made
            // on a pixel buffer has none under libgdiplus, and the copy then keeps its own.
            if (image.HorizontalResolution > 0 && image.VerticalResolution > 0)
                destImage.SetResolution(image.HorizontalResolution, image.VerticalResolution);

            using (var graphics = System.Drawing.Graphics.FromImage(destImage))
            {
                // SourceCopy replaces destination pixels, including alpha, instead of blending
                // them.
                graphics.CompositingMode = System.Drawing.Drawing2D.CompositingMode.SourceCopy;
                graphics.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighQuality;
                graphics.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic;
                graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality;
                graphics.PixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.HighQuality;

                // Stretches the whole source area into the destination rectangle.
                graphics.DrawImage(image, destRect, 0, 0, image.Width, image.Height, System.Drawing.GraphicsUnit.Pixel);
            }

            return destImage;
        }

        /// <summary>
        /// Close the Window
        /// </summary>
        private void btnClose_Click(object sender, EventArgs e)
        {
            Close();
        }
        private void RaytraceViewerForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Runs for Close, Cancel and the title-bar close alike. An unfinished render is
            // cancelled and reported as Cancel.
            if (RaytraceComplete)
            {
                DialogResult = DialogResult.OK;
            }
            else
            {
                DialogResult = DialogResult.Cancel;
                Helios.CancelRaytrace();
            }
        }

        private void btnSave_Click(object sender, EventArgs e)
        {
            using (var d = new SaveFileDialog())
            {
                // Suggested name "<environment> Raytrace"; the chosen filter supplies the
                // extension.
                d.FileName = Helios.EnvironmentName + " Raytrace";
                d.Filter = "PNG (*.png)|*.png|JPG (*.jpg)|*.jpg|BMP (*.bmp)|*.bmp|HDR (*.hdr)|*.hdr";
                if (d.ShowDialog() == DialogResult.OK)
                {
                    // FilterIndex is 1-based and follows the filter order. HDR takes a separate
                    // save path with no ImageFormat.
                    switch (d.FilterIndex)
                    {
                        case 1:
                            RaytraceResult.SaveRgbImage(d.FileName, System.Drawing.Imaging.ImageFormat.Png);
                            break;
                        case 2:
                            RaytraceResult.SaveRgbImage(d.FileName, System.Drawing.Imaging.ImageFormat.Jpeg);
                            break;
                        case 3:
                            RaytraceResult.SaveRgbImage(d.FileName, System.Drawing.Imaging.ImageFormat.Bmp);
                            break;
                        case 4:
                            RaytraceResult.SaveHdrImage(d.FileName);
                            break;
                    }
                }
            }
        }

        private void btnCopy_Click(object sender, EventArgs e)
        {
            // Puts the RGB bitmap on the clipboard, then shows a hint for two seconds.
            Clipboard.SetDataObject(RaytraceResult.RgbImage);
            BasicHint.Show("Image copied to Clipboard.", My.Resources.Resources.Copy, new FontSettings("Segoe UI", 10), TimeSpan.FromMilliseconds(2000));
        }

        [DebuggerNonUserCode]
        protected override void Dispose(bool disposing)
        {
            try
            {
                // Releases the designer components only; RaytraceResult is released by the
                // Disposed handler.
                if (disposing && components != null)
                {
                    components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        /// <summary>
        /// Save and Copy start disabled. The picture box is anchored on all sides so it fills the
        /// area above the bottom bar.
        /// </summary>
        [DebuggerStepThrough]
        private void InitializeComponent()
        {
            btnClose = new Button();
            btnClose.Click += btnClose_Click;
            btnSave = new Button();
            btnSave.Click += btnSave_Click;
            prgProgress = new DevExpress.XtraEditors.ProgressBarControl();
            lblProgress = new Label();
            lblDuration = new Label();
            btnHelp = new ValrefenHelpButton();
            btnCopy = new Button();
            btnCopy.Click += btnCopy_Click;
            picImage = new PictureBox();
            picImage.Paint += picImage_Paint;
            ((System.ComponentModel.ISupportInitialize)prgProgress.Properties).BeginInit();
            ((System.ComponentModel.ISupportInitialize)picImage).BeginInit();
            SuspendLayout();
            //
            // btnClose
            //
            btnClose.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnClose.Location = new System.Drawing.Point(697, 527);
            btnClose.Margin = new Padding(3, 9, 3, 3);
            btnClose.Name = "btnClose";
            btnClose.Size = new System.Drawing.Size(75, 24);
            btnClose.TabIndex = 7;
            btnClose.Text = "Close";
            btnClose.UseVisualStyleBackColor = true;
            //
            // btnSave
            //
            btnSave.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnSave.Enabled = false;
            btnSave.Image = My.Resources.Resources.Save;
            btnSave.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            btnSave.Location = new System.Drawing.Point(599, 527);
            btnSave.Margin = new Padding(3, 9, 3, 3);
            btnSave.Name = "btnSave";
            btnSave.Size = new System.Drawing.Size(92, 24);
            btnSave.TabIndex = 11;
            btnSave.Text = "Save_str";
            btnSave.UseVisualStyleBackColor = true;
            //
            // prgProgress
            //
            prgProgress.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            prgProgress.Location = new System.Drawing.Point(67, 527);
            prgProgress.Name = "prgProgress";
            prgProgress.Properties.LookAndFeel.SkinName = "VS2010";
            prgProgress.Properties.LookAndFeel.UseDefaultLookAndFeel = false;
            prgProgress.Properties.ProgressViewStyle = DevExpress.XtraEditors.Controls.ProgressViewStyle.Broken;
            prgProgress.Properties.ShowTitle = true;
            prgProgress.Properties.Step = 1;
            prgProgress.Size = new System.Drawing.Size(100, 23);
            prgProgress.TabIndex = 12;
            //
            // lblProgress
            //
            lblProgress.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            lblProgress.AutoSize = true;
            lblProgress.Location = new System.Drawing.Point(173, 532);
            lblProgress.Name = "lblProgress";
            lblProgress.Size = new System.Drawing.Size(87, 13);
            lblProgress.TabIndex = 13;
            lblProgress.Text = "0 rays processed";
            //
            // lblDuration
            //
            lblDuration.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            lblDuration.AutoSize = true;
            lblDuration.Location = new System.Drawing.Point(12, 532);
            lblDuration.Name = "lblDuration";
            lblDuration.Size = new System.Drawing.Size(49, 13);
            lblDuration.TabIndex = 16;
            lblDuration.Text = "00:00:00";
            //
            // btnHelp
            //
            btnHelp.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnHelp.AutoSize = true;
            btnHelp.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            btnHelp.BackColor = System.Drawing.Color.Transparent;
            btnHelp.Location = new System.Drawing.Point(778, 527);
            btnHelp.Margin = new Padding(3, 9, 3, 3);
            btnHelp.Name = "btnHelp";
            btnHelp.ShowParentFormHelp = true;
            btnHelp.Size = new System.Drawing.Size(23, 23);
            btnHelp.TabIndex = 9;
            //
            // btnCopy
            //
            btnCopy.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnCopy.Enabled = false;
            btnCopy.Image = My.Resources.Resources.Copy;
            btnCopy.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            btnCopy.Location = new System.Drawing.Point(501, 527);
            btnCopy.Margin = new Padding(3, 9, 3, 3);
            btnCopy.Name = "btnCopy";
            btnCopy.Size = new System.Drawing.Size(92, 24);
            btnCopy.TabIndex = 17;
            btnCopy.Text = "Copy_str";
            btnCopy.UseVisualStyleBackColor = true;
            //
            // picImage
            //
            picImage.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            picImage.Location = new System.Drawing.Point(0, 0);
            picImage.Name = "picImage";
            picImage.Size = new System.Drawing.Size(818, 515);
            picImage.SizeMode = PictureBoxSizeMode.Zoom;
            picImage.TabIndex = 15;
            picImage.TabStop = false;
            //
            // RaytraceViewerForm
            //
            AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(818, 562);
            Controls.Add(btnCopy);
            Controls.Add(btnHelp);
            Controls.Add(btnClose);
            Controls.Add(btnSave);
            Controls.Add(lblDuration);
            Controls.Add(lblProgress);
            Controls.Add(prgProgress);
            Controls.Add(picImage);
            MinimumSize = new System.Drawing.Size(400, 600);
            Name = "RaytraceViewerForm";
            Text = "Raytrace Viewer";
            ((System.ComponentModel.ISupportInitialize)prgProgress.Properties).EndInit();
            ((System.ComponentModel.ISupportInitialize)picImage).EndInit();
            Load += RaytraceViewerForm_Load;
            Shown += RaytraceViewerForm_Shown;
            Disposed += RaytraceViewerForm_Disposed;
            FormClosing += RaytraceViewerForm_FormClosing;
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
