// Stand-in for Syncfusion's SfBarcode control (Syncfusion.Windows.Forms.Barcode); the barcode is drawn by ZXing.Net.
using System.Drawing;
using System.Windows.Forms;
using ZXing;
using ZXing.Datamatrix;
using ZXing.OneD;

namespace Syncfusion.Windows.Forms.Barcode
{
    public enum BarcodeSymbolType { QRBarcode, DataMatrix, Code39, Code93, Code128A, Code128B, Code128C, Codabar, EAN13, EAN8, UPCA, UPCE }

    public enum BarcodeTextAlignment { Left, Center, Right }

    public enum DataMatrixEncoding { ASCII }

    public enum DataMatrixSize { Auto }

    public class DataMatrixSetting
    {
        public int XDimension { get; set; }
        public DataMatrixEncoding Encoding { get; set; }
        public DataMatrixSize Size { get; set; }
    }

    public class SfBarcode : Control
    {
        private BarcodeSymbolType symbology;

        public BorderStyle BorderStyle { get; set; }
        public Color DarkBarColor { get; set; } = Color.Black;
        public Color LightBarColor { get; set; } = Color.White;
        public bool DisplayText { get; set; } = true;
        public BarcodeTextAlignment TextAlignment { get; set; } = BarcodeTextAlignment.Center;
        public Color TextColor { get; set; } = Color.Black;
        public float TextGapHeight { get; set; }
        /// <summary>
        /// Only a DataMatrixSetting is read in this stub; settings objects for the other
        /// symbologies are ignored, whereas Syncfusion applies them.
        /// </summary>
        public object SymbologySettings { get; set; }

        public BarcodeSymbolType Symbology
        {
            get => symbology;
            set { symbology = value; Invalidate(); }
        }

        public override string Text
        {
            get => base.Text;
            set { base.Text = value; Invalidate(); }
        }

        public Image ToImage()
        {
            int textHeight = DisplayText ? Font.Height + (int)TextGapHeight : 0;
            var writer = new BarcodeWriter
            {
                Format = Format(),
                Renderer = new ZXing.Rendering.BitmapRenderer { Foreground = DarkBarColor, Background = LightBarColor },
                Options = new ZXing.Common.EncodingOptions { Width = Width, Height = Height - textHeight, PureBarcode = true }
            };
            if (symbology == BarcodeSymbolType.DataMatrix && SymbologySettings is DataMatrixSetting dm)
            {
                writer.Options = new DatamatrixEncodingOptions { PureBarcode = true, Margin = 2, DefaultEncodation = (int)dm.Encoding };
                int modules = writer.Encode(Text).Width;
                writer.Options.Width = writer.Options.Height = modules * dm.XDimension;
            }
            else if (symbology >= BarcodeSymbolType.Code128A && symbology <= BarcodeSymbolType.Code128C)
            {
                writer.Options = new Code128EncodingOptions
                {
                    Width = Width, Height = Height - textHeight, PureBarcode = true,
                    ForceCodeset = (Code128EncodingOptions.Codesets)(symbology - BarcodeSymbolType.Code128A)
                };
            }
            Bitmap code = writer.Write(Text);
            if (!DisplayText) return code;
            var image = new Bitmap(code.Width, code.Height + textHeight);
            using (var g = Graphics.FromImage(image))
            using (var brush = new SolidBrush(TextColor))
            {
                g.Clear(LightBarColor);
                g.DrawImage(code, 0, 0, code.Width, code.Height);
                var format = new StringFormat { Alignment = (StringAlignment)TextAlignment };
                g.DrawString(Text, Font, brush, new RectangleF(0, code.Height + TextGapHeight, image.Width, Font.Height), format);
            }
            code.Dispose();
            return image;
        }

        private BarcodeFormat Format()
        {
            switch (symbology)
            {
                case BarcodeSymbolType.QRBarcode: return BarcodeFormat.QR_CODE;
                case BarcodeSymbolType.DataMatrix: return BarcodeFormat.DATA_MATRIX;
                case BarcodeSymbolType.Code39: return BarcodeFormat.CODE_39;
                case BarcodeSymbolType.Code93: return BarcodeFormat.CODE_93;
                case BarcodeSymbolType.Codabar: return BarcodeFormat.CODABAR;
                case BarcodeSymbolType.EAN13: return BarcodeFormat.EAN_13;
                case BarcodeSymbolType.EAN8: return BarcodeFormat.EAN_8;
                case BarcodeSymbolType.UPCA: return BarcodeFormat.UPC_A;
                case BarcodeSymbolType.UPCE: return BarcodeFormat.UPC_E;
                default: return BarcodeFormat.CODE_128;
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            e.Graphics.Clear(LightBarColor);
            if (!string.IsNullOrEmpty(Text))
            {
                try
                {
                    using (Image image = ToImage()) e.Graphics.DrawImage(image, 0, 0, image.Width, image.Height);
                }
                catch (System.ArgumentException ex)
                {
                    e.Graphics.DrawString(ex.Message, Font, Brushes.Red, ClientRectangle);
                }
            }
            if (BorderStyle != BorderStyle.None) ControlPaint.DrawBorder(e.Graphics, ClientRectangle, DarkBarColor, ButtonBorderStyle.Solid);
        }
    }
}

namespace Syncfusion.Licensing
{
    public static class SyncfusionLicenseProvider
    {
        /// <summary>
        /// Does nothing here; Syncfusion's provider registers the key, and its controls show a
        /// license message without a valid one.
        /// </summary>
        public static void RegisterLicense(string key) { }
    }
}
