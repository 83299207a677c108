using Valrefen.Core;
using Valrefen.Helios;
using Valrefen.Helios.Helios;
using Valrefen.UI;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Runtime.Versioning;
using System.Windows.Forms;

namespace Valrefen.HeliosViewer
{
    [DesignerGenerated()]
    [SupportedOSPlatform("windows")]
    public class AboutForm : ValrefenForm
    {

        private string ProductNameId;

        private string ProductFullName;

        private string ProductFullNameAndVersion;

        private string CompanyFullName;

        private int CopyrightYear;

        private Bitmap FormIcon;

        private Bitmap BannerImage;

        private string DocumentationFolderPath;

        private string RootWebsiteUrl;

        private IContainer components;

        internal Button btnClose;
        internal PictureBox picBanner;
        internal TextBox txtProductVersion;
        internal TextBox txtProductName;
        internal TextBox txtCopyright;
        internal Label Label1;
        internal Label Label2;
        internal TextBox txtByHeart;
        internal Label Label3;
        internal Label Label4;
        internal Panel Panel1;
        internal LinkLabel labInfoNCalc;
        internal LinkLabel labInfoDotNetZip;
        internal LinkLabel labInfoOpenTK;
        internal LinkLabel labWebsiteOpenTK;
        internal LinkLabel labWebsiteDevExpress;
        internal LinkLabel labWebsiteCommunityToolkit;
        internal LinkLabel labInfoCommunityToolkit;
        internal LinkLabel labEndUserLicenseAgreement;
        internal Button btnSystemInformation;
        internal LinkLabel labWebsiteNetTopologySuite;
        internal LinkLabel labInfoNetTopologySuite;
        internal LinkLabel labWebsitePoly2Tri;
        internal LinkLabel labInfoPoly2Tri;
        internal LinkLabel labWebsiteGLIntercept;
        internal LinkLabel labInfoGLIntercept;
        internal FlowLayoutPanel FlowLayoutPanel1;
        internal LinkLabel labInfoTriangleNet;
        internal LinkLabel labWebsite7zip;
        internal LinkLabel labInfo7zip;
        internal LinkLabel labWebsiteMoreLinq;
        internal LinkLabel labInfoMoreLinq;
        internal LinkLabel labInfoSevenZipSharp;
        internal LinkLabel labWebsiteJsonNet;
        internal LinkLabel labInfoJsonNet;
        internal LinkLabel labWebsiteDotNetCharting;
        internal LinkLabel labWebsiteSqlite;
        internal LinkLabel labInfoSqlite;
        internal LinkLabel labWebsiteMicrosoft;
        internal LinkLabel labWebsiteDotNetZip;
        internal LinkLabel labWebsiteNCalc;
        internal LinkLabel labWebsitePolyBoolean;
        internal LinkLabel labWebsiteTriangleNet;
        internal LinkLabel labWebsiteSevenZipSharp;

        public AboutForm(string productNameId, string productFullName, string productFullNameAndVersion, string companyFullName, int copyrightYear, Bitmap formIcon, Bitmap bannerImage, string documentationFolderPath, string rootWebsiteUrl)
        {
            InitializeComponent();
            ProductNameId = productNameId;
            ProductFullName = productFullName;
            ProductFullNameAndVersion = productFullNameAndVersion;
            CompanyFullName = companyFullName;
            CopyrightYear = copyrightYear;
            FormIcon = formIcon;
            BannerImage = bannerImage;
            DocumentationFolderPath = documentationFolderPath;
            RootWebsiteUrl = rootWebsiteUrl;
        }

        private void AboutForm_Load(object sender, EventArgs e)
        {
            {
                Icon = Icon.FromHandle(FormIcon.GetHicon());
                Text = "About " + ProductFullName;
                picBanner.Image = BannerImage;

                string productFullName = ProductFullName;
                string productFullNameAndVersion = ProductFullNameAndVersion;
                txtProductName.Text = productFullName ?? "";
                txtProductVersion.Text = productFullNameAndVersion ?? "";
                txtCopyright.Text = $"© Copyright {CopyrightYear}-{DateTime.Now.Year} {CompanyFullName}  All rights reserved.";
                
                string heliosFileName = HeliosWrapper.HeliosFilePath;
                if (File.Exists(heliosFileName))
                {
                    var heliosStandalone = new HeliosStandalone();
                    FileVersionInfo heliosAssemblyFileVersionInfo = FileVersionInfo.GetVersionInfo(heliosFileName);
                    txtByHeart.Text = heliosAssemblyFileVersionInfo.ProductName ?? "";
                    txtByHeart.Text = (txtByHeart.Text + Environment.NewLine + heliosAssemblyFileVersionInfo.ProductName);
                    
                    string heliosCopyright= heliosAssemblyFileVersionInfo.LegalCopyright;
                    heliosCopyright = heliosCopyright.Replace("byHeart","SunTracker Technologies Ltd.");
                    heliosCopyright = heliosCopyright.Replace("Consultants Limited", "");
                    txtByHeart.Text = (txtByHeart.Text + Environment.NewLine + heliosCopyright);

                }


            }
        }

        private void labEndUserLicenseAgreement_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            MiscellaneousExtensions.OpenWithTextEditor(Path.Combine(DocumentationFolderPath, ProductNameId + "_EndUserLicenseAgreement.rtf"));
        }

