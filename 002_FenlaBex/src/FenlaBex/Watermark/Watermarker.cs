using System;
using System.Drawing;
using System.Drawing.Imaging;


namespace FenlaBex.Watermark
{
	/// <summary>
	/// 水印处理器。
	/// </summary>
	public class Watermarker
	{
		private static Watermarker _watermarker=null;
		
		/// <summary>
		/// 通过一套水印实例
		/// </summary>
		/// <param name="watermarks"></param>
		/// <returns></returns>
		public static Watermarker Instance(Watermark[] watermarks)
		{
			Watermarker wm = _watermarker;
			if(wm==null)
			{
				wm = new Watermarker();
			}

			wm.Watermarks = watermarks;
			return wm;
		}
		
		//源图片
		private Image _sourceImage;
		//源图片对应的Bitmap对象。
		private Bitmap _bmImage;
		private Watermark[] _watermarks;

		/// <summary>
		/// 要处理的水印数组
		/// </summary>
		public Watermark[] Watermarks
		{
			set{_watermarks=value;}
			get{return _watermarks;}
		}

		private Graphics _graphics=null;
		
		private Watermarker()
		{}

		/// <summary>
		/// 绘制图片水印
		/// </summary>
		private void DrawImage()
		{
			ImageWatermark item;
			Bitmap temp;  //要绘制图片的副本，水印绘制到此副本上，以免影响后面的绘制
			// Each picture watermark is drawn onto a fresh copy of the previous result. The next
			// watermark then starts from that copy, so later watermarks stack over earlier ones.
			foreach(Watermark wm in _watermarks)
			{
				if(wm is ImageWatermark && !wm.IsNothing)
				{
					item = (ImageWatermark)wm;
					temp = new Bitmap(_sourceImage);//基于上个绘制水印后的image
					// The copy keeps the source DPI, where it has one. Without it, GDI+ could scale
					// the drawn watermark differently from the canvas.
					if(_sourceImage.HorizontalResolution > 0 && _sourceImage.VerticalResolution > 0)
						temp.SetResolution(_sourceImage.HorizontalResolution,_sourceImage.VerticalResolution);
					// This releases and replaces the shared graphics, so it must run after DrawText
					// has finished with the canvas.
					_graphics.Dispose();
					_graphics = Graphics.FromImage(temp);
					_graphics.CompositingMode = item.ImageProperty.CompositingMode;
					_graphics.SmoothingMode = item.ImageProperty.SmoothingMode;
					DrawImage(item);

					if(_sourceImage != _bmImage)
						_sourceImage.Dispose(); // 上一个副本已画进 temp
					_sourceImage= temp; // 基于上一次绘制水印后的image继续画下一个水印，绘制完成后的bitmap作为源继续开始绘制。
				}
			}
		}
		
		private void DrawImage(ImageWatermark watermark)
		{
			RectangleF[] imgRects = watermark.GetPositions(_bmImage.Size);
			
			RectangleF r;
			ImageAttributes attr;
			ColorMap clrMap;
			ColorMap[] remapTable;
			float fTransparency;
			float[][] ptsArray;
			ColorMatrix clrMatrix;
			
			for(int i=0;i<imgRects.Length;i++)
			{
				r= imgRects[i];
				
				// Opaque pure green (A 255, R 0, G 255, B 0) in the watermark picture is remapped
				// to fully transparent. That makes this colour act as a cut-out key.
				attr = new ImageAttributes();
				clrMap = new ColorMap();				
				clrMap.OldColor= Color.FromArgb(255,0,255,0);
				clrMap.NewColor= Color.FromArgb(0,0,0,0);
				remapTable = new ColorMap[]{clrMap};
				attr.SetRemapTable(remapTable,ColorAdjustType.Bitmap);
				
				// Transparency is treated as a percentage that scales alpha. For example, 50 gives
				// 0.5, so each pixel's alpha is halved. The value is truncated to an int before
				// scaling.
				fTransparency =  (float)((int)watermark.ImageProperty.Transparency*0.01);
				ptsArray = new float[5][];
				ptsArray[0] = new float[]{1,0,0,0,0};
				ptsArray[1] = new float[]{0,1,0,0,0};
				ptsArray[2] = new float[]{0,0,1,0,0};
				ptsArray[3] = new float[]{0,0,0,fTransparency,0};
				ptsArray[4] = new float[]{0,0,0,0,1};

				clrMatrix = new ColorMatrix(ptsArray);
				attr.SetColorMatrix(clrMatrix,ColorMatrixFlag.Default,ColorAdjustType.Bitmap);
							
				// Only the top-left r.Width by r.Height pixels of the watermark picture are taken.
				// They are drawn unscaled at the position's integer coordinates.
				using(Image image = watermark.WatermarkImage)
					_graphics.DrawImage(image,new Rectangle((int)r.X,(int)r.Y,(int)r.Width,(int)r.Height),0,0,r.Width,r.Height,GraphicsUnit.Pixel,attr);
				attr.Dispose();
			}
		}
		
