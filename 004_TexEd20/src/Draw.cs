using System;
using System.IO;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;

namespace TexEd_2._0
{
	/// <summary>
	/// Turns the preview texture that BuildPreview() writes into pictures: the DDS becomes an
	/// uncompressed 32-bit TGA, and the TGA becomes a colour bitmap and an alpha bitmap.
	/// Both return 0 on success and 1 on failure, and never throw.
	/// </summary>
	public class Draw
	{
		public long ConvertDDStoTGA(string dds, string tga)
		{
			try
			{
				byte[] data = File.ReadAllBytes(dds);

				// The decoder refuses the FourCC DXT2, whose blocks have the DXT3 layout.
				if (data.Length > 87 && data[84] == 0x44 && data[85] == 0x58 && data[86] == 0x54 && data[87] == 0x32)
					data[87] = 0x33;

				using (Pfim.IImage image = Pfim.Pfim.FromStream(new MemoryStream(data)))
				using (BinaryWriter bwTGA = new BinaryWriter(new FileStream(tga, FileMode.Create)))
				{
					int pixelBytes = image.BitsPerPixel / 8;

					// Uncompressed true colour, 32 bits a pixel, 8 of them alpha, rows from the top.
					bwTGA.Write(new byte[] { 0, 0, 2, 0, 0, 0, 0, 0, 0, 0, 0, 0 });
					bwTGA.Write((short)image.Width);
					bwTGA.Write((short)image.Height);
					bwTGA.Write((byte)32);
					bwTGA.Write((byte)0x28);

					// The decoder gives blue, green, red (and alpha) in that order; a texture
					// without alpha is opaque.
					for (int y = 0; y < image.Height; y++)
					{
						for (int x = 0; x < image.Width; x++)
						{
							int at = y * image.Stride + x * pixelBytes;
							bwTGA.Write(image.Data, at, 3);
							bwTGA.Write(pixelBytes == 4 ? image.Data[at + 3] : (byte)0xff);
						}
					}
				}
				return 0;
			}
			catch
			{
				return 1;
			}
		}

		public long ConvertTGAtoBMPS(string tga, string mainBmp, string alphaBmp)
		{
			try
			{
				using (Pfim.IImage image = Pfim.Pfim.FromFile(tga))
				{
					// The colour is written first, so that when both names are the same the
					// file ends up holding the alpha.
					string[] names = { mainBmp, alphaBmp };
					for (int pass = 0; pass < 2; pass++)
					{
						using (Bitmap bmp = new Bitmap(image.Width, image.Height, PixelFormat.Format24bppRgb))
						{
							BitmapData bits = bmp.LockBits(new Rectangle(0, 0, image.Width, image.Height), ImageLockMode.WriteOnly, PixelFormat.Format24bppRgb);
							byte[] row = new byte[image.Width * 3];
							for (int y = 0; y < image.Height; y++)
							{
								for (int x = 0; x < image.Width; x++)
								{
									int at = y * image.Stride + x * 4;
									for (int c = 0; c < 3; c++)
										row[x * 3 + c] = pass == 0 ? image.Data[at + c] : image.Data[at + 3];
								}
								Marshal.Copy(row, 0, new IntPtr(bits.Scan0.ToInt64() + y * bits.Stride), row.Length);
							}
							bmp.UnlockBits(bits);
							bmp.Save(names[pass], ImageFormat.Bmp);
						}
					}
				}
				return 0;
			}
			catch
			{
				return 1;
			}
		}
	}
}
