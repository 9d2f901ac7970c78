// Stand-in for Mono.Android's Android.Graphics: colours, typefaces loaded from the app's assets,
// and the drawables the renderers colour.
using System;
using Android.Content.Res;

namespace Android.Graphics
{
    public struct Color
    {
        public Color(int r, int g, int b, int a) { R = (byte)r; G = (byte)g; B = (byte)b; A = (byte)a; }
        public byte R { get; }
        public byte G { get; }
        public byte B { get; }
        public byte A { get; }

        public static Color Rgb(int r, int g, int b) => new Color(r, g, b, 255);
        public static Color Argb(int a, int r, int g, int b) => new Color(r, g, b, a);
        public static Color Black => Rgb(0, 0, 0);
        public static Color White => Rgb(255, 255, 255);
        public static Color Gray => Rgb(0x88, 0x88, 0x88);

        public int ToArgb() => (A << 24) | (R << 16) | (G << 8) | B;
        public static explicit operator int(Color c) => c.ToArgb();
        public static bool operator ==(Color a, Color b) => a.ToArgb() == b.ToArgb();
        public static bool operator !=(Color a, Color b) => !(a == b);
        public override bool Equals(object o) => o is Color c && c == this;
        public override int GetHashCode() => ToArgb();
        public override string ToString() => "#" + ToArgb().ToString("X8");
    }

    public enum TypefaceStyle { Normal = 0, Bold = 1, Italic = 2 }

    /// <summary>
    /// CreateFromAsset only keeps the path in this stub, whereas Android reads the font file and
    /// throws when the asset is missing.
    /// </summary>
    public class Typeface : Java.Lang.Object
    {
        Typeface(string name) { Name = name; }
        public string Name { get; }
        /// <summary>A font file of the app's assets, by its path there.</summary>
        public static Typeface CreateFromAsset(AssetManager mgr, string path) => new Typeface(path);
    }

    public class PorterDuff : Java.Lang.Object
    {
        public enum Mode { SrcIn = 5, SrcOver = 3 }
    }
}

namespace Android.Graphics.Drawables
{
    public class Drawable : Java.Lang.Object
    {
        public Color? ColorFilter { get; private set; }
        /// <summary>
        /// The blend mode is ignored and the colour is only recorded, unlike Android, where the
        /// filter tints the drawable when it is drawn.
        /// </summary>
        public void SetColorFilter(Color color, PorterDuff.Mode mode) => ColorFilter = color;
    }

    public class ColorDrawable : Drawable
    {
        public ColorDrawable(Color color) { Color = color; }
        public Color Color { get; }
    }

    public enum ShapeType { Rectangle = 0, Oval = 1 }

    public class GradientDrawable : Drawable
    {
        public ShapeType Shape { get; private set; }
        public int Color { get; private set; }
        public int StrokeWidth { get; private set; }
        public Color StrokeColor { get; private set; }
        public void SetShape(ShapeType shape) => Shape = shape;
        public void SetColor(int argb) => Color = argb;
        public void SetStroke(int width, Color color) { StrokeWidth = width; StrokeColor = color; }
    }
}
