// Plain stand-in for the WPF imaging types (PresentationCore) that 006's Application.cs uses for ribbon button images; Mono has no PresentationCore.
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;

namespace System.Windows.Media
{
    /// <summary>An image the ribbon shows; here only the encoded bytes are kept.</summary>
    public abstract class ImageSource
    {
        public byte[] Data { get; protected set; }
    }
}

namespace System.Windows.Media.Imaging
{
    public enum BitmapCreateOptions { None = 0 }
    public enum BitmapCacheOption { Default, None }

    public abstract class BitmapSource : ImageSource
    {
    }

    public sealed class BitmapFrame : BitmapSource
    {
        internal BitmapFrame(byte[] data) { Data = data; }
    }

    /// <summary>Reads an image stream; every image here has one frame holding the stream's bytes.</summary>
    public class BitmapDecoder
    {
        public ReadOnlyCollection<BitmapFrame> Frames { get; private set; }

        public static BitmapDecoder Create(Stream bitmapStream, BitmapCreateOptions createOptions, BitmapCacheOption cacheOption)
        {
            if (bitmapStream == null) throw new ArgumentNullException("bitmapStream");
            var ms = new MemoryStream();
            bitmapStream.CopyTo(ms);
            if (ms.Length == 0) throw new NotSupportedException("No imaging component suitable to complete this operation was found.");
            return new BitmapDecoder { Frames = new ReadOnlyCollection<BitmapFrame>(new List<BitmapFrame> { new BitmapFrame(ms.ToArray()) }) };
        }
    }
}
