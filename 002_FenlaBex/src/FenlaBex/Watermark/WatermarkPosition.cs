/*
 * Computes where a watermark image or text string goes on an image and holds the settings used to
 * draw it. A Watermark subclass measures its own pixel size, and its WatermarkPosition turns an
 * image size plus that size into a rectangle; the static factories on WatermarkPosition and the
 * SetPosition overloads choose which kind of position is used. Aligned positions pin one copy to
 * one of the nine ContentAlignment anchors, a custom position uses a fixed point, and the
 * repeating position walks a cursor across the image row by row. Positions keep state between
 * calls: defaults are computed and stored on first use, and the repeating position needs
 * GetPosition and MoveNext to alternate.
 */
namespace FenlaBex.Watermark
{
    using System;
    using System.Drawing;
    using System.Drawing.Drawing2D;

    /// <summary>
    /// Base for the placement kinds; each one turns an image size and a watermark size into the
    /// rectangle to draw in. CustomedPosition keeps its point in _x and _y.
    /// </summary>
    public abstract class WatermarkPosition
    {
        protected float _x;
        protected float _y;

        /// <summary>
        /// The offsets stay at the -1 sentinel, so AlignedPosition later applies its 5% default
        /// margin.
        /// </summary>
        public static WatermarkPosition FromAlignment(ContentAlignment alignment)
        {
            return new SingleAlignedPosition(alignment);
        }

        /// <summary>
        /// The single offset is used as both the horizontal and the vertical margin.
        /// </summary>
        public static WatermarkPosition FromAlignment(ContentAlignment alignment, int offset)
        {
            return new SingleAlignedPosition(alignment, offset);
        }

        public static WatermarkPosition FromPoint(PointF point)
        {
            return new CustomedPosition(point);
        }

        /// <summary>
        /// Tiles the watermark; the offset is both the gap between copies and the margin from the
        /// top and left edges, as traced in RepeatAlignedPosition.
        /// </summary>
        public static WatermarkPosition TiedWatermark(int offset)
        {
            return new RepeatAlignedPosition(offset);
        }

        /// <summary>
        /// Implementations may store values on the first call, so one instance can give different
        /// results than a fresh one would for a later image.
        /// </summary>
        public abstract RectangleF GetPosition(Size imageSize, Size watermarkSize);
    }

    /// <summary>
    /// Adds the margin offsets shared by the anchored and tiled kinds; -1 in both fields means no
    /// offset was given.
    /// </summary>
    public abstract class AlignedPosition : WatermarkPosition
    {
        protected float _offsetX;
        protected float _offsetY;

        public AlignedPosition()
        {
            _offsetX = -1F;
            _offsetY = -1F;
        }

        /// <summary>
        /// Fills in a default margin on the first call only, then defers to the subclass. The
        /// default is stored in the fields, so later calls reuse the margin of the first image even
        /// when imageSize changes, and an explicit offset of -1 counts as unset.
        /// </summary>
        public override RectangleF GetPosition(Size imageSize, Size watermarkSize)
        {
            if (_offsetX == -1F && _offsetY == -1F)
            {
                // For an 800x600 image this gives margins of 40 horizontally and 30 vertically.
                float imageWidth = imageSize.Width;
                float imageHeight = imageSize.Height;
                //default offset is 5% from the borders
                _offsetX = imageWidth * 0.05F;
                _offsetY = imageHeight * 0.05F;
            }

            return GetRectangle(imageSize, watermarkSize);
        }

        protected abstract RectangleF GetRectangle(Size imageSize, Size watermarkSize);
    }

    /// <summary>
    /// Places the watermark's top-left corner at a fixed point, with no margin and no clipping to
    /// the image.
    /// </summary>
    public class CustomedPosition : WatermarkPosition
    {
        /// <summary>
        /// The -1,-1 sentinel makes GetPosition center the mark on first use.
        /// </summary>
        public CustomedPosition()
        {
            _x = -1F;
            _y = -1F;
        }

        public CustomedPosition(PointF point)
        {
            _x = point.X;
            _y = point.Y;
        }