        private void labWebsiteOpenTK_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            Web.OpenWithBrowser("https://github.com/opentk/opentk");
        }

        private void labWebsiteGLIntercept_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            Web.OpenWithBrowser("http://code.google.com/p/glintercept/");
        }

        private void labWebsite7zip_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            Web.OpenWithBrowser("http://www.7-zip.org/");
        }

        private void labWebsiteNetTopologySuite_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            Web.OpenWithBrowser("https://github.com/NetTopologySuite/NetTopologySuite");
        }

        private void labWebsitePoly2Tri_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            Web.OpenWithBrowser("http://code.google.com/p/poly2tri/");
        }

        private void labWebsiteMoreLinq_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            Web.OpenWithBrowser("https://morelinq.github.io/");
        }

        private void labWebsiteSqlite_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            Web.OpenWithBrowser("http://www.sqlite.org/");
        }

        private void labWebsiteJsonNet_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            Web.OpenWithBrowser("http://www.newtonsoft.com/json");
        }

        private void labInfoOpenTK_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            MiscellaneousExtensions.OpenWithTextEditor(Path.Combine(DocumentationFolderPath, "OpenTK License Information.txt"));
        }

        private void labInfoGLIntercept_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            MiscellaneousExtensions.OpenWithTextEditor(Path.Combine(DocumentationFolderPath, "GLIntercept License Information.txt"));
        }

        private void labInfoDotNetZip_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            MiscellaneousExtensions.OpenWithTextEditor(Path.Combine(DocumentationFolderPath, "DotNetZip License Information.txt"));
        }

        private void labInfo7zip_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            MiscellaneousExtensions.OpenWithTextEditor(Path.Combine(DocumentationFolderPath, "7za License Information.txt"));
        }

        private void labInfoSevenZipSharp_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            MiscellaneousExtensions.OpenWithTextEditor(Path.Combine(DocumentationFolderPath, "SevenZipSharp License Information.txt"));
        }

        private void labInfoNCalc_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            MiscellaneousExtensions.OpenWithTextEditor(Path.Combine(DocumentationFolderPath, "NCalc License Information.txt"));
        }

        private void labInfoNetTopologySuite_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            MiscellaneousExtensions.OpenWithTextEditor(Path.Combine(DocumentationFolderPath, "NetTopologySuite License Information.txt"));
        }

        private void labInfoPoly2Tri_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            MiscellaneousExtensions.OpenWithTextEditor(Path.Combine(DocumentationFolderPath, "Poly2Tri License Information.txt"));
        }

        private void labInfoTriangleNet_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            MiscellaneousExtensions.OpenWithTextEditor(Path.Combine(DocumentationFolderPath, "Triangle.NET License Information.txt"));
        }

        private void labInfoMoreLinq_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            MiscellaneousExtensions.OpenWithTextEditor(Path.Combine(DocumentationFolderPath, "MoreLinq License Information.txt"));
        }

        private void labInfoSqlite_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            MiscellaneousExtensions.OpenWithTextEditor(Path.Combine(DocumentationFolderPath, "SQLite License Information.txt"));
        }

        private void labInfoJsonNet_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            MiscellaneousExtensions.OpenWithTextEditor(Path.Combine(DocumentationFolderPath, "Json.Net License Information.txt"));
        }

        private void labWebsiteDevExpress_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            Web.OpenWithBrowser("http://www.devexpress.com");
        }

        private void labWebsiteCommunityToolkit_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            Web.OpenWithBrowser("https://github.com/CommunityToolkit/dotnet");
        }

        private void labInfoCommunityToolkit_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            MiscellaneousExtensions.OpenWithTextEditor(Path.Combine(DocumentationFolderPath, "CommunityToolkit License Information.txt"));
        }

        private void labWebsiteDotNetCharting_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            Web.OpenWithBrowser("http://www.dotnetcharting.com/");
        }

        private void labWebsiteMicrosoft_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            Web.OpenWithBrowser("http://www.microsoft.com/");
        }

        private void btnSystemInformation_Click(object sender, EventArgs e)
        {
            object value = ValrefenSystemInfo.GetSystemInfo();
            using Valrefen.UI.BasicSettingsForm basicSettingsForm = new(value);
            basicSettingsForm.Text = ProductFullNameAndVersion + " -- System Information";
            basicSettingsForm.ShowDialog();
        }

        [DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            try
            {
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

        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            btnClose = new Button();
            picBanner = new PictureBox();
            txtProductVersion = new TextBox();
            txtProductName = new TextBox();
            txtCopyright = new TextBox();
            Label1 = new Label();
            Label2 = new Label();
            txtByHeart = new TextBox();
            Label3 = new Label();
            Label4 = new Label();
            Panel1 = new Panel();
            FlowLayoutPanel1 = new FlowLayoutPanel();
            labWebsiteOpenTK = new LinkLabel();
            labWebsiteOpenTK.LinkClicked += new LinkLabelLinkClickedEventHandler(labWebsiteOpenTK_LinkClicked);
            labInfoOpenTK = new LinkLabel();
            labInfoOpenTK.LinkClicked += new LinkLabelLinkClickedEventHandler(labInfoOpenTK_LinkClicked);
            labWebsiteGLIntercept = new LinkLabel();
            labWebsiteGLIntercept.LinkClicked += new LinkLabelLinkClickedEventHandler(labWebsiteGLIntercept_LinkClicked);
            labInfoGLIntercept = new LinkLabel();
            labInfoGLIntercept.LinkClicked += new LinkLabelLinkClickedEventHandler(labInfoGLIntercept_LinkClicked);
            labWebsiteDotNetZip = new LinkLabel();
            labInfoDotNetZip = new LinkLabel();
            labInfoDotNetZip.LinkClicked += new LinkLabelLinkClickedEventHandler(labInfoDotNetZip_LinkClicked);
            labWebsite7zip = new LinkLabel();
            labWebsite7zip.LinkClicked += new LinkLabelLinkClickedEventHandler(labWebsite7zip_LinkClicked);
            labInfo7zip = new LinkLabel();
            labInfo7zip.LinkClicked += new LinkLabelLinkClickedEventHandler(labInfo7zip_LinkClicked);
            labWebsiteSevenZipSharp = new LinkLabel();
            labInfoSevenZipSharp = new LinkLabel();
            labInfoSevenZipSharp.LinkClicked += new LinkLabelLinkClickedEventHandler(labInfoSevenZipSharp_LinkClicked);
            labWebsiteNCalc = new LinkLabel();
            labInfoNCalc = new LinkLabel();
            labInfoNCalc.LinkClicked += new LinkLabelLinkClickedEventHandler(labInfoNCalc_LinkClicked);
            labWebsiteNetTopologySuite = new LinkLabel();
            labWebsiteNetTopologySuite.LinkClicked += new LinkLabelLinkClickedEventHandler(labWebsiteNetTopologySuite_LinkClicked);
            labInfoNetTopologySuite = new LinkLabel();
            labInfoNetTopologySuite.LinkClicked += new LinkLabelLinkClickedEventHandler(labInfoNetTopologySuite_LinkClicked);
            labWebsitePoly2Tri = new LinkLabel();
            labWebsitePoly2Tri.LinkClicked += new LinkLabelLinkClickedEventHandler(labWebsitePoly2Tri_LinkClicked);
            labInfoPoly2Tri = new LinkLabel();
            labInfoPoly2Tri.LinkClicked += new LinkLabelLinkClickedEventHandler(labInfoPoly2Tri_LinkClicked);
            labWebsiteTriangleNet = new LinkLabel();
            labInfoTriangleNet = new LinkLabel();
            labInfoTriangleNet.LinkClicked += new LinkLabelLinkClickedEventHandler(labInfoTriangleNet_LinkClicked);
            labWebsiteMoreLinq = new LinkLabel();
            labWebsiteMoreLinq.LinkClicked += new LinkLabelLinkClickedEventHandler(labWebsiteMoreLinq_LinkClicked);
            labInfoMoreLinq = new LinkLabel();
            labInfoMoreLinq.LinkClicked += new LinkLabelLinkClickedEventHandler(labInfoMoreLinq_LinkClicked);
            labWebsiteSqlite = new LinkLabel();
            labWebsiteSqlite.LinkClicked += new LinkLabelLinkClickedEventHandler(labWebsiteSqlite_LinkClicked);
            labInfoSqlite = new LinkLabel();
            labInfoSqlite.LinkClicked += new LinkLabelLinkClickedEventHandler(labInfoSqlite_LinkClicked);
            labWebsiteJsonNet = new LinkLabel();
            labWebsiteJsonNet.LinkClicked += new LinkLabelLinkClickedEventHandler(labWebsiteJsonNet_LinkClicked);
            labInfoJsonNet = new LinkLabel();
            labInfoJsonNet.LinkClicked += new LinkLabelLinkClickedEventHandler(labInfoJsonNet_LinkClicked);
            labWebsitePolyBoolean = new LinkLabel();
            labWebsiteDevExpress = new LinkLabel();
            labWebsiteDevExpress.LinkClicked += new LinkLabelLinkClickedEventHandler(labWebsiteDevExpress_LinkClicked);
            labWebsiteCommunityToolkit = new LinkLabel();
            labWebsiteCommunityToolkit.LinkClicked += new LinkLabelLinkClickedEventHandler(labWebsiteCommunityToolkit_LinkClicked);
            labInfoCommunityToolkit = new LinkLabel();
            labInfoCommunityToolkit.LinkClicked += new LinkLabelLinkClickedEventHandler(labInfoCommunityToolkit_LinkClicked);
            labWebsiteDotNetCharting = new LinkLabel();
            labWebsiteDotNetCharting.LinkClicked += new LinkLabelLinkClickedEventHandler(labWebsiteDotNetCharting_LinkClicked);
            labWebsiteMicrosoft = new LinkLabel();
            labWebsiteMicrosoft.LinkClicked += new LinkLabelLinkClickedEventHandler(labWebsiteMicrosoft_LinkClicked);
            labEndUserLicenseAgreement = new LinkLabel();
            labEndUserLicenseAgreement.LinkClicked += new LinkLabelLinkClickedEventHandler(labEndUserLicenseAgreement_LinkClicked);
            btnSystemInformation = new Button();
            btnSystemInformation.Click += new EventHandler(btnSystemInformation_Click);
            ((System.ComponentModel.ISupportInitialize)picBanner).BeginInit();
            Panel1.SuspendLayout();
            FlowLayoutPanel1.SuspendLayout();
            SuspendLayout();
            // 
            // btnClose
            // 
            btnClose.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnClose.DialogResult = DialogResult.OK;
            btnClose.Location = new Point(472, 526);
            btnClose.Name = "btnClose";
            btnClose.Size = new Size(75, 23);
            btnClose.TabIndex = 0;
            btnClose.Text = "Close";
            btnClose.UseVisualStyleBackColor = true;
            // 
            // picBanner
            // 
            picBanner.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            picBanner.BackColor = Color.White;
            picBanner.BackgroundImageLayout = ImageLayout.Center;
            picBanner.BorderStyle = BorderStyle.Fixed3D;
            picBanner.Location = new Point(12, 12);
            picBanner.Name = "picBanner";
            picBanner.Size = new Size(535, 109);
            picBanner.SizeMode = PictureBoxSizeMode.Zoom;
            picBanner.TabIndex = 2;
            picBanner.TabStop = false;
            // 
            // txtProductVersion
            // 
            txtProductVersion.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            txtProductVersion.Font = new Font("Consolas", 15.75f, FontStyle.Regular, GraphicsUnit.Point, 0);
            txtProductVersion.Location = new Point(227, 165);
            txtProductVersion.Name = "txtProductVersion";
            txtProductVersion.ReadOnly = true;
            txtProductVersion.Size = new Size(320, 32);
            txtProductVersion.TabIndex = 0;
            txtProductVersion.Text = "Product ####.#.#.#####";
            txtProductVersion.TextAlign = HorizontalAlignment.Center;
            // 
            // txtProductName
            // 
            txtProductName.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            txtProductName.Font = new Font("Consolas", 15.75f, FontStyle.Regular, GraphicsUnit.Point, 0);
            txtProductName.Location = new Point(227, 127);
            txtProductName.Name = "txtProductName";
            txtProductName.ReadOnly = true;
            txtProductName.Size = new Size(320, 32);
            txtProductName.TabIndex = 1;
            txtProductName.Text = "Product #### Release #";
            txtProductName.TextAlign = HorizontalAlignment.Center;
            // 
            // txtCopyright
            // 
            txtCopyright.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            txtCopyright.BorderStyle = BorderStyle.None;
            txtCopyright.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            txtCopyright.Location = new Point(16, 203);
            txtCopyright.Name = "txtCopyright";
            txtCopyright.ReadOnly = true;
            txtCopyright.Size = new Size(531, 13);
            txtCopyright.TabIndex = 3;
            txtCopyright.Text = "© Copyright 2011 Example Vendor Ltd.  All rights reserved.";
            // 
            // Label1
            // 
            Label1.AutoSize = true;
            Label1.Font = new Font("Consolas", 15.75f, FontStyle.Regular, GraphicsUnit.Point, 0);
            Label1.Location = new Point(12, 130);
            Label1.Name = "Label1";
            Label1.Size = new Size(166, 24);
            Label1.TabIndex = 4;
            Label1.Text = "Product Name:";
            // 
            // Label2
            // 
            Label2.AutoSize = true;
            Label2.Font = new Font("Consolas", 15.75f, FontStyle.Regular, GraphicsUnit.Point, 0);
            Label2.Location = new Point(12, 168);
            Label2.Name = "Label2";
            Label2.Size = new Size(202, 24);
            Label2.TabIndex = 5;
            Label2.Text = "Product Version:";
            // 
            // txtByHeart
            // 
            txtByHeart.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            txtByHeart.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            txtByHeart.Location = new Point(12, 269);
            txtByHeart.Multiline = true;
            txtByHeart.Name = "txtByHeart";
            txtByHeart.ReadOnly = true;
            txtByHeart.Size = new Size(535, 45);
            txtByHeart.TabIndex = 6;
            txtByHeart.Text = "Helios";
            // 
            // Label3
            // 
            Label3.AutoSize = true;
            Label3.Font = new Font("Consolas", 9.75f, FontStyle.Bold, GraphicsUnit.Point, 0);
            Label3.Location = new Point(13, 251);
            Label3.Name = "Label3";
            Label3.Size = new Size(133, 15);
            Label3.TabIndex = 7;
            Label3.Text = "Calculation Engine";
            // 
            // Label4
            // 
            Label4.AutoSize = true;
            Label4.Font = new Font("Consolas", 9.75f, FontStyle.Bold, GraphicsUnit.Point, 0);
            Label4.Location = new Point(13, 328);
            Label4.Name = "Label4";
            Label4.Size = new Size(287, 15);
            Label4.TabIndex = 8;
            Label4.Text = "Thanks to Third Party Software Providers";
            // 
            // Panel1
            // 
            Panel1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            Panel1.BorderStyle = BorderStyle.Fixed3D;
            Panel1.Controls.Add(FlowLayoutPanel1);
            Panel1.Location = new Point(16, 346);
            Panel1.Name = "Panel1";
            Panel1.Padding = new Padding(3);
            Panel1.Size = new Size(531, 174);
            Panel1.TabIndex = 10;
            // 
            // FlowLayoutPanel1
            // 
            FlowLayoutPanel1.AutoScroll = true;
            FlowLayoutPanel1.Controls.Add(labWebsiteOpenTK);
            FlowLayoutPanel1.Controls.Add(labInfoOpenTK);
            FlowLayoutPanel1.Controls.Add(labWebsiteGLIntercept);
            FlowLayoutPanel1.Controls.Add(labInfoGLIntercept);
            FlowLayoutPanel1.Controls.Add(labWebsiteDotNetZip);
            FlowLayoutPanel1.Controls.Add(labInfoDotNetZip);
            FlowLayoutPanel1.Controls.Add(labWebsite7zip);
            FlowLayoutPanel1.Controls.Add(labInfo7zip);
            FlowLayoutPanel1.Controls.Add(labWebsiteSevenZipSharp);
            FlowLayoutPanel1.Controls.Add(labInfoSevenZipSharp);
            FlowLayoutPanel1.Controls.Add(labWebsiteNCalc);
            FlowLayoutPanel1.Controls.Add(labInfoNCalc);
            FlowLayoutPanel1.Controls.Add(labWebsiteNetTopologySuite);
            FlowLayoutPanel1.Controls.Add(labInfoNetTopologySuite);
            FlowLayoutPanel1.Controls.Add(labWebsitePoly2Tri);
            FlowLayoutPanel1.Controls.Add(labInfoPoly2Tri);
            FlowLayoutPanel1.Controls.Add(labWebsiteTriangleNet);
            FlowLayoutPanel1.Controls.Add(labInfoTriangleNet);
            FlowLayoutPanel1.Controls.Add(labWebsiteMoreLinq);
            FlowLayoutPanel1.Controls.Add(labInfoMoreLinq);
            FlowLayoutPanel1.Controls.Add(labWebsiteSqlite);
            FlowLayoutPanel1.Controls.Add(labInfoSqlite);
            FlowLayoutPanel1.Controls.Add(labWebsiteJsonNet);
            FlowLayoutPanel1.Controls.Add(labInfoJsonNet);
            FlowLayoutPanel1.Controls.Add(labWebsitePolyBoolean);
            FlowLayoutPanel1.Controls.Add(labWebsiteDevExpress);
            FlowLayoutPanel1.Controls.Add(labWebsiteCommunityToolkit);
            FlowLayoutPanel1.Controls.Add(labInfoCommunityToolkit);
            FlowLayoutPanel1.Controls.Add(labWebsiteDotNetCharting);
            FlowLayoutPanel1.Controls.Add(labWebsiteMicrosoft);
            FlowLayoutPanel1.Dock = DockStyle.Fill;
            FlowLayoutPanel1.Location = new Point(3, 3);
            FlowLayoutPanel1.Name = "FlowLayoutPanel1";
            FlowLayoutPanel1.Size = new Size(521, 164);
            FlowLayoutPanel1.TabIndex = 10;
            // 
            // labWebsiteOpenTK
            // 
            labWebsiteOpenTK.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            labWebsiteOpenTK.Location = new Point(3, 3);
            labWebsiteOpenTK.Margin = new Padding(3);
            labWebsiteOpenTK.Name = "labWebsiteOpenTK";
            labWebsiteOpenTK.Size = new Size(200, 13);
            labWebsiteOpenTK.TabIndex = 3;
            labWebsiteOpenTK.TabStop = true;
            labWebsiteOpenTK.Text = "OpenTK (Open Toolkit Library)";
            labWebsiteOpenTK.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // labInfoOpenTK
            // 
            FlowLayoutPanel1.SetFlowBreak(labInfoOpenTK, true);
            labInfoOpenTK.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            labInfoOpenTK.Location = new Point(209, 3);
            labInfoOpenTK.Margin = new Padding(3);
            labInfoOpenTK.Name = "labInfoOpenTK";
            labInfoOpenTK.Size = new Size(120, 13);
            labInfoOpenTK.TabIndex = 6;
            labInfoOpenTK.TabStop = true;
            labInfoOpenTK.Text = "Copyright && License";
            labInfoOpenTK.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // labWebsiteGLIntercept
            // 
            labWebsiteGLIntercept.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            labWebsiteGLIntercept.Location = new Point(3, 22);
            labWebsiteGLIntercept.Margin = new Padding(3);
            labWebsiteGLIntercept.Name = "labWebsiteGLIntercept";
            labWebsiteGLIntercept.Size = new Size(200, 13);
            labWebsiteGLIntercept.TabIndex = 24;
            labWebsiteGLIntercept.TabStop = true;
            labWebsiteGLIntercept.Text = "GLIntercept";
            labWebsiteGLIntercept.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // labInfoGLIntercept
            // 
            FlowLayoutPanel1.SetFlowBreak(labInfoGLIntercept, true);
            labInfoGLIntercept.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            labInfoGLIntercept.Location = new Point(209, 22);
            labInfoGLIntercept.Margin = new Padding(3);
            labInfoGLIntercept.Name = "labInfoGLIntercept";
            labInfoGLIntercept.Size = new Size(120, 13);
            labInfoGLIntercept.TabIndex = 25;
            labInfoGLIntercept.TabStop = true;
            labInfoGLIntercept.Text = "Copyright && License";
            labInfoGLIntercept.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // labWebsiteDotNetZip
            // 
            labWebsiteDotNetZip.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            labWebsiteDotNetZip.Location = new Point(3, 41);
            labWebsiteDotNetZip.Margin = new Padding(3);
            labWebsiteDotNetZip.Name = "labWebsiteDotNetZip";
            labWebsiteDotNetZip.Size = new Size(200, 13);
            labWebsiteDotNetZip.TabIndex = 5;
            labWebsiteDotNetZip.TabStop = true;
            labWebsiteDotNetZip.Text = "DotNetZip";
            labWebsiteDotNetZip.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // labInfoDotNetZip
            // 
            FlowLayoutPanel1.SetFlowBreak(labInfoDotNetZip, true);
            labInfoDotNetZip.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            labInfoDotNetZip.Location = new Point(209, 41);
            labInfoDotNetZip.Margin = new Padding(3);
            labInfoDotNetZip.Name = "labInfoDotNetZip";
            labInfoDotNetZip.Size = new Size(120, 13);
            labInfoDotNetZip.TabIndex = 7;
            labInfoDotNetZip.TabStop = true;
            labInfoDotNetZip.Text = "Copyright && License";
            labInfoDotNetZip.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // labWebsite7zip
            // 
            labWebsite7zip.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            labWebsite7zip.Location = new Point(3, 60);
            labWebsite7zip.Margin = new Padding(3);
            labWebsite7zip.Name = "labWebsite7zip";
            labWebsite7zip.Size = new Size(200, 13);
            labWebsite7zip.TabIndex = 30;
            labWebsite7zip.TabStop = true;
            labWebsite7zip.Text = "7zip";
            labWebsite7zip.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // labInfo7zip
            // 
            FlowLayoutPanel1.SetFlowBreak(labInfo7zip, true);
            labInfo7zip.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            labInfo7zip.Location = new Point(209, 60);
            labInfo7zip.Margin = new Padding(3);
            labInfo7zip.Name = "labInfo7zip";
            labInfo7zip.Size = new Size(120, 13);
            labInfo7zip.TabIndex = 31;
            labInfo7zip.TabStop = true;
            labInfo7zip.Text = "Copyright && License";
            labInfo7zip.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // labWebsiteSevenZipSharp
            // 
            labWebsiteSevenZipSharp.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            labWebsiteSevenZipSharp.Location = new Point(3, 79);
            labWebsiteSevenZipSharp.Margin = new Padding(3);
            labWebsiteSevenZipSharp.Name = "labWebsiteSevenZipSharp";
            labWebsiteSevenZipSharp.Size = new Size(200, 13);
            labWebsiteSevenZipSharp.TabIndex = 34;
            labWebsiteSevenZipSharp.TabStop = true;
            labWebsiteSevenZipSharp.Text = "Seven Zip Sharp";
            labWebsiteSevenZipSharp.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // labInfoSevenZipSharp
            // 
            FlowLayoutPanel1.SetFlowBreak(labInfoSevenZipSharp, true);
            labInfoSevenZipSharp.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            labInfoSevenZipSharp.Location = new Point(209, 79);
            labInfoSevenZipSharp.Margin = new Padding(3);
            labInfoSevenZipSharp.Name = "labInfoSevenZipSharp";
            labInfoSevenZipSharp.Size = new Size(120, 13);
            labInfoSevenZipSharp.TabIndex = 35;
            labInfoSevenZipSharp.TabStop = true;
            labInfoSevenZipSharp.Text = "Copyright && License";
            labInfoSevenZipSharp.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // labWebsiteNCalc
            // 
            labWebsiteNCalc.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            labWebsiteNCalc.Location = new Point(3, 98);
            labWebsiteNCalc.Margin = new Padding(3);
            labWebsiteNCalc.Name = "labWebsiteNCalc";
            labWebsiteNCalc.Size = new Size(200, 13);
            labWebsiteNCalc.TabIndex = 4;
            labWebsiteNCalc.TabStop = true;
            labWebsiteNCalc.Text = "NCalc";
            labWebsiteNCalc.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // labInfoNCalc
            // 
            FlowLayoutPanel1.SetFlowBreak(labInfoNCalc, true);
            labInfoNCalc.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            labInfoNCalc.Location = new Point(209, 98);
            labInfoNCalc.Margin = new Padding(3);
            labInfoNCalc.Name = "labInfoNCalc";
            labInfoNCalc.Size = new Size(120, 13);
            labInfoNCalc.TabIndex = 8;
            labInfoNCalc.TabStop = true;
            labInfoNCalc.Text = "Copyright && License";
            labInfoNCalc.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // labWebsiteNetTopologySuite
            // 
            labWebsiteNetTopologySuite.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            labWebsiteNetTopologySuite.Location = new Point(3, 117);
            labWebsiteNetTopologySuite.Margin = new Padding(3);
            labWebsiteNetTopologySuite.Name = "labWebsiteNetTopologySuite";
            labWebsiteNetTopologySuite.Size = new Size(200, 13);
            labWebsiteNetTopologySuite.TabIndex = 15;
            labWebsiteNetTopologySuite.TabStop = true;
            labWebsiteNetTopologySuite.Text = "Net Topology Suite";
            labWebsiteNetTopologySuite.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // labInfoNetTopologySuite
            // 
            FlowLayoutPanel1.SetFlowBreak(labInfoNetTopologySuite, true);
            labInfoNetTopologySuite.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            labInfoNetTopologySuite.Location = new Point(209, 117);
            labInfoNetTopologySuite.Margin = new Padding(3);
            labInfoNetTopologySuite.Name = "labInfoNetTopologySuite";
            labInfoNetTopologySuite.Size = new Size(120, 13);
            labInfoNetTopologySuite.TabIndex = 15;
            labInfoNetTopologySuite.TabStop = true;
            labInfoNetTopologySuite.Text = "Copyright && License";
            labInfoNetTopologySuite.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // labWebsitePoly2Tri
            // 
            labWebsitePoly2Tri.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            labWebsitePoly2Tri.Location = new Point(3, 136);
            labWebsitePoly2Tri.Margin = new Padding(3);
            labWebsitePoly2Tri.Name = "labWebsitePoly2Tri";
            labWebsitePoly2Tri.Size = new Size(200, 13);
            labWebsitePoly2Tri.TabIndex = 21;
            labWebsitePoly2Tri.TabStop = true;
            labWebsitePoly2Tri.Text = "Poly2Tri";
            labWebsitePoly2Tri.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // labInfoPoly2Tri
            // 
            FlowLayoutPanel1.SetFlowBreak(labInfoPoly2Tri, true);
            labInfoPoly2Tri.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            labInfoPoly2Tri.Location = new Point(209, 136);
            labInfoPoly2Tri.Margin = new Padding(3);
            labInfoPoly2Tri.Name = "labInfoPoly2Tri";
            labInfoPoly2Tri.Size = new Size(120, 13);
            labInfoPoly2Tri.TabIndex = 22;
            labInfoPoly2Tri.TabStop = true;
            labInfoPoly2Tri.Text = "Copyright && License";
            labInfoPoly2Tri.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // labWebsiteTriangleNet
            // 
            labWebsiteTriangleNet.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            labWebsiteTriangleNet.Location = new Point(3, 155);
            labWebsiteTriangleNet.Margin = new Padding(3);
            labWebsiteTriangleNet.Name = "labWebsiteTriangleNet";
            labWebsiteTriangleNet.Size = new Size(200, 13);
            labWebsiteTriangleNet.TabIndex = 27;
            labWebsiteTriangleNet.TabStop = true;
            labWebsiteTriangleNet.Text = "Triangle.NET";
            labWebsiteTriangleNet.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // labInfoTriangleNet
            // 
            FlowLayoutPanel1.SetFlowBreak(labInfoTriangleNet, true);
            labInfoTriangleNet.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            labInfoTriangleNet.Location = new Point(209, 155);
            labInfoTriangleNet.Margin = new Padding(3);
            labInfoTriangleNet.Name = "labInfoTriangleNet";
            labInfoTriangleNet.Size = new Size(120, 13);
            labInfoTriangleNet.TabIndex = 28;
            labInfoTriangleNet.TabStop = true;
            labInfoTriangleNet.Text = "Copyright && License";
            labInfoTriangleNet.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // labWebsiteMoreLinq
            // 
            labWebsiteMoreLinq.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            labWebsiteMoreLinq.Location = new Point(3, 174);
            labWebsiteMoreLinq.Margin = new Padding(3);
            labWebsiteMoreLinq.Name = "labWebsiteMoreLinq";
            labWebsiteMoreLinq.Size = new Size(200, 13);
            labWebsiteMoreLinq.TabIndex = 32;
            labWebsiteMoreLinq.TabStop = true;
            labWebsiteMoreLinq.Text = "MoreLinq";
            labWebsiteMoreLinq.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // labInfoMoreLinq
            // 
            FlowLayoutPanel1.SetFlowBreak(labInfoMoreLinq, true);
            labInfoMoreLinq.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            labInfoMoreLinq.Location = new Point(209, 174);
            labInfoMoreLinq.Margin = new Padding(3);
            labInfoMoreLinq.Name = "labInfoMoreLinq";
            labInfoMoreLinq.Size = new Size(120, 13);
            labInfoMoreLinq.TabIndex = 33;
            labInfoMoreLinq.TabStop = true;
            labInfoMoreLinq.Text = "Copyright && License";
            labInfoMoreLinq.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // labWebsiteSqlite
            // 
            labWebsiteSqlite.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            labWebsiteSqlite.Location = new Point(3, 193);
            labWebsiteSqlite.Margin = new Padding(3);
            labWebsiteSqlite.Name = "labWebsiteSqlite";
            labWebsiteSqlite.Size = new Size(200, 13);
            labWebsiteSqlite.TabIndex = 39;
            labWebsiteSqlite.TabStop = true;
            labWebsiteSqlite.Text = "SQLite";
            labWebsiteSqlite.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // labInfoSqlite
            // 
            FlowLayoutPanel1.SetFlowBreak(labInfoSqlite, true);
            labInfoSqlite.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            labInfoSqlite.Location = new Point(209, 193);
            labInfoSqlite.Margin = new Padding(3);
            labInfoSqlite.Name = "labInfoSqlite";
            labInfoSqlite.Size = new Size(120, 13);
            labInfoSqlite.TabIndex = 40;
            labInfoSqlite.TabStop = true;
            labInfoSqlite.Text = "Copyright && License";
            labInfoSqlite.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // labWebsiteJsonNet
            // 
            labWebsiteJsonNet.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            labWebsiteJsonNet.Location = new Point(3, 212);
            labWebsiteJsonNet.Margin = new Padding(3);
            labWebsiteJsonNet.Name = "labWebsiteJsonNet";
            labWebsiteJsonNet.Size = new Size(200, 13);
            labWebsiteJsonNet.TabIndex = 36;
            labWebsiteJsonNet.TabStop = true;
            labWebsiteJsonNet.Text = "Json.NET";
            labWebsiteJsonNet.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // labInfoJsonNet
            // 
            FlowLayoutPanel1.SetFlowBreak(labInfoJsonNet, true);
            labInfoJsonNet.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            labInfoJsonNet.Location = new Point(209, 212);
            labInfoJsonNet.Margin = new Padding(3);
            labInfoJsonNet.Name = "labInfoJsonNet";
            labInfoJsonNet.Size = new Size(120, 13);
            labInfoJsonNet.TabIndex = 37;
            labInfoJsonNet.TabStop = true;
            labInfoJsonNet.Text = "Copyright && License";
            labInfoJsonNet.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // labWebsitePolyBoolean
            // 
            FlowLayoutPanel1.SetFlowBreak(labWebsitePolyBoolean, true);
            labWebsitePolyBoolean.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            labWebsitePolyBoolean.Location = new Point(3, 231);
            labWebsitePolyBoolean.Margin = new Padding(3);
            labWebsitePolyBoolean.Name = "labWebsitePolyBoolean";
            labWebsitePolyBoolean.Size = new Size(200, 13);
            labWebsitePolyBoolean.TabIndex = 10;
            labWebsitePolyBoolean.TabStop = true;
            labWebsitePolyBoolean.Text = "PolyBoolean";
            labWebsitePolyBoolean.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // labWebsiteDevExpress
            // 
            FlowLayoutPanel1.SetFlowBreak(labWebsiteDevExpress, true);
            labWebsiteDevExpress.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            labWebsiteDevExpress.Location = new Point(3, 250);
            labWebsiteDevExpress.Margin = new Padding(3);
            labWebsiteDevExpress.Name = "labWebsiteDevExpress";
            labWebsiteDevExpress.Size = new Size(200, 13);
            labWebsiteDevExpress.TabIndex = 14;
            labWebsiteDevExpress.TabStop = true;
            labWebsiteDevExpress.Text = "DevExpress";
            labWebsiteDevExpress.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // labWebsiteCommunityToolkit
            // 
            labWebsiteCommunityToolkit.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            labWebsiteCommunityToolkit.Location = new Point(3, 269);
            labWebsiteCommunityToolkit.Margin = new Padding(3);
            labWebsiteCommunityToolkit.Name = "labWebsiteCommunityToolkit";
            labWebsiteCommunityToolkit.Size = new Size(200, 13);
            labWebsiteCommunityToolkit.TabIndex = 42;
            labWebsiteCommunityToolkit.TabStop = true;
            labWebsiteCommunityToolkit.Text = ".NET Community Toolkit (MVVM)";
            labWebsiteCommunityToolkit.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // labInfoCommunityToolkit
            // 
            FlowLayoutPanel1.SetFlowBreak(labInfoCommunityToolkit, true);
            labInfoCommunityToolkit.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            labInfoCommunityToolkit.Location = new Point(209, 269);
            labInfoCommunityToolkit.Margin = new Padding(3);
            labInfoCommunityToolkit.Name = "labInfoCommunityToolkit";
            labInfoCommunityToolkit.Size = new Size(120, 13);
            labInfoCommunityToolkit.TabIndex = 43;
            labInfoCommunityToolkit.TabStop = true;
            labInfoCommunityToolkit.Text = "Copyright && License";
            labInfoCommunityToolkit.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // labWebsiteDotNetCharting
            // 
            FlowLayoutPanel1.SetFlowBreak(labWebsiteDotNetCharting, true);
            labWebsiteDotNetCharting.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            labWebsiteDotNetCharting.Location = new Point(3, 288);
            labWebsiteDotNetCharting.Margin = new Padding(3);
            labWebsiteDotNetCharting.Name = "labWebsiteDotNetCharting";
            labWebsiteDotNetCharting.Size = new Size(200, 13);
            labWebsiteDotNetCharting.TabIndex = 38;
            labWebsiteDotNetCharting.TabStop = true;
            labWebsiteDotNetCharting.Text = "Dot Net Charting";
            labWebsiteDotNetCharting.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // labWebsiteMicrosoft
            // 
            FlowLayoutPanel1.SetFlowBreak(labWebsiteMicrosoft, true);
            labWebsiteMicrosoft.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            labWebsiteMicrosoft.Location = new Point(3, 307);
            labWebsiteMicrosoft.Margin = new Padding(3);
            labWebsiteMicrosoft.Name = "labWebsiteMicrosoft";
            labWebsiteMicrosoft.Size = new Size(200, 13);
            labWebsiteMicrosoft.TabIndex = 41;
            labWebsiteMicrosoft.TabStop = true;
            labWebsiteMicrosoft.Text = "Microsoft";
            labWebsiteMicrosoft.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // labEndUserLicenseAgreement
            // 
            labEndUserLicenseAgreement.AutoSize = true;
            labEndUserLicenseAgreement.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            labEndUserLicenseAgreement.Location = new Point(13, 219);
            labEndUserLicenseAgreement.Name = "labEndUserLicenseAgreement";
            labEndUserLicenseAgreement.Size = new Size(143, 13);
            labEndUserLicenseAgreement.TabIndex = 11;
            labEndUserLicenseAgreement.TabStop = true;
            labEndUserLicenseAgreement.Text = "End-user License Agreement";
            labEndUserLicenseAgreement.Visible = false;
            // 
            // btnSystemInformation
            // 
            btnSystemInformation.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnSystemInformation.Location = new Point(16, 526);
            btnSystemInformation.Name = "btnSystemInformation";
            btnSystemInformation.Size = new Size(150, 23);
            btnSystemInformation.TabIndex = 14;
            btnSystemInformation.Text = "System Information...";
            btnSystemInformation.UseVisualStyleBackColor = true;
            // 
            // AboutForm
            // 
            AutoScaleDimensions = new SizeF(6.0f, 13.0f);
            AutoScaleMode = AutoScaleMode.Font;
            AutoSize = true;
            AutoSizeMode = AutoSizeMode.GrowAndShrink;
            ClientSize = new Size(559, 561);
            Controls.Add(btnSystemInformation);
            Controls.Add(labEndUserLicenseAgreement);
            Controls.Add(Panel1);
            Controls.Add(Label4);
            Controls.Add(Label2);
            Controls.Add(Label1);
            Controls.Add(txtCopyright);
            Controls.Add(picBanner);
            Controls.Add(txtProductName);
            Controls.Add(btnClose);
            Controls.Add(txtProductVersion);
            Controls.Add(txtByHeart);
            Controls.Add(Label3);
            Location = new Point(0, 0);
            MinimumSize = new Size(400, 300);
            Name = "AboutForm";
            ((System.ComponentModel.ISupportInitialize)picBanner).EndInit();
            Panel1.ResumeLayout(false);
            FlowLayoutPanel1.ResumeLayout(false);
            Load += new EventHandler(AboutForm_Load);
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
