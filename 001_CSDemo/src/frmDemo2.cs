/*
 * Hosts a single FlexCell grid under a menu bar, and every menu command forwards to one or two
 * calls on that grid. File commands work on the whole grid: opening, saving, exporting, printing
 * and loading the two sample files. Edit and Properties commands work on grid1.Selection, and the
 * font and color dialogs start from the active cell's current value. InitializeComponent must run
 * first, because it creates the grid and menus and attaches every handler. After that, Load turns
 * on row numbers and labels the sample items, and Resize keeps the grid filling the window;
 * Program.CreateForm raises Resize once after Load as well.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;


namespace CSDemo
{
	public class frmDemo2:System.Windows.Forms.Form
	{
		/// <summary>
		/// Menu bar holding the four top-level menus: File, Edit, Properties and About.
		/// </summary>
		private MainMenu mainMenu1;
		private MenuItem mnuFile;
		private MenuItem mnuQuit;
		private MenuItem mnuAbout;
		/// <summary>
		/// The only control on the form; every handler reads or changes this grid.
		/// </summary>
		private FlexCell.Grid grid1;
		/// <summary>
		/// The menuItemNN fields, here and below, are separators whose text is "-" and which have
		/// no click handler.
		/// </summary>
		private MenuItem menuItem11;
		private MenuItem menuItem12;
		private MenuItem menuItem13;
		private MenuItem menuItem19;
		private MenuItem menuItem22;
		private MenuItem menuItem27;
		private MenuItem menuItem32;
		private MenuItem menuItem33;
		private MenuItem menuItem36;
		private MenuItem menuItem46;
		private MenuItem menuItem51;
		private MenuItem menuItem52;
		private MenuItem mnuNewFile;
		private MenuItem mnuOpenFile;
		private MenuItem mnuSaveFile;
		private MenuItem mnuExportToHTML;
		private MenuItem mnuExportToExcel;
		private MenuItem mnuExportToXML;
		private MenuItem mnuLoadFromXML;
		private MenuItem mnuPageSetup;
		private MenuItem mnuPrintPreview;
		private MenuItem mnuPrint;
		private MenuItem mnuEdit;
		private MenuItem mnuCutData;
		private MenuItem mnuCopyData;
		private MenuItem mnuPasteData;
		private MenuItem mnuMerge;
		private MenuItem mnuUnmerge;
		private MenuItem mnuClear;
		private MenuItem mnuClearText;
		private MenuItem mnuClearFormat;
		private MenuItem mnuClearAll;
		private MenuItem mnuInsertRow;
		private MenuItem mnuInsertCol;
		private MenuItem mnuDeleteRow;
		private MenuItem mnuDeleteCol;
		private MenuItem mnuHideRow;
		private MenuItem mnuHideCol;
		private MenuItem mnuSetRows;
		private MenuItem mnuSetCols;
		private MenuItem mnuCellProperties;
		private MenuItem mnuFont;
		private MenuItem mnuBorder;
		private MenuItem mnuBorder_None;
		private MenuItem mnuBorder_Left;
		private MenuItem mnuBorder_Right;
		private MenuItem mnuBorder_Top;
		private MenuItem mnuBorder_Bottom;
		private MenuItem mnuBorder_DiagonalDown;
		private MenuItem mnuBorder_DiagonalUp;
		private MenuItem mnuBorder_Inside;
		private MenuItem mnuBorder_OutsideThin;
		private MenuItem mnuBorder_OutsideThick;
		private MenuItem mnuBorder_All;
		private MenuItem mnuType;
		private MenuItem mnuType_TextBox;
		private MenuItem mnuType_ComboBox;
		private MenuItem mnuType_CheckBox;
		private MenuItem mnuType_Calendar;
		private MenuItem mnuType_Button;
		private MenuItem mnuType_HyperLink;
		private MenuItem mnuType_Default;
		private MenuItem mnuMask;
		private MenuItem mnuMask_None;
		private MenuItem mnuMask_Letter;
		private MenuItem mnuMask_Upper;
		private MenuItem mnuMask_Lower;
		private MenuItem mnuMask_Digital;
		private MenuItem mnuMask_Numeric;
		private MenuItem mnuMask_Default;
		private MenuItem mnuAlign;
		private MenuItem mnuTextColor;
		private MenuItem mnuBackColor;
		private MenuItem mnuSetWrapText;
		private MenuItem mnuCancelWrapText;
		private MenuItem mnuLock;
		private MenuItem mnuUnlock;
		private MenuItem mnuPrintable;
		private MenuItem mnuUnprintable;
		private MenuItem mnuAlign_GeneralGeneral;
		private MenuItem mnuAlign_GeneralTop;
		private MenuItem mnuAlign_GeneralCenter;
		private MenuItem mnuAlign_GeneralBottom;
		private MenuItem mnuAlign_LeftGeneral;
		private MenuItem mnuAlign_LeftTop;
		private MenuItem mnuAlign_LeftCenter;
		private MenuItem mnuAlign_LeftBottom;
		private MenuItem mnuAlign_CenterGeneral;
		private MenuItem mnuAlign_CenterTop;
		private MenuItem mnuAlign_CenterCenter;
		private MenuItem mnuAlign_CenterBottom;
		private MenuItem mnuAlign_RightGeneral;
		private MenuItem mnuAlign_RightTop;
		private MenuItem mnuAlign_RightCenter;
		private MenuItem mnuAlign_RightBottom;
		/// <summary>
		/// Its text is replaced at load with the full sample path, but the click handler builds
		/// that path again and never reads this text.
		/// </summary>
		private MenuItem mnuFLXSample;
		private MenuItem mnuXMLSample;
		private MenuItem menuItem3;
		/// <summary>
		/// This item is created last in InitializeComponent, but its Index of 5 places it between
		/// the Excel and HTML exports in the File menu.
		/// </summary>
		private MenuItem mnuExportToCSV;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Menus, handlers, the grid and the form's Load and Resize events are all set up inside
		/// InitializeComponent, so no handler can run before it finishes.
		/// </summary>
		public frmDemo2()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// disposing is true only when called through Dispose(); the container is released only
			// on that path.
			if( disposing )
			{
				// components stays null unless something assigns a container, and the check skips
				// the call in that case.
				if (components != null) 
				{
					components.Dispose();
				}
			}
			// The base call releases the form itself and its child controls, grid1 among them.
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{   
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(frmDemo2));
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.mnuFile = new System.Windows.Forms.MenuItem();
			this.mnuNewFile = new System.Windows.Forms.MenuItem();
			this.mnuOpenFile = new System.Windows.Forms.MenuItem();
			this.mnuSaveFile = new System.Windows.Forms.MenuItem();
			this.menuItem11 = new System.Windows.Forms.MenuItem();
			this.mnuExportToHTML = new System.Windows.Forms.MenuItem();
			this.mnuExportToExcel = new System.Windows.Forms.MenuItem();
			this.mnuExportToXML = new System.Windows.Forms.MenuItem();
			this.mnuLoadFromXML = new System.Windows.Forms.MenuItem();
			this.menuItem12 = new System.Windows.Forms.MenuItem();
			this.mnuPageSetup = new System.Windows.Forms.MenuItem();
			this.mnuPrintPreview = new System.Windows.Forms.MenuItem();
			this.mnuPrint = new System.Windows.Forms.MenuItem();
			this.menuItem13 = new System.Windows.Forms.MenuItem();
			this.mnuFLXSample = new System.Windows.Forms.MenuItem();
			this.mnuXMLSample = new System.Windows.Forms.MenuItem();
			this.menuItem3 = new System.Windows.Forms.MenuItem();
			this.mnuQuit = new System.Windows.Forms.MenuItem();
			this.mnuEdit = new System.Windows.Forms.MenuItem();
			this.mnuCutData = new System.Windows.Forms.MenuItem();
			this.mnuCopyData = new System.Windows.Forms.MenuItem();
			this.mnuPasteData = new System.Windows.Forms.MenuItem();
			this.menuItem19 = new System.Windows.Forms.MenuItem();
			this.mnuMerge = new System.Windows.Forms.MenuItem();
			this.mnuUnmerge = new System.Windows.Forms.MenuItem();
			this.menuItem22 = new System.Windows.Forms.MenuItem();
			this.mnuClear = new System.Windows.Forms.MenuItem();
			this.mnuClearText = new System.Windows.Forms.MenuItem();
			this.mnuClearFormat = new System.Windows.Forms.MenuItem();
			this.mnuClearAll = new System.Windows.Forms.MenuItem();
			this.menuItem27 = new System.Windows.Forms.MenuItem();
			this.mnuInsertRow = new System.Windows.Forms.MenuItem();
			this.mnuInsertCol = new System.Windows.Forms.MenuItem();
			this.menuItem32 = new System.Windows.Forms.MenuItem();
			this.mnuDeleteRow = new System.Windows.Forms.MenuItem();
			this.mnuDeleteCol = new System.Windows.Forms.MenuItem();
			this.menuItem33 = new System.Windows.Forms.MenuItem();
			this.mnuHideRow = new System.Windows.Forms.MenuItem();
			this.mnuHideCol = new System.Windows.Forms.MenuItem();
			this.menuItem36 = new System.Windows.Forms.MenuItem();
			this.mnuSetRows = new System.Windows.Forms.MenuItem();
			this.mnuSetCols = new System.Windows.Forms.MenuItem();
			this.mnuCellProperties = new System.Windows.Forms.MenuItem();
			this.mnuFont = new System.Windows.Forms.MenuItem();
			this.mnuBorder = new System.Windows.Forms.MenuItem();
			this.mnuBorder_None = new System.Windows.Forms.MenuItem();
			this.mnuBorder_Left = new System.Windows.Forms.MenuItem();
			this.mnuBorder_Right = new System.Windows.Forms.MenuItem();
			this.mnuBorder_Top = new System.Windows.Forms.MenuItem();
			this.mnuBorder_Bottom = new System.Windows.Forms.MenuItem();
			this.mnuBorder_DiagonalUp = new System.Windows.Forms.MenuItem();
			this.mnuBorder_DiagonalDown = new System.Windows.Forms.MenuItem();
			this.mnuBorder_Inside = new System.Windows.Forms.MenuItem();
			this.mnuBorder_OutsideThin = new System.Windows.Forms.MenuItem();
			this.mnuBorder_OutsideThick = new System.Windows.Forms.MenuItem();
			this.mnuBorder_All = new System.Windows.Forms.MenuItem();
			this.mnuType = new System.Windows.Forms.MenuItem();
			this.mnuType_TextBox = new System.Windows.Forms.MenuItem();
			this.mnuType_ComboBox = new System.Windows.Forms.MenuItem();
			this.mnuType_CheckBox = new System.Windows.Forms.MenuItem();
			this.mnuType_Calendar = new System.Windows.Forms.MenuItem();
			this.mnuType_Button = new System.Windows.Forms.MenuItem();
			this.mnuType_HyperLink = new System.Windows.Forms.MenuItem();
			this.mnuType_Default = new System.Windows.Forms.MenuItem();
			this.mnuMask = new System.Windows.Forms.MenuItem();
			this.mnuMask_None = new System.Windows.Forms.MenuItem();
			this.mnuMask_Letter = new System.Windows.Forms.MenuItem();
			this.mnuMask_Upper = new System.Windows.Forms.MenuItem();
			this.mnuMask_Lower = new System.Windows.Forms.MenuItem();
			this.mnuMask_Digital = new System.Windows.Forms.MenuItem();
			this.mnuMask_Numeric = new System.Windows.Forms.MenuItem();
			this.mnuMask_Default = new System.Windows.Forms.MenuItem();
			this.mnuAlign = new System.Windows.Forms.MenuItem();
			this.mnuAlign_GeneralGeneral = new System.Windows.Forms.MenuItem();
			this.mnuAlign_GeneralTop = new System.Windows.Forms.MenuItem();
			this.mnuAlign_GeneralCenter = new System.Windows.Forms.MenuItem();
			this.mnuAlign_GeneralBottom = new System.Windows.Forms.MenuItem();
			this.mnuAlign_LeftGeneral = new System.Windows.Forms.MenuItem();
			this.mnuAlign_LeftTop = new System.Windows.Forms.MenuItem();
			this.mnuAlign_LeftCenter = new System.Windows.Forms.MenuItem();
			this.mnuAlign_LeftBottom = new System.Windows.Forms.MenuItem();
			this.mnuAlign_CenterGeneral = new System.Windows.Forms.MenuItem();
			this.mnuAlign_CenterTop = new System.Windows.Forms.MenuItem();
			this.mnuAlign_CenterCenter = new System.Windows.Forms.MenuItem();
			this.mnuAlign_CenterBottom = new System.Windows.Forms.MenuItem();
			this.mnuAlign_RightGeneral = new System.Windows.Forms.MenuItem();
			this.mnuAlign_RightTop = new System.Windows.Forms.MenuItem();
			this.mnuAlign_RightCenter = new System.Windows.Forms.MenuItem();
			this.mnuAlign_RightBottom = new System.Windows.Forms.MenuItem();
			this.mnuTextColor = new System.Windows.Forms.MenuItem();
			this.mnuBackColor = new System.Windows.Forms.MenuItem();
			this.menuItem46 = new System.Windows.Forms.MenuItem();
			this.mnuSetWrapText = new System.Windows.Forms.MenuItem();
			this.mnuCancelWrapText = new System.Windows.Forms.MenuItem();
			this.menuItem51 = new System.Windows.Forms.MenuItem();
			this.mnuLock = new System.Windows.Forms.MenuItem();
			this.mnuUnlock = new System.Windows.Forms.MenuItem();
			this.menuItem52 = new System.Windows.Forms.MenuItem();
			this.mnuPrintable = new System.Windows.Forms.MenuItem();
			this.mnuUnprintable = new System.Windows.Forms.MenuItem();
			this.mnuAbout = new System.Windows.Forms.MenuItem();
			this.grid1 = new FlexCell.Grid();
			this.mnuExportToCSV = new System.Windows.Forms.MenuItem();
			this.SuspendLayout();
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.mnuFile,
																					  this.mnuEdit,
																					  this.mnuCellProperties,
																					  this.mnuAbout});
			// 
			// mnuFile
			// 
			this.mnuFile.Index = 0;
			this.mnuFile.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					this.mnuNewFile,
																					this.mnuOpenFile,
																					this.mnuSaveFile,
																					this.menuItem11,
																					this.mnuExportToExcel,
																					this.mnuExportToCSV,
																					this.mnuExportToHTML,
																					this.mnuExportToXML,
																					this.mnuLoadFromXML,
																					this.menuItem12,
																					this.mnuPageSetup,
																					this.mnuPrintPreview,
																					this.mnuPrint,
																					this.menuItem13,
																					this.mnuFLXSample,
																					this.mnuXMLSample,
																					this.menuItem3,
																					this.mnuQuit});
			this.mnuFile.Text = "&File";
			// 
			// mnuNewFile
			// 
			this.mnuNewFile.Index = 0;
			this.mnuNewFile.Text = "New";
			this.mnuNewFile.Click += new System.EventHandler(this.mnuNewFile_Click);
			// 
			// mnuOpenFile
			// 
			this.mnuOpenFile.Index = 1;
			this.mnuOpenFile.Text = "Open ...";
			this.mnuOpenFile.Click += new System.EventHandler(this.mnuOpenFile_Click);
			// 
			// mnuSaveFile
			// 
			this.mnuSaveFile.Index = 2;
			this.mnuSaveFile.Text = "Save ...";
			this.mnuSaveFile.Click += new System.EventHandler(this.mnuSaveFile_Click);
			// 
			// menuItem11
			// 
			this.menuItem11.Index = 3;
			this.menuItem11.Text = "-";
			// 
			// mnuExportToHTML
			// 
			this.mnuExportToHTML.Index = 6;
			this.mnuExportToHTML.Text = "Export To HTML ...";
			this.mnuExportToHTML.Click += new System.EventHandler(this.mnuExportToHTML_Click);
			// 
			// mnuExportToExcel
			// 
			this.mnuExportToExcel.Index = 4;
			this.mnuExportToExcel.Text = "Export To Excel ...";
			this.mnuExportToExcel.Click += new System.EventHandler(this.mnuExportToExcel_Click);
			// 
			// mnuExportToXML
			// 
			this.mnuExportToXML.Index = 7;
			this.mnuExportToXML.Text = "Export To XML ...";
			this.mnuExportToXML.Click += new System.EventHandler(this.mnuExportToXML_Click);
			// 
			// mnuLoadFromXML
			// 
			this.mnuLoadFromXML.Index = 8;
			this.mnuLoadFromXML.Text = "Load From XML ...";
			this.mnuLoadFromXML.Click += new System.EventHandler(this.mnuLoadFromXML_Click);
			// 
			// menuItem12
			// 
			this.menuItem12.Index = 9;
			this.menuItem12.Text = "-";
			// 
			// mnuPageSetup
			// 
			this.mnuPageSetup.Index = 10;
			this.mnuPageSetup.Text = "Page Setup";
			this.mnuPageSetup.Click += new System.EventHandler(this.mnuPageSetup_Click);
			// 
			// mnuPrintPreview
			// 
			this.mnuPrintPreview.Index = 11;
			this.mnuPrintPreview.Text = "Print Preview";
			this.mnuPrintPreview.Click += new System.EventHandler(this.mnuPrintPreview_Click);
			// 
			// mnuPrint
			// 
			this.mnuPrint.Index = 12;
			this.mnuPrint.Text = "Print";
			this.mnuPrint.Click += new System.EventHandler(this.mnuPrint_Click);
			// 
			// menuItem13
			// 
			this.menuItem13.Index = 13;
			this.menuItem13.Text = "-";
			// 
			// mnuFLXSample
			// 
			this.mnuFLXSample.Index = 14;
			this.mnuFLXSample.Text = "Sample.flx";
			this.mnuFLXSample.Click += new System.EventHandler(this.mnuFLXSample_Click);
			// 
			// mnuXMLSample
			// 
			this.mnuXMLSample.Index = 15;
			this.mnuXMLSample.Text = "Sample.xml";
			this.mnuXMLSample.Click += new System.EventHandler(this.mnuXMLSample_Click);
			// 
			// menuItem3
			// 
			this.menuItem3.Index = 16;
			this.menuItem3.Text = "-";
			// 
			// mnuQuit
			// 
			this.mnuQuit.Index = 17;
			this.mnuQuit.Text = "Quit";
			this.mnuQuit.Click += new System.EventHandler(this.mnuQuit_Click);
			// 
			// mnuEdit
			// 
			this.mnuEdit.Index = 1;
			this.mnuEdit.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					this.mnuCutData,
																					this.mnuCopyData,
																					this.mnuPasteData,
																					this.menuItem19,
																					this.mnuMerge,
																					this.mnuUnmerge,
																					this.menuItem22,
																					this.mnuClear,
																					this.menuItem27,
																					this.mnuInsertRow,
																					this.mnuInsertCol,
																					this.menuItem32,
																					this.mnuDeleteRow,
																					this.mnuDeleteCol,
																					this.menuItem33,
																					this.mnuHideRow,
																					this.mnuHideCol,
																					this.menuItem36,
																					this.mnuSetRows,
																					this.mnuSetCols});
			this.mnuEdit.Text = "&Edit";
			// 
			// mnuCutData
			// 
			this.mnuCutData.Index = 0;
			this.mnuCutData.Text = "Cut";
			this.mnuCutData.Click += new System.EventHandler(this.mnuCutData_Click);
			// 
			// mnuCopyData
			// 
			this.mnuCopyData.Index = 1;
			this.mnuCopyData.Text = "Copy";
			this.mnuCopyData.Click += new System.EventHandler(this.mnuCopyData_Click);
			// 
			// mnuPasteData
			// 
			this.mnuPasteData.Index = 2;
			this.mnuPasteData.Text = "Paste";
			this.mnuPasteData.Click += new System.EventHandler(this.mnuPasteData_Click);
			// 
			// menuItem19
			// 
			this.menuItem19.Index = 3;
			this.menuItem19.Text = "-";
			// 
			// mnuMerge
			// 
			this.mnuMerge.Index = 4;
			this.mnuMerge.Text = "Merge Cells";
			this.mnuMerge.Click += new System.EventHandler(this.mnuMerge_Click);
			// 
			// mnuUnmerge
			// 
			this.mnuUnmerge.Index = 5;
			this.mnuUnmerge.Text = "Unmerge Cells";
			this.mnuUnmerge.Click += new System.EventHandler(this.mnuUnmerge_Click);
			// 
			// menuItem22
			// 
			this.menuItem22.Index = 6;
			this.menuItem22.Text = "-";
			// 
			// mnuClear
			// 
			this.mnuClear.Index = 7;
			this.mnuClear.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					 this.mnuClearText,
																					 this.mnuClearFormat,
																					 this.mnuClearAll});
			this.mnuClear.Text = "Clear";
			// 
			// mnuClearText
			// 
			this.mnuClearText.Index = 0;
			this.mnuClearText.Text = "Clear Text";
			this.mnuClearText.Click += new System.EventHandler(this.mnuClearText_Click);
			// 
			// mnuClearFormat
			// 
			this.mnuClearFormat.Index = 1;
			this.mnuClearFormat.Text = "Clear Format";
			this.mnuClearFormat.Click += new System.EventHandler(this.mnuClearFormat_Click);
			// 
			// mnuClearAll
			// 
			this.mnuClearAll.Index = 2;
			this.mnuClearAll.Text = "Clear All";
			this.mnuClearAll.Click += new System.EventHandler(this.mnuClearAll_Click);
			// 
			// menuItem27
			// 
			this.menuItem27.Index = 8;
			this.menuItem27.Text = "-";
			// 
			// mnuInsertRow
			// 
			this.mnuInsertRow.Index = 9;
			this.mnuInsertRow.Text = "Insert Rows";
			this.mnuInsertRow.Click += new System.EventHandler(this.mnuInsertRow_Click);
			// 
			// mnuInsertCol
			// 
			this.mnuInsertCol.Index = 10;
			this.mnuInsertCol.Text = "Insert Cols";
			this.mnuInsertCol.Click += new System.EventHandler(this.mnuInsertCol_Click);
			// 
			// menuItem32
			// 
			this.menuItem32.Index = 11;
			this.menuItem32.Text = "-";
			// 
			// mnuDeleteRow
			// 
			this.mnuDeleteRow.Index = 12;
			this.mnuDeleteRow.Text = "Delete Rows";
			this.mnuDeleteRow.Click += new System.EventHandler(this.mnuDeleteRow_Click);
			// 
			// mnuDeleteCol
			// 
			this.mnuDeleteCol.Index = 13;
			this.mnuDeleteCol.Text = "Delete Cols";
			this.mnuDeleteCol.Click += new System.EventHandler(this.mnuDeleteCol_Click);
			// 
			// menuItem33
			// 
			this.menuItem33.Index = 14;
			this.menuItem33.Text = "-";
			// 
			// mnuHideRow
			// 
			this.mnuHideRow.Index = 15;
			this.mnuHideRow.Text = "Hide Rows";
			this.mnuHideRow.Click += new System.EventHandler(this.mnuHideRow_Click);
			// 
			// mnuHideCol
			// 
			this.mnuHideCol.Index = 16;
			this.mnuHideCol.Text = "Hide Cols";
			this.mnuHideCol.Click += new System.EventHandler(this.mnuHideCol_Click);
			// 
			// menuItem36
			// 
			this.menuItem36.Index = 17;
			this.menuItem36.Text = "-";
			// 
			// mnuSetRows
			// 
			this.mnuSetRows.Index = 18;
			this.mnuSetRows.Text = "Set Number of Rows";
			this.mnuSetRows.Click += new System.EventHandler(this.mnuSetRows_Click);
			// 
			// mnuSetCols
			// 
			this.mnuSetCols.Index = 19;
			this.mnuSetCols.Text = "Set Number of Cols";
			this.mnuSetCols.Click += new System.EventHandler(this.mnuSetCols_Click);
			// 
			// mnuCellProperties
			// 
			this.mnuCellProperties.Index = 2;
			this.mnuCellProperties.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																							  this.mnuFont,
																							  this.mnuBorder,
																							  this.mnuType,
																							  this.mnuMask,
																							  this.mnuAlign,
																							  this.mnuTextColor,
																							  this.mnuBackColor,
																							  this.menuItem46,
																							  this.mnuSetWrapText,
																							  this.mnuCancelWrapText,
																							  this.menuItem51,
																							  this.mnuLock,
																							  this.mnuUnlock,
																							  this.menuItem52,
																							  this.mnuPrintable,
																							  this.mnuUnprintable});
			this.mnuCellProperties.Text = "Properties";
			// 
			// mnuFont
			// 
			this.mnuFont.Index = 0;
			this.mnuFont.Text = "Font";
			this.mnuFont.Click += new System.EventHandler(this.mnuFont_Click);
			// 
			// mnuBorder
			// 
			this.mnuBorder.Index = 1;
			this.mnuBorder.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					   this.mnuBorder_None,
																					   this.mnuBorder_Left,
																					   this.mnuBorder_Right,
																					   this.mnuBorder_Top,
																					   this.mnuBorder_Bottom,
																					   this.mnuBorder_DiagonalUp,
																					   this.mnuBorder_DiagonalDown,
																					   this.mnuBorder_Inside,
																					   this.mnuBorder_OutsideThin,
																					   this.mnuBorder_OutsideThick,
																					   this.mnuBorder_All});
			this.mnuBorder.Text = "Border";
			// 
			// mnuBorder_None
			// 
			this.mnuBorder_None.Index = 0;
			this.mnuBorder_None.Text = "None";
			this.mnuBorder_None.Click += new System.EventHandler(this.mnuBorder_None_Click);
			// 
			// mnuBorder_Left
			// 
			this.mnuBorder_Left.Index = 1;
			this.mnuBorder_Left.Text = "Left";
			this.mnuBorder_Left.Click += new System.EventHandler(this.mnuBorder_Left_Click);
			// 
			// mnuBorder_Right
			// 
			this.mnuBorder_Right.Index = 2;
			this.mnuBorder_Right.Text = "Right";
			this.mnuBorder_Right.Click += new System.EventHandler(this.mnuBorder_Right_Click);
			// 
			// mnuBorder_Top
			// 
			this.mnuBorder_Top.Index = 3;
			this.mnuBorder_Top.Text = "Top";
			this.mnuBorder_Top.Click += new System.EventHandler(this.mnuBorder_Top_Click);
			// 
			// mnuBorder_Bottom
			// 
			this.mnuBorder_Bottom.Index = 4;
			this.mnuBorder_Bottom.Text = "Bottom";
			this.mnuBorder_Bottom.Click += new System.EventHandler(this.mnuBorder_Bottom_Click);
			// 
			// mnuBorder_DiagonalUp
			// 
			this.mnuBorder_DiagonalUp.Index = 5;
			this.mnuBorder_DiagonalUp.Text = "DiagonalUp";
			this.mnuBorder_DiagonalUp.Click += new System.EventHandler(this.mnuBorder_DiagonalUp_Click);
			// 
			// mnuBorder_DiagonalDown
			// 
			this.mnuBorder_DiagonalDown.Index = 6;
			this.mnuBorder_DiagonalDown.Text = "DiagonalDown";
			this.mnuBorder_DiagonalDown.Click += new System.EventHandler(this.mnuBorder_DiagonalDown_Click);
			// 
			// mnuBorder_Inside
			// 
			this.mnuBorder_Inside.Index = 7;
			this.mnuBorder_Inside.Text = "Inside";
			this.mnuBorder_Inside.Click += new System.EventHandler(this.mnuBorder_Inside_Click);
			// 
			// mnuBorder_OutsideThin
			// 
			this.mnuBorder_OutsideThin.Index = 8;
			this.mnuBorder_OutsideThin.Text = "Outside (Thin)";
			this.mnuBorder_OutsideThin.Click += new System.EventHandler(this.mnuBorder_OutsideThin_Click);
			// 
			// mnuBorder_OutsideThick
			// 
			this.mnuBorder_OutsideThick.Index = 9;
			this.mnuBorder_OutsideThick.Text = "Outside (Thick)";
			this.mnuBorder_OutsideThick.Click += new System.EventHandler(this.mnuBorder_OutsideThick_Click);
			// 
			// mnuBorder_All
			// 
			this.mnuBorder_All.Index = 10;
			this.mnuBorder_All.Text = "All";
			this.mnuBorder_All.Click += new System.EventHandler(this.mnuBorder_All_Click);
			// 
			// mnuType
			// 
			this.mnuType.Index = 2;
			this.mnuType.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					this.mnuType_TextBox,
																					this.mnuType_ComboBox,
																					this.mnuType_CheckBox,
																					this.mnuType_Calendar,
																					this.mnuType_Button,
																					this.mnuType_HyperLink,
																					this.mnuType_Default});
			this.mnuType.Text = "Cell Type";
			// 
			// mnuType_TextBox
			// 
			this.mnuType_TextBox.Index = 0;
			this.mnuType_TextBox.Text = "TextBox";
			this.mnuType_TextBox.Click += new System.EventHandler(this.mnuType_TextBox_Click);
			// 
			// mnuType_ComboBox
			// 
			this.mnuType_ComboBox.Index = 1;
			this.mnuType_ComboBox.Text = "ComboBox";
			this.mnuType_ComboBox.Click += new System.EventHandler(this.mnuType_ComboBox_Click);
			// 
			// mnuType_CheckBox
			// 
			this.mnuType_CheckBox.Index = 2;
			this.mnuType_CheckBox.Text = "CheckBox";
			this.mnuType_CheckBox.Click += new System.EventHandler(this.mnuType_CheckBox_Click);
			// 
			// mnuType_Calendar
			// 
			this.mnuType_Calendar.Index = 3;
			this.mnuType_Calendar.Text = "Calendar";
			this.mnuType_Calendar.Click += new System.EventHandler(this.mnuType_Calendar_Click);
			// 
			// mnuType_Button
			// 
			this.mnuType_Button.Index = 4;
			this.mnuType_Button.Text = "Button";
			this.mnuType_Button.Click += new System.EventHandler(this.mnuType_Button_Click);
			// 
			// mnuType_HyperLink
			// 
			this.mnuType_HyperLink.Index = 5;
			this.mnuType_HyperLink.Text = "HyperLink";
			this.mnuType_HyperLink.Click += new System.EventHandler(this.mnuType_HyperLink_Click);
			// 
			// mnuType_Default
			// 
			this.mnuType_Default.Index = 6;
			this.mnuType_Default.Text = "Default";
			this.mnuType_Default.Click += new System.EventHandler(this.mnuType_Default_Click);
			// 
			// mnuMask
			// 
			this.mnuMask.Index = 3;
			this.mnuMask.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					this.mnuMask_None,
																					this.mnuMask_Letter,
																					this.mnuMask_Upper,
																					this.mnuMask_Lower,
																					this.mnuMask_Digital,
																					this.mnuMask_Numeric,
																					this.mnuMask_Default});
			this.mnuMask.Text = "Mask";
			// 
			// mnuMask_None
			// 
			this.mnuMask_None.Index = 0;
			this.mnuMask_None.Text = "None";
			this.mnuMask_None.Click += new System.EventHandler(this.mnuMask_None_Click);
			// 
			// mnuMask_Letter
			// 
			this.mnuMask_Letter.Index = 1;
			this.mnuMask_Letter.Text = "Letter";
			this.mnuMask_Letter.Click += new System.EventHandler(this.mnuMask_Letter_Click);
			// 
			// mnuMask_Upper
			// 
			this.mnuMask_Upper.Index = 2;
			this.mnuMask_Upper.Text = "Upper";
			this.mnuMask_Upper.Click += new System.EventHandler(this.mnuMask_Upper_Click);
			// 
			// mnuMask_Lower
			// 
			this.mnuMask_Lower.Index = 3;
			this.mnuMask_Lower.Text = "Lower";
			this.mnuMask_Lower.Click += new System.EventHandler(this.mnuMask_Lower_Click);
			// 
			// mnuMask_Digital
			// 
			this.mnuMask_Digital.Index = 4;
			this.mnuMask_Digital.Text = "Digital";
			this.mnuMask_Digital.Click += new System.EventHandler(this.mnuMask_Digital_Click);
			// 
			// mnuMask_Numeric
			// 
			this.mnuMask_Numeric.Index = 5;
			this.mnuMask_Numeric.Text = "Numeric";
			this.mnuMask_Numeric.Click += new System.EventHandler(this.mnuMask_Numeric_Click);
			// 
			// mnuMask_Default
			// 
			this.mnuMask_Default.Index = 6;
			this.mnuMask_Default.Text = "Default";
			this.mnuMask_Default.Click += new System.EventHandler(this.mnuMask_Default_Click);
			// 
			// mnuAlign
			// 
			this.mnuAlign.Index = 4;
			this.mnuAlign.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					 this.mnuAlign_GeneralGeneral,
																					 this.mnuAlign_GeneralTop,
																					 this.mnuAlign_GeneralCenter,
																					 this.mnuAlign_GeneralBottom,
																					 this.mnuAlign_LeftGeneral,
																					 this.mnuAlign_LeftTop,
																					 this.mnuAlign_LeftCenter,
																					 this.mnuAlign_LeftBottom,
																					 this.mnuAlign_CenterGeneral,
																					 this.mnuAlign_CenterTop,
																					 this.mnuAlign_CenterCenter,
																					 this.mnuAlign_CenterBottom,
																					 this.mnuAlign_RightGeneral,
																					 this.mnuAlign_RightTop,
																					 this.mnuAlign_RightCenter,
																					 this.mnuAlign_RightBottom});
			this.mnuAlign.Text = "Alignment";
			// 
			// mnuAlign_GeneralGeneral
			// 
			this.mnuAlign_GeneralGeneral.Index = 0;
			this.mnuAlign_GeneralGeneral.Text = "GeneralGeneral";
			this.mnuAlign_GeneralGeneral.Click += new System.EventHandler(this.mnuAlign_GeneralGeneral_Click);
			// 
			// mnuAlign_GeneralTop
			// 
			this.mnuAlign_GeneralTop.Index = 1;
			this.mnuAlign_GeneralTop.Text = "GeneralTop";
			this.mnuAlign_GeneralTop.Click += new System.EventHandler(this.mnuAlign_GeneralTop_Click);
			// 
			// mnuAlign_GeneralCenter
			// 
			this.mnuAlign_GeneralCenter.Index = 2;
			this.mnuAlign_GeneralCenter.Text = "GeneralCenter";
			this.mnuAlign_GeneralCenter.Click += new System.EventHandler(this.mnuAlign_GeneralCenter_Click);
			// 
			// mnuAlign_GeneralBottom
			// 
			this.mnuAlign_GeneralBottom.Index = 3;
			this.mnuAlign_GeneralBottom.Text = "GeneralBottom";
			this.mnuAlign_GeneralBottom.Click += new System.EventHandler(this.mnuAlign_GeneralBottom_Click);
			// 
			// mnuAlign_LeftGeneral
			// 
			this.mnuAlign_LeftGeneral.Index = 4;
			this.mnuAlign_LeftGeneral.Text = "LeftGeneral";
			this.mnuAlign_LeftGeneral.Click += new System.EventHandler(this.mnuAlign_LeftGeneral_Click);
			// 
			// mnuAlign_LeftTop
			// 
			this.mnuAlign_LeftTop.Index = 5;
			this.mnuAlign_LeftTop.Text = "LeftTop";
			this.mnuAlign_LeftTop.Click += new System.EventHandler(this.mnuAlign_LeftTop_Click);
			// 
			// mnuAlign_LeftCenter
			// 
			this.mnuAlign_LeftCenter.Index = 6;
			this.mnuAlign_LeftCenter.Text = "LeftCenter";
			this.mnuAlign_LeftCenter.Click += new System.EventHandler(this.mnuAlign_LeftCenter_Click);
			// 
			// mnuAlign_LeftBottom
			// 
			this.mnuAlign_LeftBottom.Index = 7;
			this.mnuAlign_LeftBottom.Text = "LeftBottom";
			this.mnuAlign_LeftBottom.Click += new System.EventHandler(this.mnuAlign_LeftBottom_Click);
			// 
			// mnuAlign_CenterGeneral
			// 
			this.mnuAlign_CenterGeneral.Index = 8;
			this.mnuAlign_CenterGeneral.Text = "CenterGeneral";
			this.mnuAlign_CenterGeneral.Click += new System.EventHandler(this.mnuAlign_CenterGeneral_Click);
			// 
			// mnuAlign_CenterTop
			// 
			this.mnuAlign_CenterTop.Index = 9;
			this.mnuAlign_CenterTop.Text = "CenterTop";
			this.mnuAlign_CenterTop.Click += new System.EventHandler(this.mnuAlign_CenterTop_Click);
			// 
			// mnuAlign_CenterCenter
			// 
			this.mnuAlign_CenterCenter.Index = 10;
			this.mnuAlign_CenterCenter.Text = "CenterCenter";
			this.mnuAlign_CenterCenter.Click += new System.EventHandler(this.mnuAlign_CenterCenter_Click);
			// 
			// mnuAlign_CenterBottom
			// 
			this.mnuAlign_CenterBottom.Index = 11;
			this.mnuAlign_CenterBottom.Text = "CenterBottom";
			this.mnuAlign_CenterBottom.Click += new System.EventHandler(this.mnuAlign_CenterBottom_Click);
			// 
			// mnuAlign_RightGeneral
			// 
			this.mnuAlign_RightGeneral.Index = 12;
			this.mnuAlign_RightGeneral.Text = "RightGeneral";
			this.mnuAlign_RightGeneral.Click += new System.EventHandler(this.mnuAlign_RightGeneral_Click);
			// 
			// mnuAlign_RightTop
			// 
			this.mnuAlign_RightTop.Index = 13;
			this.mnuAlign_RightTop.Text = "RightTop";
			this.mnuAlign_RightTop.Click += new System.EventHandler(this.mnuAlign_RightTop_Click);
			// 
			// mnuAlign_RightCenter
			// 
			this.mnuAlign_RightCenter.Index = 14;
			this.mnuAlign_RightCenter.Text = "RightCenter";
			this.mnuAlign_RightCenter.Click += new System.EventHandler(this.mnuAlign_RightCenter_Click);
			// 
			// mnuAlign_RightBottom
			// 
			this.mnuAlign_RightBottom.Index = 15;
			this.mnuAlign_RightBottom.Text = "RightBottom";
			this.mnuAlign_RightBottom.Click += new System.EventHandler(this.mnuAlign_RightBottom_Click);
			// 
			// mnuTextColor
			// 
			this.mnuTextColor.Index = 5;
			this.mnuTextColor.Text = "ForeColor";
			this.mnuTextColor.Click += new System.EventHandler(this.mnuTextColor_Click);
			// 
			// mnuBackColor
			// 
			this.mnuBackColor.Index = 6;
			this.mnuBackColor.Text = "BackColor";
			this.mnuBackColor.Click += new System.EventHandler(this.mnuBackColor_Click);
			// 
			// menuItem46
			// 
			this.menuItem46.Index = 7;
			this.menuItem46.Text = "-";
			// 
			// mnuSetWrapText
			// 
			this.mnuSetWrapText.Index = 8;
			this.mnuSetWrapText.Text = "Set WrapText";
			this.mnuSetWrapText.Click += new System.EventHandler(this.mnuSetWrapText_Click);
			// 
			// mnuCancelWrapText
			// 
			this.mnuCancelWrapText.Index = 9;
			this.mnuCancelWrapText.Text = "Cancel WrapText";
			this.mnuCancelWrapText.Click += new System.EventHandler(this.mnuCancelWrapText_Click);
			// 
			// menuItem51
			// 
			this.menuItem51.Index = 10;
			this.menuItem51.Text = "-";
			// 
			// mnuLock
			// 
			this.mnuLock.Index = 11;
			this.mnuLock.Text = "Lock Cells";
			this.mnuLock.Click += new System.EventHandler(this.mnuLock_Click);
			// 
			// mnuUnlock
			// 
			this.mnuUnlock.Index = 12;
			this.mnuUnlock.Text = "Unlock Cells";
			this.mnuUnlock.Click += new System.EventHandler(this.mnuUnlock_Click);
			// 
			// menuItem52
			// 
			this.menuItem52.Index = 13;
			this.menuItem52.Text = "-";
			// 
			// mnuPrintable
			// 
			this.mnuPrintable.Index = 14;
			this.mnuPrintable.Text = "Set Printable";
			this.mnuPrintable.Click += new System.EventHandler(this.mnuPrintable_Click);
			// 
			// mnuUnprintable
			// 
			this.mnuUnprintable.Index = 15;
			this.mnuUnprintable.Text = "Set Unprintable";
			this.mnuUnprintable.Click += new System.EventHandler(this.mnuUnprintable_Click);
			// 
			// mnuAbout
			// 
			this.mnuAbout.Index = 3;
			this.mnuAbout.Text = "&About";
			this.mnuAbout.Click += new System.EventHandler(this.mnuAbout_Click);
			// 
			// grid1
			// 
			this.grid1.CheckedImage = ((System.Drawing.Bitmap)(resources.GetObject("grid1.CheckedImage")));
			this.grid1.DateFormat = FlexCell.Grid.DateFormatEnum.DEFAULT;
			this.grid1.Location = new System.Drawing.Point(0, 0);
			this.grid1.Name = "grid1";
			this.grid1.Size = new System.Drawing.Size(232, 160);
			this.grid1.TabIndex = 0;
			this.grid1.UncheckedImage = ((System.Drawing.Bitmap)(resources.GetObject("grid1.UncheckedImage")));
			// 
			// mnuExportToCSV
			// 
			this.mnuExportToCSV.Index = 5;
			this.mnuExportToCSV.Text = "Export To CSV ...";
			this.mnuExportToCSV.Click += new System.EventHandler(this.mnuExportToCSV_Click);
			// 
			// frmDemo2
			// 
			this.AutoScale = false;
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.ClientSize = new System.Drawing.Size(634, 435);
			this.Controls.Add(this.grid1);
			this.Menu = this.mainMenu1;
			this.Name = "frmDemo2";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Demo2 - Designer";
			this.WindowState = System.Windows.Forms.FormWindowState.Maximized;
			this.Resize += new System.EventHandler(this.frmDemo2_Resize);
			this.Load += new System.EventHandler(this.frmDemo2_Load);
			this.ResumeLayout(false);
		}
		#endregion

		private void mnuQuit_Click(object sender, System.EventArgs e)
		{
			// When this form was started by Program.Main, closing it ends Application.Run and Main
			// returns 0.
			this.Close();
		}

		private void mnuAbout_Click(object sender, System.EventArgs e)
		{
			string strAbout = "This is a simple report form designer.";
			MessageBox.Show(strAbout, "Demo", MessageBoxButtons.OK, MessageBoxIcon.Warning);
		}

		private void frmDemo2_Load(object sender, System.EventArgs e)
		{
			// Shows a row-number column in the grid.
			grid1.DisplayRowNumber = true;
			// These texts are only labels; changing them does not change which file the sample
			// handlers open.
			mnuFLXSample.Text = System.Windows.Forms.Application.StartupPath + @"\Sample.flx";
			mnuXMLSample.Text = System.Windows.Forms.Application.StartupPath + @"\Sample.xml";
		}

		private void frmDemo2_Resize(object sender, System.EventArgs e)
		{
			// Called on every size change and once more after Load through Program.CreateForm, so
			// the grid fills the client area even while the form is maximized.
			grid1.Size = this.ClientSize;
		}

		private void mnuOpenFile_Click(object sender, System.EventArgs e)
		{
			// Every file command in this menu passes an empty path, while the sample handlers
			// further down pass a full path.
			grid1.OpenFile("");
		}

		private void mnuNewFile_Click(object sender, System.EventArgs e)
		{
			grid1.NewFile();
		}

		private void mnuSaveFile_Click(object sender, System.EventArgs e)
		{
			grid1.SaveFile("");
		}

		private void mnuExportToHTML_Click(object sender, System.EventArgs e)
		{
			grid1.ExportToHTML("");
		}

		private void mnuExportToExcel_Click(object sender, System.EventArgs e)
		{
			// The two flags are passed here as true; the CSV export passes both as false.
			grid1.ExportToExcel("", true, true);
		}

		private void mnuExportToXML_Click(object sender, System.EventArgs e)
		{
			grid1.ExportToXML("");
		}

		private void mnuLoadFromXML_Click(object sender, System.EventArgs e)
		{
			grid1.LoadFromXML("");
		}

		private void mnuPageSetup_Click(object sender, System.EventArgs e)
		{
			// Any exception from the grid is shown in a warning box, so it does not escape the
			// click handler; Print Preview and Print use the same pattern.
			try
			{
				grid1.ShowPageSetupDialog();
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message, "Demo", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		private void mnuPrintPreview_Click(object sender, System.EventArgs e)
		{
			try
			{
				grid1.PrintPreview();
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message, "Demo", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		private void mnuPrint_Click(object sender, System.EventArgs e)
		{
			try
			{
				grid1.Print();
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message, "Demo", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		private void mnuCutData_Click(object sender, System.EventArgs e)
		{
			// Cut, Copy and Paste act on the current selection and have no try/catch, unlike Merge
			// and Unmerge below.
			grid1.Selection.CutData();
		}

		private void mnuCopyData_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.CopyData();
		}

		private void mnuPasteData_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.PasteData();
		}

		private void mnuMerge_Click(object sender, System.EventArgs e)
		{
			// Merge is wrapped because the grid may throw for a selection it cannot merge, and the
			// message is then shown to the user.
			try
			{
				grid1.Selection.Merge();
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message, "Demo", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		private void mnuUnmerge_Click(object sender, System.EventArgs e)
		{
			try
			{
				// Unmerging sets a property on the selection instead of calling a method, and it
				// is guarded the same way as Merge.
				grid1.Selection.MergeCells = false;
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message, "Demo", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		private void mnuClearText_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.ClearText();
		}

		private void mnuClearFormat_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.ClearFormat();
		}

		private void mnuClearAll_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.ClearAll();
		}

		private void mnuInsertRow_Click(object sender, System.EventArgs e)
		{
			// Insert and delete use the selection's rows or columns; DeleteByRow and DeleteByCol
			// remove whole rows or columns.
			grid1.Selection.InsertRows();
		}

		private void mnuInsertCol_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.InsertCols();
		}

		private void mnuDeleteRow_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.DeleteByRow();
		}

		private void mnuDeleteCol_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.DeleteByCol();
		}

		private void mnuHideRow_Click(object sender, System.EventArgs e)
		{
			// Turning off redraw stops each Visible change from repainting; the grid is redrawn
			// once by the Refresh at the end.
			grid1.AutoRedraw = false;

			// The range is inclusive, so a selection over rows 3 to 5 hides three rows.
			for(int i = grid1.Selection.FirstRow; i <= grid1.Selection.LastRow; i++)
				grid1.Row(i).Visible = false;

			grid1.AutoRedraw = true;
			grid1.Refresh();
		}

		private void mnuHideCol_Click(object sender, System.EventArgs e)
		{
			grid1.AutoRedraw = false;

			// Hides columns with the same steps as mnuHideRow_Click: redraw off, hide each column
			// from FirstCol to LastCol, then redraw once.
			for(int i = grid1.Selection.FirstCol; i <= grid1.Selection.LastCol; i++)
				grid1.Column(i).Visible = false;

			grid1.AutoRedraw = true;
			grid1.Refresh();
		}

		private void mnuSetRows_Click(object sender, System.EventArgs e)
		{
			int nRows = 0;
			string strInput = "";
			// A modal prompt; its label and text box are reached through the lblPrompt and
			// txtInput fields.
			frmInputBox aInputBox = new frmInputBox();

			aInputBox.lblPrompt.Text = "Please input the number of rows: ";

			DialogResult result = aInputBox.ShowDialog();
			// The text is read before Dispose, because after that the dialog and its controls are
			// no longer usable.
			strInput = aInputBox.txtInput.Text;
			aInputBox.Dispose();

			// Cancel or any result other than OK leaves the grid unchanged.
			if (result == DialogResult.OK)
			{
				// Empty or whitespace-only input returns silently, without an error box.
				if (strInput.Trim().Length == 0)
					return;

				try
				{
					// Text that is not a whole number, such as "abc" or "2.5", throws here; the
					// message is shown and nothing changes.
					nRows = Convert.ToInt32(strInput);
				}
				catch (Exception ex)
				{
					MessageBox.Show(ex.Message, "FlexCell Grid Control C# Demo", MessageBoxButtons.OK, MessageBoxIcon.Warning);
					return;
				}

				// Values below 1, values above 10,000,000 and the current count are ignored; for
				// example, entering 20 on a 20-row grid returns without setting Rows.
				if (nRows == grid1.Rows || nRows < 1 || nRows > 10000000)
					return;

				// Setting Rows resizes the grid to exactly nRows rows, adding or removing rows at
				// the end.
				grid1.Rows = nRows;
			}
		}

		private void mnuSetCols_Click(object sender, System.EventArgs e)
		{
			// Same flow as mnuSetRows_Click, applied to the column count with the same bounds of 1
			// to 10,000,000.
			int nCols = 0;
			string strInput = "";
			frmInputBox aInputBox = new frmInputBox();

			aInputBox.lblPrompt.Text = "Please input the number of columns:";

			DialogResult result = aInputBox.ShowDialog();
			strInput = aInputBox.txtInput.Text;
			aInputBox.Dispose();

			if (result == DialogResult.OK)
			{
				if (strInput.Trim().Length == 0)
					return;

				try
				{
					nCols = Convert.ToInt32(strInput);
				}
				catch (Exception ex)
				{
					MessageBox.Show(ex.Message, "FlexCell Grid Control C# Demo", MessageBoxButtons.OK, MessageBoxIcon.Warning);
					return;
				}

				if (nCols == grid1.Cols || nCols < 1 || nCols > 10000000)
					return;

				grid1.Cols = nCols;
			}
		}

		private void mnuFont_Click(object sender, System.EventArgs e)
		{
			FontDialog dlg = new FontDialog();
			// The dialog starts from the active cell's font, but the chosen font goes to the whole
			// selection; Cancel leaves the selection unchanged.
			dlg.Font = grid1.ActiveCell.Font;
			if(dlg.ShowDialog() == DialogResult.OK)
				grid1.Selection.Font = dlg.Font;
			dlg.Dispose();	
		}

		private void mnuBorder_None_Click(object sender, System.EventArgs e)
		{
			// Clears the borders by giving all eight edges, diagonals and inside lines included,
			// the None style in one call, because the edges are combined as flags.
			grid1.Selection.set_Borders(FlexCell.Grid.EdgeEnum.Left | FlexCell.Grid.EdgeEnum.Right | FlexCell.Grid.EdgeEnum.Top | FlexCell.Grid.EdgeEnum.Bottom | FlexCell.Grid.EdgeEnum.DiagonalUp | FlexCell.Grid.EdgeEnum.DiagonalDown | FlexCell.Grid.EdgeEnum.InsideVertical | FlexCell.Grid.EdgeEnum.InsideHorizontal, FlexCell.Grid.LineStyleEnum.None);		
		}
			
		private void mnuBorder_Left_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.set_Borders(FlexCell.Grid.EdgeEnum.Left, FlexCell.Grid.LineStyleEnum.xlThinLineStyle);		
		}

		private void mnuBorder_Right_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.set_Borders(FlexCell.Grid.EdgeEnum.Right, FlexCell.Grid.LineStyleEnum.xlThinLineStyle);		
		}

		private void mnuBorder_Top_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.set_Borders(FlexCell.Grid.EdgeEnum.Top, FlexCell.Grid.LineStyleEnum.xlThinLineStyle);		
		}

		private void mnuBorder_Bottom_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.set_Borders(FlexCell.Grid.EdgeEnum.Bottom, FlexCell.Grid.LineStyleEnum.xlThinLineStyle);		
		}

		private void mnuBorder_DiagonalDown_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.set_Borders(FlexCell.Grid.EdgeEnum.DiagonalDown, FlexCell.Grid.LineStyleEnum.xlThinLineStyle);		
		}

		private void mnuBorder_DiagonalUp_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.set_Borders(FlexCell.Grid.EdgeEnum.DiagonalUp, FlexCell.Grid.LineStyleEnum.xlThinLineStyle);		
		}

		private void mnuBorder_Inside_Click(object sender, System.EventArgs e)
		{
			// Only the lines between cells inside the selection are set; its outer edge is left as
			// it was.
			grid1.Selection.set_Borders(FlexCell.Grid.EdgeEnum.InsideVertical | FlexCell.Grid.EdgeEnum.InsideHorizontal, FlexCell.Grid.LineStyleEnum.xlThinLineStyle);		
		}

		private void mnuBorder_OutsideThin_Click(object sender, System.EventArgs e)
		{
			// Outer edges only; the thick variant below sets the same four edges with the medium
			// line style.
			grid1.Selection.set_Borders(FlexCell.Grid.EdgeEnum.Left | FlexCell.Grid.EdgeEnum.Right | FlexCell.Grid.EdgeEnum.Top | FlexCell.Grid.EdgeEnum.Bottom, FlexCell.Grid.LineStyleEnum.xlThinLineStyle);			
		}

		private void mnuBorder_OutsideThick_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.set_Borders(FlexCell.Grid.EdgeEnum.Left | FlexCell.Grid.EdgeEnum.Right | FlexCell.Grid.EdgeEnum.Top | FlexCell.Grid.EdgeEnum.Bottom, FlexCell.Grid.LineStyleEnum.xlMediumLineStyle);	
		}

		private void mnuBorder_All_Click(object sender, System.EventArgs e)
		{
			// Sets the outer and inner lines but leaves the diagonals untouched.
			grid1.Selection.set_Borders(FlexCell.Grid.EdgeEnum.Left | FlexCell.Grid.EdgeEnum.Right | FlexCell.Grid.EdgeEnum.Top | FlexCell.Grid.EdgeEnum.Bottom | FlexCell.Grid.EdgeEnum.InsideVertical | FlexCell.Grid.EdgeEnum.InsideHorizontal, FlexCell.Grid.LineStyleEnum.xlThinLineStyle);		
		}

		private void mnuType_TextBox_Click(object sender, System.EventArgs e)
		{
			// Each Cell Type handler assigns one CellTypeEnum value to every cell in the
			// selection.
			grid1.Selection.CellType = FlexCell.Grid.CellTypeEnum.TextBox;
		}

		private void mnuType_ComboBox_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.CellType = FlexCell.Grid.CellTypeEnum.ComboBox;		
		}

		private void mnuType_CheckBox_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.CellType = FlexCell.Grid.CellTypeEnum.CheckBox;		
		}

		private void mnuType_Calendar_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.CellType = FlexCell.Grid.CellTypeEnum.Calendar;		
		}

		private void mnuType_Button_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.CellType = FlexCell.Grid.CellTypeEnum.Button;		
		}

		private void mnuType_HyperLink_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.CellType = FlexCell.Grid.CellTypeEnum.HyperLink;		
		}

		private void mnuType_Default_Click(object sender, System.EventArgs e)
		{
			// DEFAULT is a separate value from TextBox, so choosing it does not make cells TextBox
			// cells.
			grid1.Selection.CellType = FlexCell.Grid.CellTypeEnum.DEFAULT;
		}

		private void mnuMask_None_Click(object sender, System.EventArgs e)
		{
			// Each Mask handler assigns one MaskEnum value to the selection; NONE and DEFAULT are
			// distinct values.
			grid1.Selection.Mask = FlexCell.Grid.MaskEnum.NONE;		
		}

		private void mnuMask_Letter_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.Mask = FlexCell.Grid.MaskEnum.LETTER;		
		}

		private void mnuMask_Upper_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.Mask = FlexCell.Grid.MaskEnum.UPPER;		
		}

		private void mnuMask_Lower_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.Mask = FlexCell.Grid.MaskEnum.LOWER;		
		}

		private void mnuMask_Digital_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.Mask = FlexCell.Grid.MaskEnum.DIGITAL;		
		}

		private void mnuMask_Numeric_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.Mask = FlexCell.Grid.MaskEnum.Numeric;		
		}

		private void mnuMask_Default_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.Mask = FlexCell.Grid.MaskEnum.DEFAULT;		
		}

		private void mnuAlign_GeneralGeneral_Click(object sender, System.EventArgs e)
		{
			// The alignment values name the horizontal part first and the vertical part second,
			// and the sixteen handlers cover every pairing of the two.
			grid1.Selection.Alignment = FlexCell.Grid.AlignmentEnum.xlGeneralGeneral;		
		}

		private void mnuAlign_GeneralTop_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.Alignment = FlexCell.Grid.AlignmentEnum.xlGeneralTop;		
		}

		private void mnuAlign_GeneralCenter_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.Alignment = FlexCell.Grid.AlignmentEnum.xlGeneralCenter;		
		}

		private void mnuAlign_GeneralBottom_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.Alignment = FlexCell.Grid.AlignmentEnum.xlGeneralBottom;		
		}

		private void mnuAlign_LeftGeneral_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.Alignment = FlexCell.Grid.AlignmentEnum.xlLeftGeneral;		
		}

		private void mnuAlign_LeftTop_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.Alignment = FlexCell.Grid.AlignmentEnum.xlLeftTop;		
		}

		private void mnuAlign_LeftCenter_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.Alignment = FlexCell.Grid.AlignmentEnum.xlLeftCenter;		
		}

		private void mnuAlign_LeftBottom_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.Alignment = FlexCell.Grid.AlignmentEnum.xlLeftBottom;		
		}

		private void mnuAlign_CenterGeneral_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.Alignment = FlexCell.Grid.AlignmentEnum.xlCenterGeneral;		
		}

		private void mnuAlign_CenterTop_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.Alignment = FlexCell.Grid.AlignmentEnum.xlCenterTop;		
		}

		private void mnuAlign_CenterCenter_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.Alignment = FlexCell.Grid.AlignmentEnum.xlCenterCenter;		
		}

		private void mnuAlign_CenterBottom_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.Alignment = FlexCell.Grid.AlignmentEnum.xlCenterBottom;		
		}

		private void mnuAlign_RightGeneral_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.Alignment = FlexCell.Grid.AlignmentEnum.xlRightGeneral;		
		}

		private void mnuAlign_RightTop_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.Alignment = FlexCell.Grid.AlignmentEnum.xlRightTop;		
		}

		private void mnuAlign_RightCenter_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.Alignment = FlexCell.Grid.AlignmentEnum.xlRightCenter;		
		}

		private void mnuAlign_RightBottom_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.Alignment = FlexCell.Grid.AlignmentEnum.xlRightBottom;		
		}

		private void mnuTextColor_Click(object sender, System.EventArgs e)
		{
			ColorDialog dlg = new ColorDialog();

			// The color dialog starts from the active cell's text color, and the chosen color goes
			// to the whole selection.
			dlg.Color = grid1.ActiveCell.ForeColor;
			if(dlg.ShowDialog() == DialogResult.OK)
				grid1.Selection.ForeColor = dlg.Color;
			dlg.Dispose();	
		}

		private void mnuBackColor_Click(object sender, System.EventArgs e)
		{
			ColorDialog dlg = new ColorDialog();

			// Same as the text color handler, using the active cell's background color.
			dlg.Color = grid1.ActiveCell.BackColor;
			if(dlg.ShowDialog() == DialogResult.OK)
				grid1.Selection.BackColor = dlg.Color;
			dlg.Dispose();
		}

		private void mnuSetWrapText_Click(object sender, System.EventArgs e)
		{
			// Wrap, lock and printable are each set for the whole selection by a pair of handlers,
			// one setting true and one false.
			grid1.Selection.WrapText = true;
		}

		private void mnuCancelWrapText_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.WrapText = false;
		}

		private void mnuLock_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.Locked = true;
		}

		private void mnuUnlock_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.Locked = false;
		}

		private void mnuPrintable_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.Printable = true;
		}

		private void mnuUnprintable_Click(object sender, System.EventArgs e)
		{
			grid1.Selection.Printable = false;
		}

		private void mnuFLXSample_Click(object sender, System.EventArgs e)
		{
			// The same path shown in the menu text by frmDemo2_Load, joined with a backslash.
			grid1.OpenFile(System.Windows.Forms.Application.StartupPath + @"\Sample.flx");
		}

		private void mnuXMLSample_Click(object sender, System.EventArgs e)
		{
			// The XML sample goes through LoadFromXML, not OpenFile, which is used only for the
			// .flx sample.
			grid1.LoadFromXML(System.Windows.Forms.Application.StartupPath + @"\Sample.xml");
		}

		private void mnuExportToCSV_Click(object sender, System.EventArgs e)
		{
			// Passes an empty path and both flags as false, while the Excel export passes both
			// flags as true.
			grid1.ExportToCSV("", false, false);
		}
	}
}