        public override RectangleF GetPosition(Size imageSize, Size watermarkSize)
        {
            float watermarkWidth = watermarkSize.Width;
            float watermarkHeight = watermarkSize.Height;
            // A point passed in as exactly (-1, -1) is handled the same as no point.
            if (_x == -1F && _y == -1F)
            {
                //default to the center of image
                float imageWidth = imageSize.Width;
                float imageHeight = imageSize.Height;
                // Example: an 800x600 image and a 200x100 mark give (300, 250); a mark wider than
                // the image gets a negative x. The result is written back to _x and _y, so later
                // calls keep that point even for other sizes.
                _x = (imageWidth - watermarkWidth) / 2;
                _y = (imageHeight - watermarkHeight) / 2;
            }

            return new RectangleF(_x, _y, watermarkWidth, watermarkHeight);
        }
    }

    /// <summary>
    /// Pairs a position with a size that the subclass measures; a position must be set, as the
    /// non-default constructors do, before GetPosition or GetPositions is called.
    /// </summary>
    public abstract class Watermark
    {
        protected WatermarkPosition _position;
        /// <summary>
        /// Cleared by SetImageProperty and SetTextProperty; in these classes only the IsNothing
        /// setter can make it true.
        /// </summary>
        protected bool _isNothing;

        /// <summary>
        /// Gets or sets the position.
        /// </summary>
        /// <value>The position.</value>
        public WatermarkPosition Position
        {
            get { return _position; }
            set { _position = value; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is nothing.
        /// </summary>
        /// <value>
        ///     <c>true</c> if this instance is nothing; otherwise, <c>false</c>.
        /// </value>
        public bool IsNothing
        {
            get { return _isNothing; }
            set { _isNothing = value; }
        }

        /// <summary>
        /// The subclasses here recompute it on every read, by opening the image file or by
        /// measuring the text.
        /// </summary>
        protected abstract Size WatermarkSize
        {
            get;
        }

        /// <summary>
        /// Each SetPosition overload replaces the position with a new instance, dropping any state
        /// the old one held, such as a stored default margin or a tiling cursor.
        /// </summary>
        public void SetPosition(int offset)
        {
            _position = WatermarkPosition.TiedWatermark(offset);
        }

        public void SetPosition(ContentAlignment alignment)
        {
            _position = WatermarkPosition.FromAlignment(alignment);
        }

        public void SetPosition(ContentAlignment alignment, int offset)
        {
            _position = WatermarkPosition.FromAlignment(alignment, offset);
        }

        public void SetPosition(PointF point)
        {
            _position = WatermarkPosition.FromPoint(point);
        }

        /// <summary>
        /// Gets the position.
        /// </summary>
        /// <param name="imageSize">Size of the image.</param>
        public RectangleF GetPosition(Size imageSize)
        {
            // Throws NullReferenceException when no position was set, as after a parameterless
            // constructor.
            return Position.GetPosition(imageSize, WatermarkSize);
        }

        public RectangleF[] GetPositions(Size imageSize)
        {
            // Positions implementing IMultiPosition build their own array; every other kind yields
            // a one-element array holding the GetPosition result.
            if (Position is IMultiPosition)
                return ((IMultiPosition)Position).GetPositions(imageSize, WatermarkSize);

            RectangleF[] positions = new RectangleF[1];
            positions[0] = GetPosition(imageSize);
            return positions;
        }
    }

    /// <summary>
    /// Watermark drawn from an image file; the file is reopened whenever the image or its size is
    /// needed, and the drawing settings live in ImageProperties.
    /// </summary>
    public class ImageWatermark : Watermark
    {
        /// <summary>
        /// Null until SetImageProperty runs or ImageProperty is assigned; WatermarkSize and
        /// WatermarkImage dereference it.
        /// </summary>
        private ImageProperties _imageProperty;

        /// <summary>
        /// Gets or sets the image property.
        /// </summary>
        /// <value>The image property.</value>
        public ImageProperties ImageProperty
        {
            get { return _imageProperty; }
            set { _imageProperty = value; }
        }

        /// <summary>
        /// Gets the watermark image.
        /// </summary>
        /// <value>The watermark image.</value>
        public Image WatermarkImage
        {
            // Opens the file on every read, so a missing or unreadable path fails here rather than
            // when the path is set. The caller owns the image and disposes it.
            get { return Image.FromFile(_imageProperty.ImagePath); }
        }

        protected override Size WatermarkSize
        {
            // Disposes the loaded image right after reading its pixel size, so measuring does not
            // keep the file open.
            get { using (Image image = WatermarkImage) return image.Size; }
        }

        /// <summary>
        /// Leaves both the image settings and the position unset; both must be assigned before use.
        /// </summary>
        public ImageWatermark()
        {
        }

        /// <summary>
        /// Constructors that take no alignment and no offset anchor the mark at the bottom-right
        /// corner with the 5% margin.
        /// </summary>
        public ImageWatermark(string imagePath)
        {
            SetImageProperty(imagePath);
            
            SetPosition(ContentAlignment.BottomRight);
        }

        /// <summary>
        /// An int offset given without an alignment selects tiling, not a margin for a single copy.
        /// </summary>
        public ImageWatermark(string imagePath, int imageOffset)
        {
            SetImageProperty(imagePath);
            
            SetPosition(imageOffset);
        }

        public ImageWatermark(string imagePath, ContentAlignment imagePosition)
        {
            SetImageProperty(imagePath);
            
            SetPosition(imagePosition);
        }

        public ImageWatermark(string imagePath, ContentAlignment imagePosition, int imageOffset)
        {
            SetImageProperty(imagePath);
            
            SetPosition(imagePosition, imageOffset);
        }

        public ImageWatermark(string imagePath, decimal transparency)
        {
            SetImageProperty(imagePath, transparency);
            
            SetPosition(ContentAlignment.BottomRight);
        }

        public ImageWatermark(string imagePath, decimal transparency, int imageOffset)
        {
            SetImageProperty(imagePath, transparency);
            
            SetPosition(imageOffset);
        }

        public ImageWatermark(string imagePath, decimal transparency, ContentAlignment imagePosition)
        {
            SetImageProperty(imagePath, transparency);
            
            SetPosition(imagePosition);
        }

        public ImageWatermark(string imagePath, decimal transparency, ContentAlignment imagePosition, int imageOffset)
        {
            SetImageProperty(imagePath, transparency);
            
            SetPosition(imagePosition, imageOffset);
        }

        /// <summary>
        /// A true sourceOver blends the mark over the image; false selects SourceCopy, which
        /// replaces the pixels underneath.
        /// </summary>
        public ImageWatermark(string imagePath, decimal transparency, bool sourceOver, SmoothingMode smoothingMode)
        {
            SetImageProperty(imagePath, transparency, sourceOver, smoothingMode);            
            SetPosition(ContentAlignment.BottomRight);
        }

        public ImageWatermark(string imagePath, decimal transparency, bool sourceOver, SmoothingMode smoothingMode, int imageOffset)
        {
            SetImageProperty(imagePath, transparency, sourceOver, smoothingMode);
            SetPosition(imageOffset);
        }

        public ImageWatermark(string imagePath, decimal transparency, bool sourceOver, SmoothingMode smoothingMode, ContentAlignment imagePosition)
        {
            SetImageProperty(imagePath, transparency, sourceOver, smoothingMode);
            SetPosition(imagePosition);
        }

        public ImageWatermark(string imagePath, decimal transparency, bool sourceOver, SmoothingMode smoothingMode, ContentAlignment imagePosition, int imageOffset)
        {
            SetImageProperty(imagePath, transparency, sourceOver, smoothingMode);
            SetPosition(imagePosition, imageOffset);
        }

        /// <summary>
        /// Sets the watermark by keeping other properties staying same.
        /// </summary>
        /// <param name="imagePath">Path of the image.</param>
        public void SetImageProperty(string imagePath)
        {
            // Reuses an existing ImageProperties, so transparency, compositing and smoothing set
            // earlier survive a change of path.
            IsNothing = false;

            if (_imageProperty == null)
            {
                _imageProperty = new ImageProperties(imagePath);
            }
            else
            {
                _imageProperty.ImagePath = imagePath;
            }
        }

        /// <summary>
        /// Sets the watermark by keeping other properties staying same.
        /// </summary>
        /// <param name="imagePath">Path of the image.</param>
        /// <param name="transparency">The transparency.</param>
        public void SetImageProperty(string imagePath, decimal transparency)
        {
            SetImageProperty(imagePath);

            _imageProperty.Transparency = transparency;
        }

        /// <summary>
        /// Sets the watermark by keeping other properties staying same.
        /// </summary>
        /// <param name="imagePath">Path of the image.</param>
        /// <param name="transparency">The transparency.</param>
        /// <param name="sourceOver">if set to <c>true</c>[source over].</param>
        /// <param name="smoothingMode">The smoothing mode.</param>
        public void SetImageProperty(string imagePath, decimal transparency, bool sourceOver, SmoothingMode smoothingMode)
        {
            SetImageProperty(imagePath, transparency);

            if (sourceOver)
                _imageProperty.CompositingMode = CompositingMode.SourceOver;
            else
                _imageProperty.CompositingMode = CompositingMode.SourceCopy;
            _imageProperty.SmoothingMode = smoothingMode;

        }

        /// <summary>
        /// Settings holder with public, unchecked fields; Transparency accepts any decimal.
        /// </summary>
        public class ImageProperties
        {
            public string ImagePath;
            public CompositingMode CompositingMode;

            public SmoothingMode SmoothingMode;
            public decimal Transparency;

            public ImageProperties(string imagePath)
            {
                // Defaults are SourceOver blending, default smoothing and a transparency of 60.
                this.CompositingMode = CompositingMode.SourceOver;
                this.SmoothingMode = SmoothingMode.Default;
                this.Transparency = 60;

                this.ImagePath = imagePath;
            }

            public ImageProperties(string imagePath, decimal transparency)
                : this(imagePath)
            {
                this.Transparency = transparency;
            }

            /// <summary>
            /// The constructors chain, so each one sets only its extra argument over the defaults.
            /// </summary>
            public ImageProperties(string imagePath, decimal transparency, bool sourceOver)
                : this(imagePath, transparency)
            {
                if (sourceOver)
                    CompositingMode = CompositingMode.SourceOver;
                else
                    CompositingMode = CompositingMode.SourceCopy;
            }

            public ImageProperties(string imagePath, decimal transparency, bool sourceOver, SmoothingMode smoothingMode)
                : this(imagePath, transparency, sourceOver)
            {
                SmoothingMode = smoothingMode;
            }
        }
    }

    /// <summary>
    /// Watermark drawn from a text string; its size comes from measuring the text in its font, and
    /// the style lives in TextProperties.
    /// </summary>
    public class TextWatermark : Watermark
    {
        private TextProperties _textProperty;

        /// <summary>
        /// Gets or sets the text property.
        /// </summary>
        /// <value>The text property.</value>
        public TextProperties TextProperty
        {
            get { return _textProperty; }
            set { _textProperty = value; }
        }

        protected override Size WatermarkSize
        {
            get
            {
                // A 10x10 bitmap is created only to obtain a Graphics for measuring; MeasureString
                // is given no layout area, so the bitmap size does not bound the result.
                Graphics graphics = Graphics.FromImage(new Bitmap(10, 10));
                SizeF size = graphics.MeasureString(_textProperty.Text, _textProperty.TextFont);

                // Rounded up so the box never cuts off a fractional pixel: a measured 52.3 by 13.1
                // becomes 53 by 14.
                int width = (int)Math.Ceiling(size.Width);
                int height = (int)Math.Ceiling(size.Height);

                return new Size(width, height);                
            }
        }

        public TextWatermark()
        {
        }

        /// <summary>
        /// Text constructors without an alignment or offset place the text at top-center with the
        /// 5% margin.
        /// </summary>
        public TextWatermark(string text)
        {
            SetTextProperty(text);
            
            SetPosition(ContentAlignment.TopCenter);
        }

        public TextWatermark(string text, int offset)
        {
            SetTextProperty(text);
            
            SetPosition(offset);
        }

        public TextWatermark(string text, ContentAlignment textPosition)
        {
            SetTextProperty(text);
            
            SetPosition(textPosition);
        }

        public TextWatermark(string text, ContentAlignment textPosition, int offset)
        {
            SetTextProperty(text);
            
            SetPosition(textPosition, offset);
        }

        public TextWatermark(string text, Font font, Color color)
        {
            SetTextProperty(text, font, color);
            
            SetPosition(ContentAlignment.TopCenter);
        }

        public TextWatermark(string text, Font font, Color color, int offset)
        {
            SetTextProperty(text, font, color);
            
            SetPosition(offset);
        }

        public TextWatermark(string text, Font font, Color color, ContentAlignment textPosition)
        {
            SetTextProperty(text, font, color);
            
            SetPosition(textPosition);
        }

        public TextWatermark(string text, Font font, Color color, ContentAlignment textPosition, int offset)
        {
            SetTextProperty(text, font, color);
            
            SetPosition(textPosition, offset);
        }

        public TextWatermark(string text, Font font, Color color, decimal transparency)
        {
            SetTextProperty(text, font, color, transparency);
            
            SetPosition(ContentAlignment.TopCenter);
        }

        public TextWatermark(string text, Font font, Color color, decimal transparency, int offset)
        {
            SetTextProperty(text, font, color, transparency);
            
            SetPosition(offset);
        }

        public TextWatermark(string text, Font font, Color color, decimal transparency, ContentAlignment textPosition)
        {
            SetTextProperty(text, font, color, transparency);
            
            SetPosition(textPosition);
        }

        public TextWatermark(string text, Font font, Color color, decimal transparency, ContentAlignment textPosition, int offset)
        {
            SetTextProperty(text, font, color, transparency);
            
            SetPosition(textPosition, offset);
        }

        public TextWatermark(string text, Font font, Color color, decimal transparency, bool shadowed)
        {
            SetTextProperty(text, font, color, transparency, shadowed);
            
            SetPosition(ContentAlignment.TopCenter);
        }

        public TextWatermark(string text, Font font, Color color, decimal transparency, bool shadowed, int offset)
        {
            SetTextProperty(text, font, color, transparency, shadowed);
            
            SetPosition(offset);
        }

        public TextWatermark(string text, Font font, Color color, decimal transparency, bool shadowed, ContentAlignment textPosition)
        {
            SetTextProperty(text, font, color, transparency, shadowed);
            
            SetPosition(textPosition);
        }

        public TextWatermark(string text, Font font, Color color, decimal transparency, bool shadowed, ContentAlignment textPosition, int offset)
        {
            SetTextProperty(text, font, color, transparency, shadowed);
            
            SetPosition(textPosition, offset);
        }

        /// <summary>
        /// Passing a shadow colour and transparency turns the shadow on without a separate flag.
        /// </summary>
        public TextWatermark(string text, Font font, Color color, decimal transparency, Color shadowColor, decimal shadowTransparency)
        {
            SetTextProperty(text, font, color, transparency, shadowColor, shadowTransparency);
            
            SetPosition(ContentAlignment.TopCenter);
        }

        public TextWatermark(string text, Font font, Color color, decimal transparency, Color shadowColor, decimal shadowTransparency, int offset)
        {
            SetTextProperty(text, font, color, transparency, shadowColor, shadowTransparency);
            
            SetPosition(offset);
        }

        public TextWatermark(string text, Font font, Color color, decimal transparency, Color shadowColor, decimal shadowTransparency, ContentAlignment textPosition)
        {
            SetTextProperty(text, font, color, transparency, shadowColor, shadowTransparency);
            
            SetPosition(textPosition);
        }

        public TextWatermark(string text, Font font, Color color, decimal transparency, Color shadowColor, decimal shadowTransparency, ContentAlignment textPosition, int offset)
        {
            SetTextProperty(text, font, color, transparency, shadowColor, shadowTransparency);
            SetPosition(textPosition, offset);
        }

        public TextWatermark(string text, Font font, Color color, decimal transparency, Color shadowColor, decimal shadowTransparency, float shadowOffset)
        {
            SetTextProperty(text, font, color, transparency, shadowColor, shadowTransparency, shadowOffset);
            SetPosition(ContentAlignment.TopCenter);
        }

        public TextWatermark(string text, Font font, Color color, decimal transparency, Color shadowColor, decimal shadowTransparency, float shadowOffset, int offset)
        {
            SetTextProperty(text, font, color, transparency, shadowColor, shadowTransparency, shadowOffset);
            SetPosition(offset);
        }

        public TextWatermark(string text, Font font, Color color, decimal transparency, Color shadowColor, decimal shadowTransparency, float shadowOffset, ContentAlignment textPosition)
        {
            SetTextProperty(text, font, color, transparency, shadowColor, shadowTransparency, shadowOffset);
            SetPosition(textPosition);
        }

        public TextWatermark(string text, Font font, Color color, decimal transparency, Color shadowColor, decimal shadowTransparency, float shadowOffset, ContentAlignment textPosition, int offset)
        {
            SetTextProperty(text, font, color, transparency, shadowColor, shadowTransparency, shadowOffset);
            SetPosition(textPosition, offset);
        }

        /// <summary>
        /// Sets the watermark by keeping other properties staying same.
        /// </summary>
        /// <param name="text">The text.</param>
        public void SetTextProperty(string text)
        {
            IsNothing = false;

            // Only a first call creates TextProperties with defaults; later calls change just the
            // text and keep the font, colours and shadow settings.
            if (_textProperty == null)
            {
                _textProperty = new TextProperties(text);
            }
            else
            {
                _textProperty.Text = text;
            }
        }

        /// <summary>
        /// Sets the watermark by keeping other properties staying same.
        /// </summary>
        /// <param name="text">The text.</param>
        /// <param name="font">The font.</param>
        /// <param name="color">The color.</param>
        public void SetTextProperty(string text, Font font, Color color)
        {
            SetTextProperty(text);
            // Unlike the TextProperties constructor, this assigns the font even when it is null.
            _textProperty.TextFont = font;
            _textProperty.TextColor = color;
        }

        /// <param name="text">The text.</param>
        /// <param name="font">The font.</param>
        /// <param name="color">The color.</param>
        /// <param name="transparency">The transparency.</param>
        public void SetTextProperty(string text, Font font, Color color, decimal transparency)
        {
            SetTextProperty(text, font, color);
            _textProperty.TextTransparency = transparency;
        }

        /// <summary>
        /// Sets the watermark by keeping other properties staying same.
        /// </summary>
        /// <param name="text">The text.</param>
        /// <param name="font">The font.</param>
        /// <param name="color">The color.</param>
        /// <param name="transparency">The transparency.</param>
        /// <param name="shadowed">if set to <c>true</c> [shadowed].</param>
        public void SetTextProperty(string text, Font font, Color color, decimal transparency, bool shadowed)
        {
            SetTextProperty(text, font, color, transparency);
            _textProperty.Shadowed = shadowed;
        }

        /// <summary>
        /// Sets the watermark by keeping other properties staying same.
        /// </summary>
        /// <param name="text">The text.</param>
        /// <param name="font">The font.</param>
        /// <param name="color">The color.</param>
        /// <param name="transparency">The transparency.</param>
        /// <param name="shadowColor">The shadow color.</param>
        /// <param name="shadowTransparency">The shadow transparency.</param>
        public void SetTextProperty(string text, Font font, Color color, decimal transparency, Color shadowColor, decimal shadowTransparency)
        {
            // Forces Shadowed to true before setting the shadow colour and transparency.
            SetTextProperty(text, font, color, transparency, true);
            _textProperty.ShadowColor = shadowColor;
            _textProperty.ShadowTransparency = shadowTransparency;
        }

        /// <summary>
        /// Sets the watermark by keeping other properties staying same.
        /// </summary>
        /// <param name="text">The text.</param>
        /// <param name="font">The font.</param>
        /// <param name="color">The color.</param>
        /// <param name="transparency">The transparency.</param>
        /// <param name="shadowColor">The shadow color.</param>
        /// <param name="shadowTransparency">The shadow transparency.</param>
        /// <param name="shadowOffset">The shadow offset.</param>
        public void SetTextProperty(string text, Font font, Color color, decimal transparency, Color shadowColor, decimal shadowTransparency, float shadowOffset)
        {
            SetTextProperty(text, font, color, transparency, shadowColor, shadowTransparency);
            _textProperty.ShadowOffset = shadowOffset;
        }

        /// <summary>
        /// Style holder with public fields; the constructors chain so each adds one setting over
        /// the defaults.
        /// </summary>
        public class TextProperties
        {
            public string Text;
            public Font TextFont;

            public Color TextColor;
            public decimal TextTransparency;

            public bool Shadowed;
            public Color ShadowColor;
            public decimal ShadowTransparency;
            public float ShadowOffset;

            public TextProperties(string text)
            {
                // Defaults are a fixed font family at size 9, text transparency 60, no shadow, and
                // a black shadow at transparency 20 offset by 1. TextColor stays at
                // default(Color), which is Color.Empty, until a colour is passed.
                this.Text = text;
                this.TextFont = new Font("宋体", 9);
                this.TextTransparency = 60;
                this.Shadowed = false;
                this.ShadowColor = Color.Black;
                this.ShadowTransparency = 20;
                this.ShadowOffset = 1;
            }

            public TextProperties(string text, Font font, Color color) : this(text)
            {
                // in case font is nothing
                if (font != null)
                    TextFont = font;
                TextColor = color;
            }

            public TextProperties(string text, Font font, Color color, decimal textTransparency) : this(text, font, color)
            {
                TextTransparency = textTransparency;
            }

            public TextProperties(string text, Font font, Color color, decimal textTransparency, bool shadowed) : this(text, font, color, textTransparency)
            {
                Shadowed = shadowed;
            }

            /// <summary>
            /// As with SetTextProperty, giving shadow settings forces Shadowed on.
            /// </summary>
            public TextProperties(string text, Font font, Color textColor, decimal textTransparency, Color shadowColor, decimal shadowTransparency) : this(text, font, textColor, textTransparency, true)
            {
                ShadowColor = shadowColor;
                ShadowTransparency = shadowTransparency;
            }

            public TextProperties(string text, Font font, Color textColor, decimal textTransparency, Color shadowColor, decimal shadowTransparency, float shadowOffset) : this(text, font, textColor, textTransparency, shadowColor, shadowTransparency)
            {
                ShadowOffset = shadowOffset;
            }
        }

    }

    public partial class RepeatAlignedPosition : AlignedPosition, IMultiPosition
    {
        /// <summary>
        /// The cursor sits one offset behind the next tile's top-left corner; GetRectangle adds the
        /// offsets before building the rectangle.
        /// </summary>
        private float _currentX = 0;
        private float _currentY = 0;
        /// <summary>
        /// True while a rectangle may be handed out; GetRectangle clears it and MoveNext sets it,
        /// which forces the order GetPosition, MoveNext, GetPosition.
        /// </summary>
        private bool _moveFlag = true;

        /// <summary>
        /// The offsets stay -1, so the first GetPosition sets them to 5% of that image's size.
        /// </summary>
        public RepeatAlignedPosition()
        {
        }

        /// <summary>
        /// The same value is the gap between tiles and the margin from the top and left edges.
        /// </summary>
        public RepeatAlignedPosition(int offset)
        {
            _offsetX = offset;
            _offsetY = offset;
        }

        protected override RectangleF GetRectangle(Size imageSize, Size watermarkSize)
        {
            // Throws InvalidOperationException when GetPosition is called twice without a
            // successful MoveNext in between.
            if (!_moveFlag)
                throw new InvalidOperationException("请确认所有位置是否都已输出，否则必须调用MoveNext才能取得位置对象");

            // With offset 10, the first call moves the cursor from (0, 0) to (10, 10), so the
            // first tile sits at (10, 10).
            _currentX += _offsetX;
            _currentY += _offsetY;

            _moveFlag = false;
            return new RectangleF(_currentX, _currentY, watermarkSize.Width, watermarkSize.Height);
        }

        /// <summary>
        /// Advances to the next tile and reports whether one remains. It reads the offsets as they
        /// stand, so the 5% default is in place only after the first GetPosition. Tiles run left to
        /// right, then wrap to a new row; on false the cursor and flag are left unchanged.
        /// </summary>
        public bool MoveNext(Size imageSize, Size watermarkSize)
        {
            float imageWidth = imageSize.Width;
            float imageHeight = imageSize.Height;
            float watermarkWidth = watermarkSize.Width;
            float watermarkHeight = watermarkSize.Height;

            float lastX = 0;
            float lastY = _currentY;

            // Only the next tile's left edge is tested, so the last tile in a row can reach past
            // the right border: with a 100-wide image, offset 10 and a 30-wide mark, tiles start
            // at x 10, 50 and 90.
            lastX = _currentX + _offsetX + watermarkWidth;
            if (lastX >= imageWidth)
            {
                // A wrap restarts at the left margin and moves down by the offset plus the mark
                // height: from y 10, offset 10 and a 20-high mark give y 40.
                lastX = _offsetX;
                lastY = _currentY + _offsetY + watermarkHeight;
            }

            // Only the next row's top is tested; with a 50-high image the row at y 40 is still
            // produced, and the following row at y 70 ends the walk.
            if (lastY >= imageHeight)
                return false;

            // GetRectangle adds the offsets again, so the cursor stays one offset short.
            _currentX = lastX - _offsetX;
            _currentY = lastY - _offsetY;

            _moveFlag = true;

            return true;
        }
    }

    /// <summary>
    /// Anchors one copy of the mark at one of the nine ContentAlignment points, measuring the
    /// margin inward from the anchored edges; a centered axis ignores the offset.
    /// </summary>
    public class SingleAlignedPosition : AlignedPosition
    {
        private ContentAlignment _alignment;

        /// <summary>
        /// Defaults to top-left with the 5% margin.
        /// </summary>
        public SingleAlignedPosition()
        {
            _alignment = ContentAlignment.TopLeft;
        }

        public SingleAlignedPosition(ContentAlignment alignment)
        {
            _alignment = alignment;
        }

        public SingleAlignedPosition(ContentAlignment alignment, int offset)
        {
            _alignment = alignment;
            _offsetX = offset;
            _offsetY = offset;
        }

        protected override RectangleF GetRectangle(Size imageSize, Size watermarkSize)
        {
            float x, y;
            float imageWidth = imageSize.Width;
            float imageHeight = imageSize.Height;
            float watermarkWidth = watermarkSize.Width;
            float watermarkHeight = watermarkSize.Height;

            // BottomRight has no case of its own; it falls to default along with any value outside
            // the listed cases.
            switch (_alignment)
            {
                case ContentAlignment.TopLeft:
                    x = _offsetX;
                    y = _offsetY;
                    break;
                case ContentAlignment.TopCenter:
                    x = (imageWidth - watermarkWidth) / 2;
                    y = _offsetY;
                    break;
                case ContentAlignment.TopRight:
                    // Right-aligned: an 800-wide image, 200-wide mark and offset 10 give x 590.
                    x = imageWidth - watermarkWidth - _offsetX;
                    y = _offsetY;
                    break;
                case ContentAlignment.MiddleLeft:
                    x = _offsetX;
                    y = (imageHeight - watermarkHeight) / 2;
                    break;
                case ContentAlignment.MiddleCenter:
                    x = (imageWidth - watermarkWidth) / 2;
                    y = (imageHeight - watermarkHeight) / 2;
                    break;
                case ContentAlignment.MiddleRight:
                    x = imageWidth - watermarkWidth - _offsetX;
                    y = (imageHeight - watermarkHeight) / 2;
                    break;
                case ContentAlignment.BottomLeft:
                    x = _offsetX;
                    y = imageHeight - watermarkHeight - _offsetY;
                    break;
                case ContentAlignment.BottomCenter:
                    x = (imageSize.Width - watermarkWidth) / 2;
                    y = imageHeight - watermarkHeight - _offsetY;
                    break;
                // Example: BottomRight with an 800x600 image, a 200x100 mark and offset 10 gives
                // (590, 490).
                default:
                    x = imageWidth - watermarkWidth - _offsetX;
                    y = imageHeight - watermarkHeight - _offsetY;
                    break;
            }

            return new RectangleF(x, y, watermarkWidth, watermarkHeight);
        }
    }
}
