using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using FenvoZa.Messaging;
using Draderex.Utils;
using DevExpress.XtraBars;
using DevExpress.XtraEditors;
using DevExpress.XtraPdfViewer.Bars;

using Microsoft.VisualBasic;

namespace PelveLix
{
    [global::Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
    public partial class PdfViewer : TelvaRen.TelvaRenMDIChildForm
    {
        public event ProcDoneEventHandler ProcDone;
        public delegate void ProcDoneEventHandler();
        [global::System.Diagnostics.DebuggerNonUserCode()]
        public PdfViewer()
        {
            Load += PdfViewer_Load;
            KeyDown += PdfViewer_KeyDown;
            InitializeComponent();
        }

        [global::System.Diagnostics.DebuggerNonUserCode()]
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

        //Required by the Windows Form Designer
        private System.ComponentModel.IContainer components;
        [AccessedThroughProperty("Viewer")]
        private DevExpress.XtraPdfViewer.PdfViewer _Viewer;

        [AccessedThroughProperty("BarManager")]
        private DevExpress.XtraBars.BarManager _BarManager;

        [AccessedThroughProperty("PdfCommandBar")]
        private DevExpress.XtraPdfViewer.Bars.PdfCommandBar _PdfCommandBar;

        [AccessedThroughProperty("PdfFileOpenBarItem1")]
        private PdfFileOpenBarItem _PdfFileOpenBarItem1;

        [AccessedThroughProperty("PdfFileSaveAsBarItem1")]
        private PdfFileSaveAsBarItem _PdfFileSaveAsBarItem1;

        [AccessedThroughProperty("PdfFilePrintBarItem1")]
        private PdfFilePrintBarItem _PdfFilePrintBarItem1;

        [AccessedThroughProperty("PdfPreviousPageBarItem1")]
        private PdfPreviousPageBarItem _PdfPreviousPageBarItem1;

        [AccessedThroughProperty("PdfNextPageBarItem1")]
        private PdfNextPageBarItem _PdfNextPageBarItem1;

        [AccessedThroughProperty("PdfFindTextBarItem1")]
        private PdfFindTextBarItem _PdfFindTextBarItem1;

        [AccessedThroughProperty("PdfZoomOutBarItem1")]
        private PdfZoomOutBarItem _PdfZoomOutBarItem1;

        [AccessedThroughProperty("PdfZoomInBarItem1")]
        private PdfZoomInBarItem _PdfZoomInBarItem1;

        [AccessedThroughProperty("PdfExactZoomListBarSubItem1")]
        private PdfExactZoomListBarSubItem _PdfExactZoomListBarSubItem1;

        [AccessedThroughProperty("PdfZoom10CheckItem1")]
        private PdfZoom10CheckItem _PdfZoom10CheckItem1;

        [AccessedThroughProperty("PdfZoom25CheckItem1")]
        private PdfZoom25CheckItem _PdfZoom25CheckItem1;

        [AccessedThroughProperty("PdfZoom50CheckItem1")]
        private PdfZoom50CheckItem _PdfZoom50CheckItem1;

        [AccessedThroughProperty("PdfZoom75CheckItem1")]
        private PdfZoom75CheckItem _PdfZoom75CheckItem1;

        [AccessedThroughProperty("PdfZoom100CheckItem1")]
        private PdfZoom100CheckItem _PdfZoom100CheckItem1;

        [AccessedThroughProperty("PdfZoom125CheckItem1")]
        private PdfZoom125CheckItem _PdfZoom125CheckItem1;

        [AccessedThroughProperty("PdfZoom150CheckItem1")]
        private PdfZoom150CheckItem _PdfZoom150CheckItem1;

        [AccessedThroughProperty("PdfZoom200CheckItem1")]
        private PdfZoom200CheckItem _PdfZoom200CheckItem1;

        [AccessedThroughProperty("PdfZoom400CheckItem1")]
        private PdfZoom400CheckItem _PdfZoom400CheckItem1;

        [AccessedThroughProperty("PdfZoom500CheckItem1")]
        private PdfZoom500CheckItem _PdfZoom500CheckItem1;

        [AccessedThroughProperty("PdfSetActualSizeZoomModeCheckItem1")]
        private PdfSetActualSizeZoomModeCheckItem _PdfSetActualSizeZoomModeCheckItem1;

        [AccessedThroughProperty("PdfSetPageLevelZoomModeCheckItem1")]
        private PdfSetPageLevelZoomModeCheckItem _PdfSetPageLevelZoomModeCheckItem1;

        [AccessedThroughProperty("PdfSetFitWidthZoomModeCheckItem1")]
        private PdfSetFitWidthZoomModeCheckItem _PdfSetFitWidthZoomModeCheckItem1;

        [AccessedThroughProperty("PdfSetFitVisibleZoomModeCheckItem1")]
        private PdfSetFitVisibleZoomModeCheckItem _PdfSetFitVisibleZoomModeCheckItem1;

        [AccessedThroughProperty("PdfExportFormDataBarItem1")]
        private PdfExportFormDataBarItem _PdfExportFormDataBarItem1;

        [AccessedThroughProperty("PdfImportFormDataBarItem1")]
        private PdfImportFormDataBarItem _PdfImportFormDataBarItem1;

        [AccessedThroughProperty("barDockControlTop")]
        private BarDockControl _barDockControlTop;

        [AccessedThroughProperty("barDockControlBottom")]
        private BarDockControl _barDockControlBottom;

        [AccessedThroughProperty("barDockControlLeft")]
        private BarDockControl _barDockControlLeft;

        [AccessedThroughProperty("barDockControlRight")]
        private BarDockControl _barDockControlRight;

        [AccessedThroughProperty("PdfBarController")]
        private DevExpress.XtraPdfViewer.Bars.PdfBarController _PdfBarController;

        [AccessedThroughProperty("PdfFileEmailBarItem1")]
        private BarButtonItem _PdfFileEmailBarItem1;

        [AccessedThroughProperty("FullscreenToggle")]
        private BarButtonItem _FullscreenToggle;
        [global::System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            Viewer = new DevExpress.XtraPdfViewer.PdfViewer();
            BarManager = new BarManager(components);
            PdfCommandBar = new DevExpress.XtraPdfViewer.Bars.PdfCommandBar();
            PdfFileOpenBarItem1 = new PdfFileOpenBarItem();
            PdfFileSaveAsBarItem1 = new PdfFileSaveAsBarItem();
            PdfFileEmailBarItem1 = new BarButtonItem();
            PdfFilePrintBarItem1 = new PdfFilePrintBarItem();
            PdfPreviousPageBarItem1 = new PdfPreviousPageBarItem();
            PdfNextPageBarItem1 = new PdfNextPageBarItem();
            PdfFindTextBarItem1 = new PdfFindTextBarItem();
            PdfZoomOutBarItem1 = new PdfZoomOutBarItem();
            PdfZoomInBarItem1 = new PdfZoomInBarItem();
            PdfExactZoomListBarSubItem1 = new PdfExactZoomListBarSubItem();
            PdfZoom10CheckItem1 = new PdfZoom10CheckItem();
            PdfZoom25CheckItem1 = new PdfZoom25CheckItem();
            PdfZoom50CheckItem1 = new PdfZoom50CheckItem();
            PdfZoom75CheckItem1 = new PdfZoom75CheckItem();
            PdfZoom100CheckItem1 = new PdfZoom100CheckItem();
            PdfZoom125CheckItem1 = new PdfZoom125CheckItem();
            PdfZoom150CheckItem1 = new PdfZoom150CheckItem();
            PdfZoom200CheckItem1 = new PdfZoom200CheckItem();
            PdfZoom400CheckItem1 = new PdfZoom400CheckItem();
            PdfZoom500CheckItem1 = new PdfZoom500CheckItem();
            PdfSetActualSizeZoomModeCheckItem1 = new PdfSetActualSizeZoomModeCheckItem();
            PdfSetPageLevelZoomModeCheckItem1 = new PdfSetPageLevelZoomModeCheckItem();
            PdfSetFitWidthZoomModeCheckItem1 = new PdfSetFitWidthZoomModeCheckItem();
            PdfSetFitVisibleZoomModeCheckItem1 = new PdfSetFitVisibleZoomModeCheckItem();
            PdfExportFormDataBarItem1 = new PdfExportFormDataBarItem();
            PdfImportFormDataBarItem1 = new PdfImportFormDataBarItem();
            FullscreenToggle = new BarButtonItem();
            barDockControlTop = new BarDockControl();
            barDockControlBottom = new BarDockControl();
            barDockControlLeft = new BarDockControl();
            barDockControlRight = new BarDockControl();
            PdfBarController = new DevExpress.XtraPdfViewer.Bars.PdfBarController();
            ((System.ComponentModel.ISupportInitialize)BarManager).BeginInit();
            ((System.ComponentModel.ISupportInitialize)PdfBarController).BeginInit();
            SuspendLayout();
            // 
            // Viewer
            // 
            Viewer.Dock = System.Windows.Forms.DockStyle.Fill;
            Viewer.Location = new System.Drawing.Point(0, 31);
            Viewer.Margin = new System.Windows.Forms.Padding(4);
            Viewer.MenuManager = BarManager;
            Viewer.Name = "Viewer";
            Viewer.Size = new System.Drawing.Size(724, 571);
            Viewer.TabIndex = 0;
            // 
            // BarManager
            // 
            BarManager.AllowCustomization = false;
            BarManager.Bars.AddRange(new Bar[] { PdfCommandBar });
            BarManager.DockControls.Add(barDockControlTop);
            BarManager.DockControls.Add(barDockControlBottom);
            BarManager.DockControls.Add(barDockControlLeft);
            BarManager.DockControls.Add(barDockControlRight);
            BarManager.Form = this;
            BarManager.Items.AddRange(new BarItem[] { PdfFileOpenBarItem1, PdfFileEmailBarItem1, PdfFileSaveAsBarItem1, PdfFilePrintBarItem1, PdfPreviousPageBarItem1, PdfNextPageBarItem1, PdfFindTextBarItem1, PdfZoomOutBarItem1, PdfZoomInBarItem1, PdfExactZoomListBarSubItem1, PdfZoom10CheckItem1, PdfZoom25CheckItem1, PdfZoom50CheckItem1, PdfZoom75CheckItem1, PdfZoom100CheckItem1, PdfZoom125CheckItem1, PdfZoom150CheckItem1, PdfZoom200CheckItem1, PdfZoom400CheckItem1, PdfZoom500CheckItem1, PdfSetActualSizeZoomModeCheckItem1, PdfSetPageLevelZoomModeCheckItem1, PdfSetFitWidthZoomModeCheckItem1, PdfSetFitVisibleZoomModeCheckItem1, PdfExportFormDataBarItem1, PdfImportFormDataBarItem1, FullscreenToggle });
            BarManager.MaxItemId = 27;
            // 
            // PdfCommandBar
            // 
            PdfCommandBar.Control = Viewer;
            PdfCommandBar.DockCol = 0;
            PdfCommandBar.DockRow = 0;
            PdfCommandBar.DockStyle = BarDockStyle.Top;
            PdfCommandBar.LinksPersistInfo.AddRange(new LinkPersistInfo[] { new LinkPersistInfo(PdfFileOpenBarItem1), new LinkPersistInfo(PdfFileSaveAsBarItem1), new LinkPersistInfo(PdfFileEmailBarItem1), new LinkPersistInfo(PdfFilePrintBarItem1), new LinkPersistInfo(PdfPreviousPageBarItem1), new LinkPersistInfo(PdfNextPageBarItem1), new LinkPersistInfo(PdfFindTextBarItem1), new LinkPersistInfo(PdfZoomOutBarItem1), new LinkPersistInfo(PdfZoomInBarItem1), new LinkPersistInfo(PdfExactZoomListBarSubItem1), new LinkPersistInfo(PdfExportFormDataBarItem1), new LinkPersistInfo(PdfImportFormDataBarItem1), new LinkPersistInfo(FullscreenToggle) });
            PdfCommandBar.OptionsBar.AllowQuickCustomization = false;
            PdfCommandBar.OptionsBar.DisableClose = true;
            PdfCommandBar.OptionsBar.DisableCustomization = true;
            PdfCommandBar.OptionsBar.DrawDragBorder = false;
            // 
            // PdfFileOpenBarItem1
            // 
            PdfFileOpenBarItem1.Id = 0;
            PdfFileOpenBarItem1.ItemShortcut = new BarShortcut((System.Windows.Forms.Keys)(System.Windows.Forms.Keys.O | System.Windows.Forms.Keys.Control));
            PdfFileOpenBarItem1.Name = "PdfFileOpenBarItem1";
            // 
            // PdfFileSaveAsBarItem1
            // 
            PdfFileSaveAsBarItem1.Id = 1;
            PdfFileSaveAsBarItem1.ItemShortcut = new BarShortcut((System.Windows.Forms.Keys)(System.Windows.Forms.Keys.S | System.Windows.Forms.Keys.Control));
            PdfFileSaveAsBarItem1.Name = "PdfFileSaveAsBarItem1";
            // 
            // PdfFileEmailBarItem1
            // 
            PdfFileEmailBarItem1.Caption = "email";
            PdfFileEmailBarItem1.Glyph = PelveLix.My.Resources.Resources.IPML;
            PdfFileEmailBarItem1.Id = 25;
            PdfFileEmailBarItem1.Name = "PdfFileEmailBarItem1";
            // 
            // PdfFilePrintBarItem1
            // 
            PdfFilePrintBarItem1.Id = 2;
            PdfFilePrintBarItem1.ItemShortcut = new BarShortcut((System.Windows.Forms.Keys)(System.Windows.Forms.Keys.P | System.Windows.Forms.Keys.Control));
            PdfFilePrintBarItem1.Name = "PdfFilePrintBarItem1";
            // 
            // PdfPreviousPageBarItem1
            // 
            PdfPreviousPageBarItem1.Id = 3;
            PdfPreviousPageBarItem1.Name = "PdfPreviousPageBarItem1";
            // 
            // PdfNextPageBarItem1
            // 
            PdfNextPageBarItem1.Id = 4;
            PdfNextPageBarItem1.Name = "PdfNextPageBarItem1";
            // 
            // PdfFindTextBarItem1
            // 
            PdfFindTextBarItem1.Id = 5;
            PdfFindTextBarItem1.ItemShortcut = new BarShortcut((System.Windows.Forms.Keys)(System.Windows.Forms.Keys.F | System.Windows.Forms.Keys.Control));
            PdfFindTextBarItem1.Name = "PdfFindTextBarItem1";
            // 
            // PdfZoomOutBarItem1
            // 
            PdfZoomOutBarItem1.Id = 6;
            PdfZoomOutBarItem1.Name = "PdfZoomOutBarItem1";
            // 
            // PdfZoomInBarItem1
            // 
            PdfZoomInBarItem1.Id = 7;
            PdfZoomInBarItem1.Name = "PdfZoomInBarItem1";
            // 
            // PdfExactZoomListBarSubItem1
            // 
            PdfExactZoomListBarSubItem1.Id = 8;
            PdfExactZoomListBarSubItem1.LinksPersistInfo.AddRange(new LinkPersistInfo[] { new LinkPersistInfo(PdfZoom10CheckItem1, true), new LinkPersistInfo(PdfZoom25CheckItem1), new LinkPersistInfo(PdfZoom50CheckItem1), new LinkPersistInfo(PdfZoom75CheckItem1), new LinkPersistInfo(PdfZoom100CheckItem1), new LinkPersistInfo(PdfZoom125CheckItem1), new LinkPersistInfo(PdfZoom150CheckItem1), new LinkPersistInfo(PdfZoom200CheckItem1), new LinkPersistInfo(PdfZoom400CheckItem1), new LinkPersistInfo(PdfZoom500CheckItem1), new LinkPersistInfo(PdfSetActualSizeZoomModeCheckItem1, true), new LinkPersistInfo(PdfSetPageLevelZoomModeCheckItem1), new LinkPersistInfo(PdfSetFitWidthZoomModeCheckItem1), new LinkPersistInfo(PdfSetFitVisibleZoomModeCheckItem1) });
            PdfExactZoomListBarSubItem1.Name = "PdfExactZoomListBarSubItem1";
            PdfExactZoomListBarSubItem1.PaintStyle = BarItemPaintStyle.CaptionInMenu;
            // 
            // PdfZoom10CheckItem1
            // 
            PdfZoom10CheckItem1.Id = 9;
            PdfZoom10CheckItem1.Name = "PdfZoom10CheckItem1";
            // 
            // PdfZoom25CheckItem1
            // 
            PdfZoom25CheckItem1.Id = 10;
            PdfZoom25CheckItem1.Name = "PdfZoom25CheckItem1";
            // 
            // PdfZoom50CheckItem1
            // 
            PdfZoom50CheckItem1.Id = 11;
            PdfZoom50CheckItem1.Name = "PdfZoom50CheckItem1";
            // 
            // PdfZoom75CheckItem1
            // 
            PdfZoom75CheckItem1.Id = 12;
            PdfZoom75CheckItem1.Name = "PdfZoom75CheckItem1";
            // 
            // PdfZoom100CheckItem1
            // 
            PdfZoom100CheckItem1.Id = 13;
            PdfZoom100CheckItem1.Name = "PdfZoom100CheckItem1";
            // 
            // PdfZoom125CheckItem1
            // 
            PdfZoom125CheckItem1.Id = 14;
            PdfZoom125CheckItem1.Name = "PdfZoom125CheckItem1";
            // 
            // PdfZoom150CheckItem1
            // 
            PdfZoom150CheckItem1.Id = 15;
            PdfZoom150CheckItem1.Name = "PdfZoom150CheckItem1";
            // 
            // PdfZoom200CheckItem1
            // 
            PdfZoom200CheckItem1.Id = 16;
            PdfZoom200CheckItem1.Name = "PdfZoom200CheckItem1";
            // 
            // PdfZoom400CheckItem1
            // 
            PdfZoom400CheckItem1.Id = 17;
            PdfZoom400CheckItem1.Name = "PdfZoom400CheckItem1";
            // 
            // PdfZoom500CheckItem1
            // 
            PdfZoom500CheckItem1.Id = 18;
            PdfZoom500CheckItem1.Name = "PdfZoom500CheckItem1";
            // 
            // PdfSetActualSizeZoomModeCheckItem1
            // 
            PdfSetActualSizeZoomModeCheckItem1.Id = 19;
            PdfSetActualSizeZoomModeCheckItem1.Name = "PdfSetActualSizeZoomModeCheckItem1";
            // 
            // PdfSetPageLevelZoomModeCheckItem1
            // 
            PdfSetPageLevelZoomModeCheckItem1.Id = 20;
            PdfSetPageLevelZoomModeCheckItem1.Name = "PdfSetPageLevelZoomModeCheckItem1";
            // 
            // PdfSetFitWidthZoomModeCheckItem1
            // 
            PdfSetFitWidthZoomModeCheckItem1.Id = 21;
            PdfSetFitWidthZoomModeCheckItem1.Name = "PdfSetFitWidthZoomModeCheckItem1";
            // 
            // PdfSetFitVisibleZoomModeCheckItem1
            // 
            PdfSetFitVisibleZoomModeCheckItem1.Id = 22;
            PdfSetFitVisibleZoomModeCheckItem1.Name = "PdfSetFitVisibleZoomModeCheckItem1";
            // 
            // PdfExportFormDataBarItem1
            // 
            PdfExportFormDataBarItem1.Id = 23;
            PdfExportFormDataBarItem1.Name = "PdfExportFormDataBarItem1";
            // 
            // PdfImportFormDataBarItem1
            // 
            PdfImportFormDataBarItem1.Id = 24;
            PdfImportFormDataBarItem1.Name = "PdfImportFormDataBarItem1";
            // 
            // FullscreenToggle
            // 
            FullscreenToggle.Id = 26;
            FullscreenToggle.Name = "FullscreenToggle";
            // 
            // barDockControlTop
            // 
            barDockControlTop.CausesValidation = false;
            barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top;
            barDockControlTop.Location = new System.Drawing.Point(0, 0);
            barDockControlTop.Margin = new System.Windows.Forms.Padding(4);
            barDockControlTop.Size = new System.Drawing.Size(724, 31);
            // 
            // barDockControlBottom
            // 
            barDockControlBottom.CausesValidation = false;
            barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom;
            barDockControlBottom.Location = new System.Drawing.Point(0, 602);
            barDockControlBottom.Margin = new System.Windows.Forms.Padding(4);
            barDockControlBottom.Size = new System.Drawing.Size(724, 0);
            // 
            // barDockControlLeft
            // 
            barDockControlLeft.CausesValidation = false;
            barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left;
            barDockControlLeft.Location = new System.Drawing.Point(0, 31);
            barDockControlLeft.Margin = new System.Windows.Forms.Padding(4);
            barDockControlLeft.Size = new System.Drawing.Size(0, 571);
            // 
            // barDockControlRight
            // 
            barDockControlRight.CausesValidation = false;
            barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right;
            barDockControlRight.Location = new System.Drawing.Point(724, 31);
            barDockControlRight.Margin = new System.Windows.Forms.Padding(4);
            barDockControlRight.Size = new System.Drawing.Size(0, 571);
            // 
            // PdfBarController
            // 
            PdfBarController.BarItems.Add(PdfFileOpenBarItem1);
            PdfBarController.BarItems.Add(PdfFileSaveAsBarItem1);
            PdfBarController.BarItems.Add(PdfFilePrintBarItem1);
            PdfBarController.BarItems.Add(PdfPreviousPageBarItem1);
            PdfBarController.BarItems.Add(PdfNextPageBarItem1);
            PdfBarController.BarItems.Add(PdfFindTextBarItem1);
            PdfBarController.BarItems.Add(PdfZoomOutBarItem1);
            PdfBarController.BarItems.Add(PdfZoomInBarItem1);
            PdfBarController.BarItems.Add(PdfExactZoomListBarSubItem1);
            PdfBarController.BarItems.Add(PdfZoom10CheckItem1);
            PdfBarController.BarItems.Add(PdfZoom25CheckItem1);
            PdfBarController.BarItems.Add(PdfZoom50CheckItem1);
            PdfBarController.BarItems.Add(PdfZoom75CheckItem1);
            PdfBarController.BarItems.Add(PdfZoom100CheckItem1);
            PdfBarController.BarItems.Add(PdfZoom125CheckItem1);
            PdfBarController.BarItems.Add(PdfZoom150CheckItem1);
            PdfBarController.BarItems.Add(PdfZoom200CheckItem1);
            PdfBarController.BarItems.Add(PdfZoom400CheckItem1);
            PdfBarController.BarItems.Add(PdfZoom500CheckItem1);
            PdfBarController.BarItems.Add(PdfSetActualSizeZoomModeCheckItem1);
            PdfBarController.BarItems.Add(PdfSetPageLevelZoomModeCheckItem1);
            PdfBarController.BarItems.Add(PdfSetFitWidthZoomModeCheckItem1);
            PdfBarController.BarItems.Add(PdfSetFitVisibleZoomModeCheckItem1);
            PdfBarController.BarItems.Add(PdfExportFormDataBarItem1);
            PdfBarController.BarItems.Add(PdfImportFormDataBarItem1);
            PdfBarController.Control = Viewer;
            // 
            // PelveLix
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(8f, 16f);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(724, 602);
            Controls.Add(Viewer);
            Controls.Add(barDockControlLeft);
            Controls.Add(barDockControlRight);
            Controls.Add(barDockControlBottom);
            Controls.Add(barDockControlTop);
            Margin = new System.Windows.Forms.Padding(4);
            Name = "mPriorActiveControl";
            Text = "PelveLix";
            ((System.ComponentModel.ISupportInitialize)BarManager).EndInit();
            ((System.ComponentModel.ISupportInitialize)PdfBarController).EndInit();
            ResumeLayout(false);
            PerformLayout();

        }

        internal virtual DevExpress.XtraPdfViewer.PdfViewer Viewer
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return this._Viewer; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { this._Viewer = value; }
        }

        internal virtual BarManager BarManager
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return this._BarManager; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { this._BarManager = value; }
        }

