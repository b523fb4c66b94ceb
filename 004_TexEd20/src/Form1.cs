using System;
using System.IO;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace TexEd_2._0
{
	public class Form1 : System.Windows.Forms.Form
	{
		internal System.Windows.Forms.GroupBox grpBox;
		internal System.Windows.Forms.Button btnTransB;
		internal System.Windows.Forms.Button btnTransA;
		internal System.Windows.Forms.Button btnSpec;
		internal System.Windows.Forms.TextBox txtFile;
		internal System.Windows.Forms.Button btnLoad;
		internal System.Windows.Forms.ListView lstTextures;
		internal System.Windows.Forms.ColumnHeader colItem;
		internal System.Windows.Forms.ColumnHeader colAlpha;
		internal System.Windows.Forms.ColumnHeader colDXT;
		internal System.Windows.Forms.ColumnHeader colWidth;
		internal System.Windows.Forms.ColumnHeader colHeight;
		internal System.Windows.Forms.ColumnHeader colMaps;
		private System.Windows.Forms.ColumnHeader colOffset;
		private System.Windows.Forms.ColumnHeader colSize;
		private System.Windows.Forms.GroupBox grpExIm;
		internal System.Windows.Forms.Button btnImport;
		internal System.Windows.Forms.Button btnExport;
		private System.Windows.Forms.SaveFileDialog dlgSave;
		private System.Windows.Forms.PictureBox pic1;
		private System.Windows.Forms.CheckBox chkAlpha;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public Form1()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.grpBox = new System.Windows.Forms.GroupBox();
			this.btnTransB = new System.Windows.Forms.Button();
			this.btnTransA = new System.Windows.Forms.Button();
			this.btnSpec = new System.Windows.Forms.Button();
			this.txtFile = new System.Windows.Forms.TextBox();
			this.btnLoad = new System.Windows.Forms.Button();
			this.lstTextures = new System.Windows.Forms.ListView();
			this.colItem = new System.Windows.Forms.ColumnHeader();
			this.colAlpha = new System.Windows.Forms.ColumnHeader();
			this.colDXT = new System.Windows.Forms.ColumnHeader();
			this.colWidth = new System.Windows.Forms.ColumnHeader();
			this.colHeight = new System.Windows.Forms.ColumnHeader();
			this.colMaps = new System.Windows.Forms.ColumnHeader();
			this.colOffset = new System.Windows.Forms.ColumnHeader();
			this.colSize = new System.Windows.Forms.ColumnHeader();
			this.grpExIm = new System.Windows.Forms.GroupBox();
			this.btnImport = new System.Windows.Forms.Button();
			this.btnExport = new System.Windows.Forms.Button();
			this.dlgSave = new System.Windows.Forms.SaveFileDialog();
			this.pic1 = new System.Windows.Forms.PictureBox();
			this.chkAlpha = new System.Windows.Forms.CheckBox();
			this.grpBox.SuspendLayout();
			this.grpExIm.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.pic1)).BeginInit();
			this.SuspendLayout();
			// 
			// grpBox
			// 
			this.grpBox.Controls.Add(this.btnTransB);
			this.grpBox.Controls.Add(this.btnTransA);
			this.grpBox.Controls.Add(this.btnSpec);
			this.grpBox.Location = new System.Drawing.Point(8, 232);
			this.grpBox.Name = "grpBox";
			this.grpBox.Size = new System.Drawing.Size(192, 136);
			this.grpBox.TabIndex = 11;
			this.grpBox.TabStop = false;
			// 
			// btnTransB
			// 
			this.btnTransB.Enabled = false;
			this.btnTransB.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnTransB.Location = new System.Drawing.Point(24, 89);
			this.btnTransB.Name = "btnTransB";
			this.btnTransB.Size = new System.Drawing.Size(144, 23);
			this.btnTransB.TabIndex = 2;
			this.btnTransB.Text = "Transparency B";
			this.btnTransB.Click += new System.EventHandler(this.btnTransB_Click);
			// 
			// btnTransA
			// 
			this.btnTransA.Enabled = false;
			this.btnTransA.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnTransA.Location = new System.Drawing.Point(24, 57);
			this.btnTransA.Name = "btnTransA";
			this.btnTransA.Size = new System.Drawing.Size(144, 23);
			this.btnTransA.TabIndex = 1;
			this.btnTransA.Text = "Transparency A";
			this.btnTransA.Click += new System.EventHandler(this.btnTransA_Click);
			// 
			// btnSpec
			// 
			this.btnSpec.Enabled = false;
			this.btnSpec.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnSpec.Location = new System.Drawing.Point(24, 25);
			this.btnSpec.Name = "btnSpec";
			this.btnSpec.Size = new System.Drawing.Size(144, 23);
			this.btnSpec.TabIndex = 0;
			this.btnSpec.Text = "Non-transparent";
			this.btnSpec.Click += new System.EventHandler(this.btnSpec_Click);
			// 
			// txtFile
			// 
			this.txtFile.Location = new System.Drawing.Point(88, 8);
			this.txtFile.Name = "txtFile";
			this.txtFile.Size = new System.Drawing.Size(384, 20);
			this.txtFile.TabIndex = 10;
			// 
			// btnLoad
			// 
			this.btnLoad.Location = new System.Drawing.Point(8, 8);
			this.btnLoad.Name = "btnLoad";
			this.btnLoad.TabIndex = 9;
			this.btnLoad.Text = "Load VXT";
			this.btnLoad.Click += new System.EventHandler(this.btnLoad_Click);
			// 
			// lstTextures
			// 
			this.lstTextures.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
																						  this.colItem,
																						  this.colAlpha,
																						  this.colDXT,
																						  this.colWidth,
																						  this.colHeight,
																						  this.colMaps,
																						  this.colOffset,
																						  this.colSize});
			this.lstTextures.Location = new System.Drawing.Point(8, 40);
			this.lstTextures.MultiSelect = false;
			this.lstTextures.Name = "lstTextures";
			this.lstTextures.Size = new System.Drawing.Size(592, 184);
			this.lstTextures.TabIndex = 8;
			this.lstTextures.View = System.Windows.Forms.View.Details;
			this.lstTextures.SelectedIndexChanged += new System.EventHandler(this.lstTextures_SelectedIndexChanged);
			// 
			// colItem
			// 
			this.colItem.Text = "Name";
			// 
			// colAlpha
			// 
			this.colAlpha.Text = "Alpha Type";
			this.colAlpha.Width = 100;
			// 
			// colDXT
			// 
			this.colDXT.Text = "DDS Type";
			this.colDXT.Width = 100;
			// 
			// colWidth
			// 
			this.colWidth.Text = "Width";
			// 
			// colHeight
			// 
			this.colHeight.Text = "Height";
			// 
			// colMaps
			// 
			this.colMaps.Text = "Mipmaps";
			// 
			// colOffset
			// 
			this.colOffset.Text = "Offset";
			// 
			// colSize
			// 
			this.colSize.Text = "Size";
			// 
			// grpExIm
			// 
			this.grpExIm.Controls.Add(this.btnImport);
			this.grpExIm.Controls.Add(this.btnExport);
			this.grpExIm.Location = new System.Drawing.Point(207, 232);
			this.grpExIm.Name = "grpExIm";
			this.grpExIm.Size = new System.Drawing.Size(168, 136);
			this.grpExIm.TabIndex = 13;
			this.grpExIm.TabStop = false;
			// 
			// btnImport
			// 
			this.btnImport.Enabled = false;
			this.btnImport.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnImport.Location = new System.Drawing.Point(12, 73);
			this.btnImport.Name = "btnImport";
			this.btnImport.Size = new System.Drawing.Size(144, 23);
			this.btnImport.TabIndex = 3;
			this.btnImport.Text = "Import";
			this.btnImport.Click += new System.EventHandler(this.btnImport_Click);
			// 
			// btnExport
			// 
			this.btnExport.Enabled = false;
			this.btnExport.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnExport.Location = new System.Drawing.Point(12, 41);
			this.btnExport.Name = "btnExport";
			this.btnExport.Size = new System.Drawing.Size(144, 23);
			this.btnExport.TabIndex = 2;
			this.btnExport.Text = "Export";
			this.btnExport.Click += new System.EventHandler(this.btnExport_Click);
			// 
			// dlgSave
			// 
			this.dlgSave.DefaultExt = "dds";
			this.dlgSave.Filter = "DDS Files|*.dds|All Files|*.*";
			this.dlgSave.Title = "Save Texture As";
			// 
			// pic1
			// 
			this.pic1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.pic1.Location = new System.Drawing.Point(382, 232);
			this.pic1.Name = "pic1";
			this.pic1.Size = new System.Drawing.Size(150, 148);
			this.pic1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.pic1.TabIndex = 14;
			this.pic1.TabStop = false;
			// 
			// chkAlpha
			// 
			this.chkAlpha.AutoSize = true;
			this.chkAlpha.Location = new System.Drawing.Point(539, 289);
			this.chkAlpha.Name = "chkAlpha";
			this.chkAlpha.Size = new System.Drawing.Size(79, 17);
			this.chkAlpha.TabIndex = 15;
			this.chkAlpha.Text = "Show Alpha";
			this.chkAlpha.CheckedChanged += new System.EventHandler(this.chkAlpha_CheckedChanged);
			// 
			// Form1
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(617, 383);
			this.Controls.Add(this.chkAlpha);
			this.Controls.Add(this.pic1);
			this.Controls.Add(this.grpExIm);
			this.Controls.Add(this.grpBox);
			this.Controls.Add(this.txtFile);
			this.Controls.Add(this.btnLoad);
			this.Controls.Add(this.lstTextures);
			this.Name = "Form1";
			this.Text = "TexEd v2.0 - by Pixelsmith";
			this.Deactivate += new System.EventHandler(this.Form1_Deactivate);
			this.grpBox.ResumeLayout(false);
			this.grpExIm.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.pic1)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		/// <summary>
		/// The main entry point for the application.
		/// </summary>
		[STAThread]
		static void Main() 
		{
			Application.Run(new Form1());
		}

		// Loads the VXT Contents

		#region Load VXT

		private void btnLoad_Click(object sender, System.EventArgs e)
		{
			// Clear the Temp Files
			if (txtFile.Text != "")
			{
				// These are the preview bitmaps from the previous archive. File.Delete does not
				// throw for a missing file.
				File.Delete("tempalpha.bmp");
				File.Delete("tempmain.bmp");
			}

			// Declare the required bytes
			byte _byte;
			int intTexItems;
			byte[] _total = new byte[36];

			// Declare file functions
			OpenFileDialog dlgOpen = new OpenFileDialog();

			// Do a load
			btnLoad.Enabled = false;

			// Clear listview
			lstTextures.Items.Clear();

			// Disable Buttons
			btnSpec.Enabled = false;
			btnTransA.Enabled = false;
			btnTransB.Enabled = false;
			btnExport.Enabled = false;
			btnImport.Enabled = false;

			// Clear Group Box
			grpBox.Text = "";
			
			dlgOpen.Title = "Open file";
			dlgOpen.Filter = "VXT File|*.vxt|All Files|*.*";

			// Open up the file dialog
			if (dlgOpen.ShowDialog() == DialogResult.OK)
				txtFile.Text = dlgOpen.FileName;
			else
			{
				btnLoad.Enabled = true;
				return;
			}

			// Open the VXT file
			FileStream fsVXT = new FileStream(txtFile.Text, FileMode.Open);

			// Plug the VXT file to the reader
			BinaryReader brVXT = new BinaryReader(fsVXT);

			// Skip the VXT + Version
			brVXT.ReadBytes(8);

			// Read the number of images
			_byte = brVXT.ReadByte();

			// Skip useless textures and garbage
			brVXT.ReadBytes(11);

			// Convert the Texture items to INT
			intTexItems = _byte;

			// The count is one byte, so at most 255 entries are listed.
			int counter = 0;
			
			// Parse per texture
			while (counter <= intTexItems - 1)
			{	
				// Put the 36 bytes into a byte array
				_total = brVXT.ReadBytes(36);

				// Temporary String
				string strName, strType, strOffset, strAlpha;

				int AlphaToInt, intType;
				int intWidth;
				int intHeight;
				int intMaps;
				int intSize;

				// Setup Texture name
				strName = "Tex" + counter;
				// Setup Alpha
				AlphaToInt = System.Convert.ToInt32(_total[7].ToString() + _total[6].ToString() + _total[5].ToString() + _total[4].ToString());
				// Setup Offset
				strOffset = String.Format("{0:x2}", _total[19]);
				// Bytes 19 down to 16 each become two hex digits, so an offset stored
				// little-endian as 00 40 01 00 shows as "00014000". Export and import parse this
				// column back with base 16, so it must stay plain hex with no prefix.
				strOffset += String.Format("{0:x2}", _total[18]);
				strOffset += String.Format("{0:x2}", _total[17]);
				strOffset += String.Format("{0:x2}", _total[16]);
				// Setup Type
				intType = System.Convert.ToInt32(_total[23].ToString() + _total[22].ToString() + _total[21].ToString() + _total[20].ToString());
				// Setup Width
				intWidth = System.Convert.ToInt32(_total[25].ToString() + _total[24].ToString());
				// Setup Height
				intHeight = System.Convert.ToInt32(_total[27].ToString() + _total[26].ToString());
				// Setup Mipmaps
				intMaps = System.Convert.ToInt32(_total[31].ToString() + _total[30].ToString() + _total[29].ToString() + _total[28].ToString());
				
				// The type field uses the same join of bytes 23 down to 20, so a stored 0C 00 00
				// 00 reads as "00012" = 12. Unknown codes show as "xxxx", and CalcSize then sizes
				// them at 16 bytes per block.
				switch(intType)
				{
					case 11:
						strType = "P256s";
						break;
					case 12:
						strType = "DXT1";
						break;
					case 14:
						strType = "DXT2";
						break;
					case 15:
						strType = "DXT5";
						break;
					default:
						strType = "xxxx";
						break;
				}
				// The alpha field is read by joining the decimal text of bytes 7, 6, 5 and 4, not
				// as an integer. Bytes 1B 24 00 00 give "0"+"0"+"36"+"27" = 3627, bytes 09 24 give
				// 369 and 1B 25 give 3727. EditVXT writes exactly these byte pairs, so the two
				// must change together.
				switch(AlphaToInt)
				{
					case 3627:
						strAlpha = "Specular";
						break;
					case 369:
						strAlpha = "Transparent A";
						break;
					case 3727:
						strAlpha = "Transparent B";
						break;
					default:
						strAlpha = "xxxx";
						break;
				}

				// Texture Rendering Control
				if (intWidth == 10)
					intWidth = 256;
				// Width and height use the same decimal join over two bytes. 256 is stored as 00
				// 01 and joins to "1"+"0" = 10, and 512 as 00 02 joins to 20; these checks map
				// those back. A size under 256 joins as "0"+"128" and passes through unchanged.
				if (intWidth == 20)
					intWidth = 512;
				if (intHeight == 10)
					intHeight = 256;
				if (intHeight == 20)
					intHeight = 512;
				
				// Calculate the Texture Size if the full texture was exported
				intSize = CalcSize(intWidth, intHeight, strType, intMaps);

				// Populate list box
				lstTextures.Items.Insert(counter, strName);
				// The column order (name, alpha, type, width, height, maps, offset, size) is what
				// the SubItems indices 1 to 7 in export, import and the selection handler rely on.
				lstTextures.Items[counter].SubItems.Add(strAlpha);
				lstTextures.Items[counter].SubItems.Add(strType);
				lstTextures.Items[counter].SubItems.Add(intWidth.ToString());
				lstTextures.Items[counter].SubItems.Add(intHeight.ToString());
				lstTextures.Items[counter].SubItems.Add(intMaps.ToString());
				lstTextures.Items[counter].SubItems.Add(strOffset);
				lstTextures.Items[counter].SubItems.Add(intSize.ToString());

				counter++;

			}

			// Close all Files
			brVXT.Close();
			fsVXT.Close();

			lstTextures.Refresh();

			btnLoad.Enabled = true;
		}

		#endregion

		// Calculate the intSize of the Texture

		#region CalcSize

		private int CalcSize(int Width, int Height, string Type, int Maps)
		{
			// Sizes block-compressed data as 4x4 blocks of 8 bytes for DXT1 and 16 bytes for every
			// other type, summed over Maps levels. A 256x256 DXT1 with 3 maps gives 32768 + 8192 +
			// 2048 = 43008. Integer division makes levels under 4 pixels on a side add 0 bytes,
			// and a Maps of 0 or 1 gives the top level alone.
			int NewWidth = Width;
			int NewHeight = Height;

			int counter, counter2, intSize;

			if (Maps - 1 > 0)
			{
				if (Type == "DXT1")
				{
					intSize = (NewWidth/4)*(NewHeight/4)*8;
					for (counter = 1; counter < Maps; counter++)
					{
						NewWidth = NewWidth/2;
						NewHeight = NewHeight/2;
						if (NewWidth <= 1)
							NewWidth = 1;
						if (NewHeight <= 1)
							NewHeight = 1;
						intSize += (NewWidth/4)*(NewHeight/4)*8;
					}
					return intSize;
				}
				else
				{
					intSize = (NewWidth/4)*(NewHeight/4)*16;
					for (counter2 = 1; counter2 < Maps; counter2++)
					{
						NewWidth = NewWidth/2;
						NewHeight = NewHeight/2;
						if (NewWidth <= 1)
							NewWidth = 1;
						if (NewHeight <= 1)
							NewHeight = 1;
						intSize += (NewWidth/4)*(NewHeight/4)*16;
					}
					return intSize;
				}
			}
			else
			{
				if (Type == "DXT1")
					return (NewWidth/4)*(NewHeight/4)*8;
				else
					return (NewWidth/4)*(NewHeight/4)*16;
			}
		}

		#endregion
		
		// ReloadView reloads the VXT (useful for editing the internal texture settings)

		#region ReloadView

		private void ReloadView()
		{
			// Declare file functions
			byte _byte;
			// This is the same parse as btnLoad_Click, without the dialog and the bitmap cleanup.
			// It reads the path already in txtFile.
			int intTexItems;
			byte[] _total = new byte[36];

			// Do a load
			btnLoad.Enabled = false;

			// Clear listview
			lstTextures.Items.Clear();

			// Disable Buttons
			btnSpec.Enabled = false;
			btnTransA.Enabled = false;
			btnTransB.Enabled = false;
			btnExport.Enabled = false;
			btnImport.Enabled = false;

			// Clear Group Box
			grpBox.Text = "";
			
			// Open the VXT file
			FileStream fsVXT = new FileStream(txtFile.Text, FileMode.Open);

			// Plug the VXT file to the reader
			BinaryReader brVXT = new BinaryReader(fsVXT);

			// Skip the VXT + Version
			brVXT.ReadBytes(8);

			// Read the number of images
			_byte = brVXT.ReadByte();

			// Skip useless textures and garbage
			brVXT.ReadBytes(11);

			// Convert the Texture items to INT
			intTexItems = _byte;

			int counter = 0;
			
			// Parse per texture
			while (counter <= intTexItems - 1)
			{	
				// Put the 36 bytes into a byte array
				_total = brVXT.ReadBytes(36);

				// Temporary String
				string strName, strType, strOffset, strAlpha;

				int AlphaToInt, intType;
				int intWidth;
				int intHeight;
				int intMaps;
				int intSize;

				// Setup Texture name
				strName = "Tex" + counter;
				// Setup Alpha
				AlphaToInt = System.Convert.ToInt32(_total[7].ToString() + _total[6].ToString() + _total[5].ToString() + _total[4].ToString());
				// Setup Offset
				strOffset = String.Format("{0:x2}", _total[19]);
				strOffset += String.Format("{0:x2}", _total[18]);
				strOffset += String.Format("{0:x2}", _total[17]);
				strOffset += String.Format("{0:x2}", _total[16]);
				// Setup Type
				intType = System.Convert.ToInt32(_total[23].ToString() + _total[22].ToString() + _total[21].ToString() + _total[20].ToString());
				// Setup Width
				intWidth = System.Convert.ToInt32(_total[25].ToString() + _total[24].ToString());
				// Setup Height
				intHeight = System.Convert.ToInt32(_total[27].ToString() + _total[26].ToString());
				// Setup Mipmaps
				intMaps = System.Convert.ToInt32(_total[31].ToString() + _total[30].ToString() + _total[29].ToString() + _total[28].ToString());
				
				switch(intType)
				{
					case 11:
					{
						strType = "P256s";
						break;
					}
					case 12:
					{
						strType = "DXT1";
						break;
					}
					case 14:
					{
						strType = "DXT2";
						break;
					}
					case 15:
					{
						strType = "DXT5";
						break;
					}
					default:
					{
						strType = "xxxx";
						break;
					}
				}
				switch(AlphaToInt)
				{
					case 3627:
					{
						strAlpha = "Specular";
						break;
					}
					case 369:
					{
						strAlpha = "Transparent A";
						break;
					}
					case 3727:
					{
						strAlpha = "Transparent B";
						break;
					}
					default:
					{
						strAlpha = "xxxx";
						break;
					}
				}

				// Texture Rendering Control
				if (intWidth == 10)
					intWidth = 256;
				if (intWidth == 20)
					intWidth = 512;
				if (intHeight == 10)
					intHeight = 256;
				if (intHeight == 20)
					intHeight = 512;
				
				// Calculate the Texture Size if the full texture was exported
				intSize = CalcSize(intWidth, intHeight, strType, intMaps);

				// Populate list box
				lstTextures.Items.Insert(counter, strName);
				lstTextures.Items[counter].SubItems.Add(strAlpha);
				lstTextures.Items[counter].SubItems.Add(strType);
				lstTextures.Items[counter].SubItems.Add(intWidth.ToString());
				lstTextures.Items[counter].SubItems.Add(intHeight.ToString());
				lstTextures.Items[counter].SubItems.Add(intMaps.ToString());
				lstTextures.Items[counter].SubItems.Add(strOffset);
				lstTextures.Items[counter].SubItems.Add(intSize.ToString());

				counter++;

			}

			// Close all Files
			brVXT.Close();
			fsVXT.Close();

			lstTextures.Refresh();

			btnLoad.Enabled = true;
		}

		#endregion

		// Section Dealing with creating the DDS File for export

		#region Creating Top of the Header

		private void CreateTop(BinaryWriter bfs, string strHeight, string strWidth, string strMips)
		{
			// Start of File
			bfs.Write(System.Convert.ToByte(0x44));
			bfs.Write(System.Convert.ToByte(0x44));
			bfs.Write(System.Convert.ToByte(0x53));
			bfs.Write(System.Convert.ToByte(0x20));
			// After the "DDS " magic comes the header size, 124, as a little-endian dword. With
			// CreateMiddle and CreateEnd this writes 76 + 32 + 20 = 128 bytes, the length import
			// skips on a DDS file.
			bfs.Write(System.Convert.ToByte(0x7c));
			
			for (int i = 0; i < 3; i++)
			{
				bfs.Write(System.Convert.ToByte(0x00));
			}

			// Static Block
			if (strMips.ToString() == "1")
			{
				// Flags 0x1007 mark caps, height, width and pixel format. The mipmapped branch
				// adds 0x20000 so that the mip count field is read.
				bfs.Write(System.Convert.ToByte(0x07));
				bfs.Write(System.Convert.ToByte(0x10));
				bfs.Write(System.Convert.ToByte(0x00));
				bfs.Write(System.Convert.ToByte(0x00));
			}
			else
			{
				bfs.Write(System.Convert.ToByte(0x07));
				bfs.Write(System.Convert.ToByte(0x10));
				bfs.Write(System.Convert.ToByte(0x02));
				bfs.Write(System.Convert.ToByte(0x00));
			}

			// Height
			if (strHeight.ToString() == "256")
			{
				bfs.Write(System.Convert.ToByte(0x00));
				bfs.Write(System.Convert.ToByte(0x01));
				bfs.Write(System.Convert.ToByte(0x00));
				bfs.Write(System.Convert.ToByte(0x00));
			}
			else if (strHeight.ToString() == "512")
			{
				bfs.Write(System.Convert.ToByte(0x00));
				bfs.Write(System.Convert.ToByte(0x02));
				bfs.Write(System.Convert.ToByte(0x00));
				bfs.Write(System.Convert.ToByte(0x00));
			}
			else
			{
				// Sizes other than 256 and 512 are written as one byte plus three zeros, so they
				// must be at most 255; Convert.ToByte throws an OverflowException above that.
				// Height comes before width in the DDS header, which is why callers pass column 4
				// before column 3.
				bfs.Write(System.Convert.ToByte(strHeight.ToString()));
				for (int i = 0; i < 3; i++)
				{
					bfs.Write(System.Convert.ToByte(0x00));
				}
			}

			// Width
			if (strWidth.ToString() == "256")
			{
				bfs.Write(System.Convert.ToByte(0x00));
				bfs.Write(System.Convert.ToByte(0x01));
				bfs.Write(System.Convert.ToByte(0x00));
				bfs.Write(System.Convert.ToByte(0x00));
			}
			else if (strWidth.ToString() == "512")
			{
				bfs.Write(System.Convert.ToByte(0x00));
				bfs.Write(System.Convert.ToByte(0x02));
				bfs.Write(System.Convert.ToByte(0x00));
				bfs.Write(System.Convert.ToByte(0x00));
			}
			else
			{
				bfs.Write(System.Convert.ToByte(strWidth.ToString()));
				for (int i = 0; i < 3; i++)
				{
					bfs.Write(System.Convert.ToByte(0x00));
				}
			}

			// Another Static Block
			bfs.Write(System.Convert.ToByte(0x00));
			// These 8 bytes are the zero pitch and depth dwords.
			bfs.Write(System.Convert.ToByte(0x00));
			for (int i = 0; i < 6; i++)
			{
				bfs.Write(System.Convert.ToByte(0x00));
			}

			// Per texture Mipmaps
			if (strMips.ToString() == "1")
				bfs.Write(System.Convert.ToByte(0x00));
			else
				bfs.Write(System.Convert.ToByte(strMips.ToString()));
					
			// Three bytes finish the mip count dword and 44 reserved bytes follow, bringing the
			// header to 76 bytes, where the pixel format begins.
			for (int i = 0; i < 47; i++)
			{
				bfs.Write(System.Convert.ToByte(0x00));
			}
		}

		#endregion

		#region Creating Middle of the Header

		private void CreateMiddle(BinaryWriter bfs, string strType)
		{
			// This starts the 32-byte pixel format block: its size, then flags 4 marking a FourCC.
			// P256s gets a zero FourCC.
			bfs.Write(System.Convert.ToByte(0x20));

			for (int i = 0; i < 3; i++)
			{
				bfs.Write(System.Convert.ToByte(0x00));
			}

			bfs.Write(System.Convert.ToByte(0x04));

			for (int i = 0; i < 3; i++)
			{
				bfs.Write(System.Convert.ToByte(0x00));
			}

			// Per Texture DXT

			switch(strType)
			{
				case "P256s":
				{
					bfs.Write(System.Convert.ToByte(0x00));
					bfs.Write(System.Convert.ToByte(0x00));
					bfs.Write(System.Convert.ToByte(0x00));
					bfs.Write(System.Convert.ToByte(0x00));
					break;
				}
				case "DXT1":
				{
					bfs.Write(System.Convert.ToByte(0x44));
					bfs.Write(System.Convert.ToByte(0x58));
					bfs.Write(System.Convert.ToByte(0x54));
					bfs.Write(System.Convert.ToByte(0x31));
					break;
				}
				case "DXT2":
				{
					bfs.Write(System.Convert.ToByte(0x44));
					bfs.Write(System.Convert.ToByte(0x58));
					bfs.Write(System.Convert.ToByte(0x54));
					bfs.Write(System.Convert.ToByte(0x32));
					break;
				}
				case "DXT5":
				{
					bfs.Write(System.Convert.ToByte(0x44));
					bfs.Write(System.Convert.ToByte(0x58));
					bfs.Write(System.Convert.ToByte(0x54));
					bfs.Write(System.Convert.ToByte(0x35));
					break;
				}
			}

			// These are the bit count and the four channel masks, all zero for a FourCC format.
			for (int i = 0; i < 20; i++)
			{
				bfs.Write(System.Convert.ToByte(0x00));
			}
		}

		#endregion

		#region Creating End of the Header

		private void CreateEnd(BinaryWriter bfs, string strMips)
		{
			if (strMips.ToString() == "1")
			{
				// Caps 0x1000 marks a plain texture; the mipmapped branch writes 0x401008, adding
				// the complex and mipmap bits. The 17 zeros finish this dword and fill caps2,
				// caps3, caps4 and the reserved dword.
				bfs.Write(System.Convert.ToByte(0x00));
				bfs.Write(System.Convert.ToByte(0x10));
				bfs.Write(System.Convert.ToByte(0x00));
			}
			else
			{
				bfs.Write(System.Convert.ToByte(0x08));
				bfs.Write(System.Convert.ToByte(0x10));
				bfs.Write(System.Convert.ToByte(0x40));
			}

			for (int i = 0; i < 17; i++)
			{
				bfs.Write(System.Convert.ToByte(0x00));
			}
		}
		#endregion

		// Selected Index Changed Event, sets the Button of the Group Box to Graphic Type (sets the button enabled/disabled
		// for correct graphic format

		#region lstTextures_SelectedIndexChanged

		private void lstTextures_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			System.Windows.Forms.ListView.SelectedListViewItemCollection selectedItems = lstTextures.SelectedItems;

			// The preview is built before the buttons change. The event also fires when the
			// selection is cleared; the buttons then have no texture to work on and are disabled.
			// Alpha text other than the three known names leaves them as they were.
			BuildPreview();

			if (selectedItems.Count == 0)
			{
				btnSpec.Enabled = false;
				btnTransA.Enabled = false;
				btnTransB.Enabled = false;
				btnExport.Enabled = false;
				btnImport.Enabled = false;
			}

			foreach (System.Windows.Forms.ListViewItem actItem in selectedItems)
			{
				// Lets set the Group Box label
				grpBox.Text = actItem.Text;
				grpExIm.Text = actItem.Text;
				if (actItem.SubItems[1].Text == "Specular")
				{
					btnSpec.Enabled = false;
					btnTransA.Enabled = true;
					btnTransB.Enabled = true;
					btnExport.Enabled = true;
					btnImport.Enabled = true;
				}
				else
				{
					if (actItem.SubItems[1].Text == "Transparent A")
					{
						btnSpec.Enabled = true;
						btnTransA.Enabled = false;
						btnTransB.Enabled = true;
						btnExport.Enabled = true;
						btnImport.Enabled = true;
					}
					else
					{
						if (actItem.SubItems[1].Text == "Transparent B")
						{
							btnSpec.Enabled = true;
							btnTransA.Enabled = true;
							btnTransB.Enabled = false;
							btnExport.Enabled = true;
							btnImport.Enabled = true;
						}
					}
				}
			}
		}

		#endregion

		// Edit VXT Section

		#region btnSpec_Click

		private void btnSpec_Click(object sender, System.EventArgs e)
		{
			bool IsSuccessfull = EditVXT(txtFile.Text, lstTextures.SelectedIndices[0], 0);
			if (!IsSuccessfull)
                MessageBox.Show("Error");

			// Re-reading the file makes the alpha column show the value just written. It also
			// clears the selection and disables the alpha, Export and Import buttons.
			ReloadView();
		}

		private void btnTransA_Click(object sender, System.EventArgs e)
		{
			bool IsSuccessfull = EditVXT(txtFile.Text, lstTextures.SelectedIndices[0], 1);
			if (!IsSuccessfull)
                MessageBox.Show("Error");

			ReloadView();
		}

		private void btnTransB_Click(object sender, System.EventArgs e)
		{
			bool IsSuccessfull = EditVXT(txtFile.Text, lstTextures.SelectedIndices[0], 2);
			if (!IsSuccessfull)
                MessageBox.Show("Error");

			ReloadView();
		}

		private bool EditVXT(string file, int textureIndex, int alphaType)
		{
			// Open the file
			FileStream fsVXT = new FileStream(file, FileMode.Open);

			// Setup the Writer
			BinaryWriter brVXT = new BinaryWriter(fsVXT);

			// Calculate offset of texture
			int offset = 20;
			// The file header is 20 bytes (8 skipped, 1 count, 11 skipped), and each entry is 36
			// bytes with the alpha field at byte 4. Entry 2 therefore starts at 20 + 72 = 92, and
			// its alpha field is at 96. Only the low two bytes of that field are rewritten.
			offset += textureIndex * 36;
			offset += 4;

            try
            {
                // Seek the offset
                brVXT.Seek(offset, SeekOrigin.Begin);

                // Write the data
                switch (alphaType)
                {
                    // These byte pairs are the ones the load switch reads back as 3627, 369 and
                    // 3727. An alphaType other than 0, 1 or 2 writes nothing and still returns
                    // true.
                    case 0:
                    {
                        brVXT.Write(System.Convert.ToByte(0x1b));
                        brVXT.Write(System.Convert.ToByte(0x24));
                        break;
                    }
                    case 1:
                    {
                        brVXT.Write(System.Convert.ToByte(0x09));
                        brVXT.Write(System.Convert.ToByte(0x24));
                        break;
                    }
                    case 2:
                    {
                        brVXT.Write(System.Convert.ToByte(0x1b));
                        brVXT.Write(System.Convert.ToByte(0x25));
                        break;
                    }
                }

                // The return still runs the finally block, so both streams close on success as
                // well.
                return true;
            }
            catch
            {

            }
            finally
            {
                // Close the Writer
                brVXT.Close();

                // Close the file
                fsVXT.Close();
            }
            // Reached only when Seek or Write threw.
            return false;
		}

		#endregion

		#region btnExport_Click

		private void btnExport_Click(object sender, System.EventArgs e)
		{
			// Browse for name and path

			DialogResult results = dlgSave.ShowDialog();
			if (results == DialogResult.Cancel) { return; }

			int itemNum = lstTextures.SelectedIndices[0];

			btnExport.Enabled = false;

			// Open DDS file
			FileStream fsDDS = new FileStream(dlgSave.FileName, FileMode.Create);

			// Setup DDS Writer
			BinaryWriter brDDS = new BinaryWriter(fsDDS);

			FileStream fsVXT = null;
			try
			{
				// Create Header for DDS file
				CreateTop(brDDS, lstTextures.Items[itemNum].SubItems[4].Text, lstTextures.Items[itemNum].SubItems[3].Text, lstTextures.Items[itemNum].SubItems[5].Text);
				CreateMiddle(brDDS, lstTextures.Items[itemNum].SubItems[2].Text);
				CreateEnd(brDDS, lstTextures.Items[itemNum].SubItems[5].Text);

				// Open VXT file
				fsVXT = new FileStream(txtFile.Text, FileMode.Open);

				// Seek to start of raw data
				BinaryReader brVXT = new BinaryReader(fsVXT);

				// The offset column is parsed as hex and the size column below as decimal,
				// matching how the load formats them.
				brVXT.BaseStream.Seek(System.Convert.ToInt32(lstTextures.Items[itemNum].SubItems[6].Text, 16), SeekOrigin.Begin);

				// Read raw data offset according to size and put in byte array until size count has been reached

				for (int i = 0; i < System.Convert.ToInt32(lstTextures.Items[itemNum].SubItems[7].Text); i++)
				{
					byte _byte = brVXT.ReadByte();
					brDDS.Write(_byte);
				}

				// Close VXT
				fsVXT.Close();
				brVXT.Close();
			}
			catch (Exception ex)
			{
				// A read past the end of the archive leaves it open otherwise.
				if (fsVXT != null) { fsVXT.Close(); }
				MessageBox.Show("Error Creating File!\n" + "Error Type: " + ex.ToString());
			}
			finally
			{
				// Close all open resources
				brDDS.Close();

				// Close all open resources
				fsDDS.Close();

				btnExport.Enabled = true;
			}
		}
		#endregion

		#region btnImport_Click

		private void btnImport_Click(object sender, System.EventArgs e)
		{
			// Browse for name and path

			OpenFileDialog dlgOpen = new OpenFileDialog();

			DialogResult results = dlgOpen.ShowDialog();
			if (results != DialogResult.OK) { return; }

			int itemNum = lstTextures.SelectedIndices[0];

			btnImport.Enabled = false;

			// Open DDS file
			FileStream fsDDS = new FileStream(dlgOpen.FileName, FileMode.Open);

			// Setup DDS Reader
			BinaryReader brDDS = new BinaryReader(fsDDS);

			// The archive is rebuilt in temp.dxt: the bytes before the texture offset, then Size
			// bytes from the DDS after its 128-byte header, then the archive tail. CreateNew
			// throws if temp.dxt already exists, and the catch reports it before the archive is
			// touched.
			FileStream fsTemp = null;
			FileStream fsVXT = null;
			try
			{
				// Open Temp file
				fsTemp = new FileStream("temp.dxt", FileMode.CreateNew);

				// Setup Temp Writer
				BinaryWriter brTemp = new BinaryWriter(fsTemp);
				
				// Open VXT file
				fsVXT = new FileStream(txtFile.Text, FileMode.Open);

				// Read the contents of the VXT
				BinaryReader brVXT = new BinaryReader(fsVXT);

				// Save length
				long lenRemain = brVXT.BaseStream.Length;

				// Write unedited contents of VXT to temp
				brTemp.Write(brVXT.ReadBytes(System.Convert.ToInt32(lstTextures.Items[itemNum].SubItems[6].Text, 16)));

				// Remove bytes from remaining
				lenRemain -= System.Convert.ToInt32(lstTextures.Items[itemNum].SubItems[6].Text, 16);

				// Seek past header of DDS
				brDDS.ReadBytes(128);
				
				// Read DDS contents to temp
				for (int i = 0; i < System.Convert.ToInt32(lstTextures.Items[itemNum].SubItems[7].Text); i++)
				{
					byte _byte = brDDS.ReadByte();
					brTemp.Write(_byte);

					// lenRemain ends as file length minus offset minus Size, for example 100000 -
					// 16384 - 43008 = 40608 tail bytes. The archive then skips the Size bytes of
					// the old texture, so the tail lines up with its end; bytes of the DDS past
					// Size, such as further mipmaps, are left out. A DDS shorter than 128 + Size
					// makes ReadByte throw, and the catch reports it.
					lenRemain--;
				}

				// Skip the old texture
				brVXT.ReadBytes(System.Convert.ToInt32(lstTextures.Items[itemNum].SubItems[7].Text));

				// Read remaining contents of original VXT to temp
				for (int i = 0; i < lenRemain; i++)
				{
					byte _byte = brVXT.ReadByte();
					brTemp.Write(_byte);
				}

				// Close Temp resources
				fsTemp.Close();
				// Both files are closed before the delete and copy, because the archive cannot be
				// deleted while this process holds it open, and the temp file is the copy source.
				brTemp.Close();

				// Close VXT resources
				fsVXT.Close();
				brVXT.Close();

				// Delete the old VXT
				File.Delete(txtFile.Text);

				// Copy the Temp File to the Old VXT name
				File.Copy("temp.dxt", txtFile.Text);

				// Delete Temp File
				File.Delete("temp.dxt");
			}
			catch (Exception ex)
			{
				// A failed import closes what it opened and drops its temp.dxt, unless the old
				// archive is already deleted and temp.dxt is all that is left of it.
				if (fsVXT != null) { fsVXT.Close(); }
				if (fsTemp != null && File.Exists(txtFile.Text)) { fsTemp.Close(); File.Delete("temp.dxt"); }
				MessageBox.Show("Error Importing File!\n" + "Error Type: " + ex.ToString());
			}
			finally
			{
				// Close all open resources
				brDDS.Close();

				// Close all open resources
				fsDDS.Close();

				btnImport.Enabled = true;
			}
		}

		#endregion

		private void chkAlpha_CheckedChanged(object sender, System.EventArgs e)
		{
			// This only swaps between the bitmaps the last preview left; nothing is reconverted.
			if (chkAlpha.Checked == true)
			{
				pic1.ImageLocation = "tempalpha.bmp";
			}
			else
			{
				pic1.ImageLocation = "tempmain.bmp";
			}
		}

		#region BuildPreview

		private void BuildPreview()
		{
			// Builds the preview. It writes the selected texture to temp.dds, converts it through
			// temp.tga into the bitmaps, then removes the dds and tga. The bitmaps stay so that
			// Show Alpha can switch images without a rebuild. With no single selection it does
			// nothing.
			Application.DoEvents();
	
			int itemNum = 0;
			
			// Check to see if exactly one item is selected
			if (lstTextures.SelectedIndices.Count == 1)
			{
				itemNum = lstTextures.SelectedIndices[0];

				btnExport.Enabled = false;

				// Open DDS file
				FileStream fsDDS = new FileStream("temp.dds", FileMode.Create);

				// Setup DDS Writer
				BinaryWriter brDDS = new BinaryWriter(fsDDS);

				FileStream fsVXT = null;
				try
				{
					// Create Header for DDS file
					CreateTop(brDDS, lstTextures.Items[itemNum].SubItems[4].Text, lstTextures.Items[itemNum].SubItems[3].Text, lstTextures.Items[itemNum].SubItems[5].Text);
					CreateMiddle(brDDS, lstTextures.Items[itemNum].SubItems[2].Text);
					CreateEnd(brDDS, lstTextures.Items[itemNum].SubItems[5].Text);

					// Open VXT file
					fsVXT = new FileStream(txtFile.Text, FileMode.Open);

					// Seek to start of raw data
					BinaryReader brVXT = new BinaryReader(fsVXT);

					brVXT.BaseStream.Seek(System.Convert.ToInt32(lstTextures.Items[itemNum].SubItems[6].Text, 16), SeekOrigin.Begin);

					// Read raw data offset according to size and put in byte array until size count has been reached

					for (int i = 0; i < System.Convert.ToInt32(lstTextures.Items[itemNum].SubItems[7].Text); i++)
					{
						byte _byte = brVXT.ReadByte();
						brDDS.Write(_byte);
					}

					// Close VXT
					fsVXT.Close();
					brVXT.Close();
				}
				catch (Exception ex)
				{
					if (fsVXT != null) { fsVXT.Close(); }
					MessageBox.Show("Error Creating Preview!\n" + "Error Type: " + ex.ToString());
				}
				finally
				{
					// Close all open resources
					brDDS.Close();

					// Close all open resources
					fsDDS.Close();

					btnExport.Enabled = true;
				}

				Draw drawClass = new Draw();

				string strDDS = "temp.dds";
				string strTGA = "temp.tga";
				string strBMPAlpha = "tempalpha.bmp";
				string strBMPMain;

				if (chkAlpha.Checked == true)
					strBMPMain = "tempalpha.bmp";
				else
					strBMPMain = "tempmain.bmp";

				drawClass.ConvertDDStoTGA(strDDS, strTGA);
				// Both bitmaps are built, so that Show Alpha can switch to either of them.
				drawClass.ConvertTGAtoBMPS(strTGA, "tempmain.bmp", strBMPAlpha);

				pic1.ImageLocation = strBMPMain;

				File.Delete("temp.dds");
				File.Delete("temp.tga");
			}
		}
		#endregion

		#region Form1_Deactivate
		private void Form1_Deactivate(object sender, System.EventArgs e)
		{
			if (txtFile.Text != "")
			{
				// The same cleanup runs whenever the window loses focus; the next selection change
				// rebuilds them.
				File.Delete("tempalpha.bmp");
				File.Delete("tempmain.bmp");
			}
		}
		#endregion

	}
}
