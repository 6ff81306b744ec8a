namespace FenlaBex.Watermark
{
    using System.Collections;
    using System.Drawing;

    /// <summary>
    /// A position that places one watermark at several places of the image.
    /// </summary>
    public interface IMultiPosition
    {
        RectangleF[] GetPositions(Size imageSize, Size watermarkSize);
    }

    /// <summary>
    /// How WatermarkSaver names the file it writes.
    /// </summary>
    public enum SaveModes
    {
        AddSuffix,
        Cover,
        NewFolder
    }

    public partial class RepeatAlignedPosition
    {
        /// <summary>
        /// Every tile of the image, from the first one on.
        /// </summary>
        public RectangleF[] GetPositions(Size imageSize, Size watermarkSize)
        {
            _currentX = 0;
            _currentY = 0;
            _moveFlag = true;
            ArrayList positions = new ArrayList();
            do
            {
                positions.Add(GetPosition(imageSize, watermarkSize));
            }
            while (MoveNext(imageSize, watermarkSize));
            return (RectangleF[])positions.ToArray(typeof(RectangleF));
        }
    }
}