        internal virtual DevExpress.XtraPdfViewer.Bars.PdfCommandBar PdfCommandBar
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return this._PdfCommandBar; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { this._PdfCommandBar = value; }
        }

        internal virtual PdfFileOpenBarItem PdfFileOpenBarItem1
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return this._PdfFileOpenBarItem1; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { this._PdfFileOpenBarItem1 = value; }
        }

        internal virtual PdfFileSaveAsBarItem PdfFileSaveAsBarItem1
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return this._PdfFileSaveAsBarItem1; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { this._PdfFileSaveAsBarItem1 = value; }
        }

        internal virtual PdfFilePrintBarItem PdfFilePrintBarItem1
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return this._PdfFilePrintBarItem1; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { this._PdfFilePrintBarItem1 = value; }
        }

        internal virtual PdfPreviousPageBarItem PdfPreviousPageBarItem1
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return this._PdfPreviousPageBarItem1; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { this._PdfPreviousPageBarItem1 = value; }
        }

        internal virtual PdfNextPageBarItem PdfNextPageBarItem1
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return this._PdfNextPageBarItem1; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { this._PdfNextPageBarItem1 = value; }
        }

        internal virtual PdfFindTextBarItem PdfFindTextBarItem1
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return this._PdfFindTextBarItem1; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { this._PdfFindTextBarItem1 = value; }
        }

        internal virtual PdfZoomOutBarItem PdfZoomOutBarItem1
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return this._PdfZoomOutBarItem1; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { this._PdfZoomOutBarItem1 = value; }
        }

        internal virtual PdfZoomInBarItem PdfZoomInBarItem1
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return this._PdfZoomInBarItem1; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { this._PdfZoomInBarItem1 = value; }
        }

        internal virtual PdfExactZoomListBarSubItem PdfExactZoomListBarSubItem1
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return this._PdfExactZoomListBarSubItem1; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { this._PdfExactZoomListBarSubItem1 = value; }
        }

        internal virtual PdfZoom10CheckItem PdfZoom10CheckItem1
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return this._PdfZoom10CheckItem1; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { this._PdfZoom10CheckItem1 = value; }
        }

        internal virtual PdfZoom25CheckItem PdfZoom25CheckItem1
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return this._PdfZoom25CheckItem1; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { this._PdfZoom25CheckItem1 = value; }
        }

        internal virtual PdfZoom50CheckItem PdfZoom50CheckItem1
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return this._PdfZoom50CheckItem1; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { this._PdfZoom50CheckItem1 = value; }
        }

        internal virtual PdfZoom75CheckItem PdfZoom75CheckItem1
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return this._PdfZoom75CheckItem1; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { this._PdfZoom75CheckItem1 = value; }
        }

        internal virtual PdfZoom100CheckItem PdfZoom100CheckItem1
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return this._PdfZoom100CheckItem1; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { this._PdfZoom100CheckItem1 = value; }
        }

        internal virtual PdfZoom125CheckItem PdfZoom125CheckItem1
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return this._PdfZoom125CheckItem1; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { this._PdfZoom125CheckItem1 = value; }
        }

        internal virtual PdfZoom150CheckItem PdfZoom150CheckItem1
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return this._PdfZoom150CheckItem1; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { this._PdfZoom150CheckItem1 = value; }
        }

        internal virtual PdfZoom200CheckItem PdfZoom200CheckItem1
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return this._PdfZoom200CheckItem1; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { this._PdfZoom200CheckItem1 = value; }
        }

        internal virtual PdfZoom400CheckItem PdfZoom400CheckItem1
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return this._PdfZoom400CheckItem1; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { this._PdfZoom400CheckItem1 = value; }
        }

        internal virtual PdfZoom500CheckItem PdfZoom500CheckItem1
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return this._PdfZoom500CheckItem1; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { this._PdfZoom500CheckItem1 = value; }
        }

        internal virtual PdfSetActualSizeZoomModeCheckItem PdfSetActualSizeZoomModeCheckItem1
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return this._PdfSetActualSizeZoomModeCheckItem1; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { this._PdfSetActualSizeZoomModeCheckItem1 = value; }
        }

        internal virtual PdfSetPageLevelZoomModeCheckItem PdfSetPageLevelZoomModeCheckItem1
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return this._PdfSetPageLevelZoomModeCheckItem1; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { this._PdfSetPageLevelZoomModeCheckItem1 = value; }
        }

        internal virtual PdfSetFitWidthZoomModeCheckItem PdfSetFitWidthZoomModeCheckItem1
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return this._PdfSetFitWidthZoomModeCheckItem1; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { this._PdfSetFitWidthZoomModeCheckItem1 = value; }
        }

        internal virtual PdfSetFitVisibleZoomModeCheckItem PdfSetFitVisibleZoomModeCheckItem1
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return this._PdfSetFitVisibleZoomModeCheckItem1; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { this._PdfSetFitVisibleZoomModeCheckItem1 = value; }
        }

        internal virtual PdfExportFormDataBarItem PdfExportFormDataBarItem1
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return this._PdfExportFormDataBarItem1; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { this._PdfExportFormDataBarItem1 = value; }
        }

        internal virtual PdfImportFormDataBarItem PdfImportFormDataBarItem1
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return this._PdfImportFormDataBarItem1; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { this._PdfImportFormDataBarItem1 = value; }
        }

        internal virtual BarDockControl barDockControlTop
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return this._barDockControlTop; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { this._barDockControlTop = value; }
        }

        internal virtual BarDockControl barDockControlBottom
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return this._barDockControlBottom; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { this._barDockControlBottom = value; }
        }

        internal virtual BarDockControl barDockControlLeft
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return this._barDockControlLeft; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { this._barDockControlLeft = value; }
        }

        internal virtual BarDockControl barDockControlRight
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return this._barDockControlRight; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { this._barDockControlRight = value; }
        }

        internal virtual DevExpress.XtraPdfViewer.Bars.PdfBarController PdfBarController
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return this._PdfBarController; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { this._PdfBarController = value; }
        }

        internal virtual BarButtonItem PdfFileEmailBarItem1
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return this._PdfFileEmailBarItem1; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                ItemClickEventHandler value1 = PdfFileEmailBarItem1_ItemClick;
                if (this._PdfFileEmailBarItem1 != null)
                {
                    this._PdfFileEmailBarItem1.ItemClick -= value1;
                }

                this._PdfFileEmailBarItem1 = value;
                if (this._PdfFileEmailBarItem1 != null)
                {
                    this._PdfFileEmailBarItem1.ItemClick += value1;
                }
            }
        }

        internal virtual BarButtonItem FullscreenToggle
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return this._FullscreenToggle; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                ItemClickEventHandler value1 = FullscreenToggle_ItemClick;
                if (this._FullscreenToggle != null)
                {
                    this._FullscreenToggle.ItemClick -= value1;
                }

                this._FullscreenToggle = value;
                if (this._FullscreenToggle != null)
                {
                    this._FullscreenToggle.ItemClick += value1;
                }
            }
        }

        public static string FileFilter = "PDF File (*.pdf)|*.pdf";
        private string mFileName;
        private bool mSendingFromToolBarButton;

        public string FileName
        {
            get
            {
                return mFileName;
            }

            set
            {
                mFileName = value;
            }
        }

        private void PdfViewer_Load(object sender, EventArgs e)
        {
            FullscreenToggle.Glyph = Draderex.Utils.cUtils.GetIcon("FullScreenToggleAsSvg", 16);
            Viewer.ZoomMode = DevExpress.XtraPdfViewer.PdfZoomMode.FitToWidth;
            new DevExpress.XtraPdfViewer.Commands.PdfHandToolCommand(Viewer).Execute();
        }

        private void PdfViewer_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            switch ((int)e.KeyCode)
            {
                case (int)System.Windows.Forms.Keys.Escape:
                    {
                        Close();
                        break;
                    }

                case (int)System.Windows.Forms.Keys.Left:
                    {
                        new DevExpress.XtraPdfViewer.Commands.PdfPreviousPageCommand(Viewer).Execute();
                        break;
                    }

                case (int)System.Windows.Forms.Keys.Right:
                    {
                        new DevExpress.XtraPdfViewer.Commands.PdfNextPageCommand(Viewer).Execute();
                        break;
                    }
            }
        }
        public override void OpenFile(string strFileName)
        {
            try
            {
                if (strFileName != null)
                    mFileName = strFileName;
                if (mFileName == null)
                {
                    return;
                }

                Text = System.IO.Path.GetFileName(mFileName);
                Viewer.LoadDocument(mFileName);
                ShowForm();
            }

            catch (Exception ex)
            {
                GarreFenDlg.ShowError("An error occurred in PelveLix:OpenFile.", ex);
            }
        }


        private void PdfFileEmailBarItem1_ItemClick(object sender, ItemClickEventArgs e)
        {
            if (string.CompareOrdinal(e.Item.Name, "PdfFileEmailBarItem1") == 0)
            {
                mSendingFromToolBarButton = true;
                GarreFenDlg.LogMessage("Send Email - PdfViewer.ToolStrip1_ItemClicked");
                Email email = MailSendManager.CreateMail(mFileName);
                if (MailSendManager.RunawayState)
                {
                    MailSendManager.ShowRunawayMessage("PdfViewer.ToolStrip1_ItemClicked()");
                    return;
                }

                bool bRetVal = MailSendManager.SendMail(email, SendMailComplete_Callback, MailSendType.UseDesignMode);
                if (!bRetVal && !MailSendManager.RunawayState)
                {
                    ShowBusyMailClientMessage();
                }

                mSendingFromToolBarButton = false;
            }
        }

        private void ShowBusyMailClientMessage()
        {
            XtraMessageBox.Show(this, MailSendManager.MAPIInfo.DefaultMailClient + " is busy servicing another Mail Send Request. " + "Please try to send your mail again later.", "Send Main", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information);
        }

        private void SendMailComplete_Callback(Email lastEmailSent)
        {
            System.Threading.SynchronizationContext sync = System.Threading.SynchronizationContext.Current;
            if (sync != null)
                sync.Post(state => SendMailComplete(lastEmailSent), null);
            else
            {
                SendMailComplete(lastEmailSent);
            }
        }

        private void SendMailComplete(Email lastEmailSent)
        {
            const string sSource = "(Email) - PdfViewer.SendMailComplete()";
            if (lastEmailSent.SendStatus != EmailSendStatus.Failed)
                GarreFenDlg.LogMessage(sSource + " : Send Successful.");
        }

        private void FullscreenToggle_ItemClick(object sender, ItemClickEventArgs e)
        {
            if (MdiParent == null && FormBorderStyle == System.Windows.Forms.FormBorderStyle.None)
                mUnFullScreenTheForm(this);
            else
            {
                mFullScreenTheForm(this);
            }
        }
    }
}