		/// <summary>
		/// 绘制文字水印
		/// </summary>
		private void DrawText()
		{
			TextWatermark item;
			// Text watermarks all draw on the same canvas through the current graphics. No copy is
			// made per item.
			foreach(Watermark wm in _watermarks)
			{
				if(wm is TextWatermark && !wm.IsNothing)
				{
					item = (TextWatermark)wm;					
					DrawText(item);
				}
			}
		}

		private void DrawText(TextWatermark watermark)
		{
			RectangleF[] strRects = watermark.GetPositions(_bmImage.Size);
			RectangleF r;
			StringFormat strFormat;
			int iTransparency;
			SolidBrush solidBrush;
			SolidBrush shadowBrush;

			for(int i = 0; i < strRects.Length; i++)
			{
				r= strRects[i];
				strFormat = new StringFormat();
				// Center alignment centers the text horizontally on r.X, not in the rectangle.
				strFormat.Alignment= StringAlignment.Center;
				
				// Percentage to alpha byte. For example, 50 gives (int)(50*0.01*255) = 127. 100
				// gives 255, which is opaque.
				iTransparency= (int)((double)watermark.TextProperty.TextTransparency*0.01*255);				
				solidBrush = new SolidBrush(Color.FromArgb(iTransparency, watermark.TextProperty.TextColor));
				
				if(watermark.TextProperty.Shadowed)
				{
					iTransparency= (int)((double)watermark.TextProperty.ShadowTransparency*0.01*255);					
					shadowBrush = new SolidBrush(Color.FromArgb(iTransparency, watermark.TextProperty.ShadowColor));
					
					// The shadow is offset by ShadowOffset pixels on both axes. It is drawn before
					// the main text, behind it, with its own alpha.
					_graphics.DrawString(watermark.TextProperty.Text,watermark.TextProperty.TextFont,shadowBrush,r.X + watermark.TextProperty.ShadowOffset,r.Y + watermark.TextProperty.ShadowOffset,strFormat);
					shadowBrush.Dispose();
				}
				_graphics.DrawString(watermark.TextProperty.Text,watermark.TextProperty.TextFont,solidBrush,r.X,r.Y,strFormat);
				solidBrush.Dispose();
				strFormat.Dispose();
			}
		}


		/// <summary>
		/// 通过一个文件路径给图片添加水印
		/// </summary>
		/// <param name="file"></param>
		/// <returns></returns>
		public Image MarkIt(String file)
		{
			using(Image image=Image.FromFile(file))
			{
				return MarkIt(image);
			}
		}
		
		/// <summary>
		/// 将水印写入图片并返回
		/// </summary>
		/// <returns></returns>
		public Image MarkIt(Image sourceImage)
		{
			// The source image is used only to size and seed the 32bpp ARGB canvas. Once the canvas
			// is drawn, every drawing step works on copies, never on the caller's image.
			_sourceImage = sourceImage;
			int w=_sourceImage.Width;
			int h=_sourceImage.Height;
			
			_bmImage = new Bitmap(w,h,PixelFormat.Format32bppArgb);
			// A source with no resolution (a JPEG that libgdiplus wrote reads as 0 dpi) leaves the
			// canvas its own.
			if(_sourceImage.HorizontalResolution > 0 && _sourceImage.VerticalResolution > 0)
				_bmImage.SetResolution(_sourceImage.HorizontalResolution,_sourceImage.VerticalResolution);
			_graphics = Graphics.FromImage(_bmImage);

			// Drawing at the source's own pixel size keeps a one-to-one copy. Positions from
			// GetPositions are computed against this canvas size.
			_graphics.DrawImage(_sourceImage,new Rectangle(0,0,w,h),0,0,w,h,GraphicsUnit.Pixel);
			_sourceImage=_bmImage; //加完文字后的Image

			// Text goes first, onto the canvas through the current graphics. DrawImage then copies
			// that result, so picture watermarks always end up on top of text ones.
			DrawText();
			DrawImage();
			_graphics.Dispose();
			if(_sourceImage != _bmImage)
				_bmImage.Dispose();
						
			return _sourceImage;
		}
	}//end class
}
