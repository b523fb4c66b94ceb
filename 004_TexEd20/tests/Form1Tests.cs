using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using Thread = System.Threading.Thread;
using System.Windows.Forms;
using Xunit;

namespace TexEd_2._0.Tests
{
	public class StartTests
	{
		[Fact]
		public void MainOpensTheWindowAndClosesCleanly()
		{
			string title = null;
			using (Timer timer = new Timer { Interval = 100 })
			{
				timer.Tick += delegate
				{
					foreach (Form form in Application.OpenForms.Cast<Form>().ToList())
					{
						title = form.Text;
						form.Close();
					}
				};
				timer.Start();
				typeof(Form1).Assembly.EntryPoint.Invoke(null, null);
			}
			Assert.Equal("TexEd v2.0 - by Pixelsmith", title);
		}
	}

	public class Form1Tests : IDisposable
	{
		readonly Form1 form = new Form1();
		// The folder stays: Mono's file dialog hangs on accepting a name when the folder that it
		// last used has gone.
		readonly string dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "TexEd20.Tests")).FullName;

		public Form1Tests()
		{
			// The preview's and the import's temporary files go in the working folder.
			Array.ForEach(Directory.GetFiles(dir), File.Delete);
			Directory.SetCurrentDirectory(dir);
			form.Show();
		}

		public void Dispose()
		{
			form.Close();
		}

		T Find<T>(string name) where T : Control
		{
			return (T)form.Controls.Find(name, true)[0];
		}

		ListView List { get { return Find<ListView>("lstTextures"); } }

		/// <summary>Gives the picture box the time a person would to load an image other than the one shown.</summary>
		Bitmap Picture(Image shown)
		{
			PictureBox pic1 = Find<PictureBox>("pic1");
			for (int i = 0; i < 250 && (pic1.Image == shown || pic1.Image == pic1.InitialImage); i++)
			{
				Application.DoEvents();
				Thread.Sleep(20);
			}
			return (Bitmap)pic1.Image;
		}

		string[] Row(int index)
		{
			return List.Items[index].SubItems.Cast<ListViewItem.ListViewSubItem>().Select(s => s.Text).ToArray();
		}

		/// <summary>A 36-byte record: the two mode bytes, data offset, type, square size under 256 and mip count.</summary>
		static byte[] Record(byte mode4, byte mode5, int offset, byte type, byte size, byte mips)
		{
			byte[] record = new byte[36];
			record[4] = mode4;
			record[5] = mode5;
			BitConverter.GetBytes(offset).CopyTo(record, 16);
			record[20] = type;
			record[24] = size;
			record[26] = size;
			record[28] = mips;
			return record;
		}

		static byte[] Repeat(int count, params byte[] block)
		{
			return Enumerable.Repeat(block, count).SelectMany(b => b).ToArray();
		}

		/// <summary>
		/// The data after three records, in 4x4 blocks: a red 8x8 DXT1 at 0x80, a red 8x8 DXT5 of
		/// ten levels (those under 4 pixels hold no bytes) with alpha 0x80 at 0xa0, and an opaque blue 8x8 DXT2 at 0xf0.
		/// </summary>
		static readonly byte[] Data = Repeat(4, 0, 0xf8, 0, 0, 0, 0, 0, 0)
			.Concat(Repeat(5, 0x80, 0x80, 0, 0, 0, 0, 0, 0, 0, 0xf8, 0, 0, 0, 0, 0, 0))
			.Concat(Repeat(4, 0xff, 0xff, 0xff, 0xff, 0xff, 0xff, 0xff, 0xff, 0x1f, 0, 0, 0, 0, 0, 0, 0)).ToArray();

		string Vxt(byte[] data, params byte[][] records)
		{
			string path = Path.Combine(dir, "a.vxt");
			byte[] header = new byte[20];
			header[8] = (byte)records.Length;
			File.WriteAllBytes(path, header.Concat(records.SelectMany(r => r)).Concat(data).ToArray());
			return path;
		}

		string Archive()
		{
			return Vxt(Data, Record(0x1b, 0x24, 0x80, 0x0c, 8, 1), Record(0x1b, 0x25, 0xa0, 0x0f, 8, 10), Record(0x09, 0x24, 0xf0, 0x0e, 8, 1));
		}

		void Load(string path)
		{
			Dialogs.Run(Find<Button>("btnLoad").PerformClick, path);
		}

		[Fact]
		public void LoadListsEachRecordWithOffsetAndSize()
		{
			Load(Archive());
			Assert.Equal(new[] { "Tex0", "Specular", "DXT1", "8", "8", "1", "00000080", "32" }, Row(0));
			Assert.Equal(new[] { "Tex1", "Transparent B", "DXT5", "8", "8", "10", "000000a0", "80" }, Row(1));
			Assert.Equal(new[] { "Tex2", "Transparent A", "DXT2", "8", "8", "1", "000000f0", "64" }, Row(2));
		}

		[Fact]
		public void SizeFollowsBlockBytesAndMipLevels()
		{
			Load(Vxt(new byte[0], Record(0x1b, 0x24, 0, 0x0c, 8, 1), Record(0x1b, 0x24, 0, 0x0e, 8, 1),
				Record(0x1b, 0x24, 0, 0x0c, 16, 3), Record(0x1b, 0x24, 0, 0x0f, 8, 4)));
			// DXT1 takes 8 bytes a block and the others 16; each level halves the sides, and
			// levels under 4 pixels add nothing.
			Assert.Equal(new[] { "32", "64", "168", "80" }, List.Items.Cast<ListViewItem>().Select(i => i.SubItems[7].Text));
		}

		[Fact]
		public void SelectingATextureShowsItsPreviewAndSetsTheButtons()
		{
			Load(Archive());
			List.Items[0].Selected = true;
			Bitmap dxt1 = Picture(null);
			Assert.Equal(Color.FromArgb(255, 0, 0), dxt1.GetPixel(7, 7));
			Assert.Equal("Tex0", Find<GroupBox>("grpBox").Text);
			Assert.Equal(new[] { false, true, true, true, true }, new[] { "btnSpec", "btnTransA", "btnTransB", "btnExport", "btnImport" }.Select(b => Find<Button>(b).Enabled));

			// DXT2 is decoded with the DXT3 layout of its blocks.
			List.Items[2].Selected = true;
			Assert.Equal(Color.FromArgb(0, 0, 255), Picture(dxt1).GetPixel(7, 7));

			// With the row deselected, no button is left to work on it.
			List.Items[2].Selected = false;
			Assert.DoesNotContain(true, new[] { "btnSpec", "btnTransA", "btnTransB", "btnExport", "btnImport" }.Select(b => Find<Button>(b).Enabled));
		}

		[Fact]
		public void ShowAlphaSwitchesToTheAlphaBitmap()
		{
			Load(Archive());
			List.Items[1].Selected = true;
			Bitmap colour = Picture(null);
			Find<CheckBox>("chkAlpha").Checked = true;
			Assert.Equal(Color.FromArgb(0x80, 0x80, 0x80), Picture(colour).GetPixel(0, 0));
		}

		[Fact]
		public void ModeButtonRewritesTheRecordAndReloads()
		{
			string path = Archive();
			Load(path);
			byte[] expected = File.ReadAllBytes(path);
			List.Items[1].Selected = true;
			Assert.Empty(Dialogs.Run(Find<Button>("btnTransA").PerformClick));
			// Record 1 starts at 20 + 36; its mode bytes are 4 and 5.
			expected[60] = 0x09;
			expected[61] = 0x24;
			Assert.Equal(expected, File.ReadAllBytes(path));
			Assert.Equal("Transparent A", Row(1)[1]);
			// The reload leaves no row selected, so Export and Import wait for one.
			Assert.False(Find<Button>("btnExport").Enabled || Find<Button>("btnImport").Enabled);
		}

		[Fact]
		public void ExportWritesTheDdsHeaderAndTheTexture()
		{
			Load(Archive());
			List.Items[1].Selected = true;
			string dds = Path.Combine(dir, "out.dds");
			Assert.Empty(Dialogs.Run(Find<Button>("btnExport").PerformClick, dds));
			byte[] header = new byte[128];
			Encoding.ASCII.GetBytes("DDS ").CopyTo(header, 0);
			BitConverter.GetBytes(124).CopyTo(header, 4);
			BitConverter.GetBytes(0x21007).CopyTo(header, 8);
			header[12] = 8;
			header[16] = 8;
			header[28] = 10;
			header[76] = 32;
			header[80] = 4;
			Encoding.ASCII.GetBytes("DXT5").CopyTo(header, 84);
			BitConverter.GetBytes(0x401008).CopyTo(header, 108);
			Assert.Equal(header.Concat(Data.Skip(32).Take(80)), File.ReadAllBytes(dds));
		}

		[Fact]
		public void ImportReplacesTheTextureOnlyWhenTheDdsHoldsIt()
		{
			string path = Archive();
			Load(path);
			byte[] before = File.ReadAllBytes(path);
			List.Items[0].Selected = true;
			string dds = Path.Combine(dir, "in.dds");
			File.WriteAllBytes(dds, new byte[128 + 31]);
			Assert.StartsWith(": Error Importing File!", Dialogs.Run(Find<Button>("btnImport").PerformClick, dds).Single());
			Assert.Equal(before, File.ReadAllBytes(path));

			// The failed import leaves nothing behind that stops the next one. Of a longer DDS,
			// such as one with more mipmaps, the texture's size is taken.
			byte[] texture = Enumerable.Repeat((byte)7, 32).ToArray();
			File.WriteAllBytes(dds, new byte[128].Concat(texture).Concat(new byte[] { 9, 9, 9, 9, 9, 9, 9, 9 }).ToArray());
			Assert.Empty(Dialogs.Run(Find<Button>("btnImport").PerformClick, dds));
			Assert.Equal(before.Take(0x80).Concat(texture).Concat(before.Skip(0x80 + 32)), File.ReadAllBytes(path));
		}
	}
}
