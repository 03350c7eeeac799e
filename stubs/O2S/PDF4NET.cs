// Stand-in for O2S.Components.PDF4NET, which no registry serves: only the members that PDF.cs and
// frmSolvavo.vb call, handing the work on to PDFsharp 6.2.4. SerialNumber is only kept.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Security.Cryptography.X509Certificates;
using O2S.Components.PDF4NET.Forms;
using O2S.Components.PDF4NET.Graphics;
using O2S.Components.PDF4NET.Security;
using PdfSharp.Drawing;
using PdfSharp.Pdf;
using PdfSharp.Pdf.IO;
using PdfSharp.Pdf.Signatures;

namespace O2S.Components.PDF4NET
{
    public class PDFDocument : IDisposable
    {
        private readonly byte[] source;
        private readonly PdfDocument document;
        private PdfDocument importable;

        public PDFDocument()
        {
            document = new PdfDocument();
            Pages = new PDFPageCollection(this);
        }

        public PDFDocument(string fileName) : this(File.ReadAllBytes(fileName)) { }

        /// <summary>Reads the whole stream, whatever its position.</summary>
        public PDFDocument(Stream stream) : this(PDFCanvas.ReadAll(stream)) { }

        private PDFDocument(byte[] bytes)
        {
            source = bytes;
            document = PdfReader.Open(new MemoryStream(bytes), PdfDocumentOpenMode.Modify);
            Pages = new PDFPageCollection(this);
        }

        public string SerialNumber { get; set; }
        public PDFPageCollection Pages { get; }
        public PDFSecurityManager SecurityManager { get; set; }
        internal PdfDocument Document { get { return document; } }

        /// <summary>The page as it stands in the file, for copying into another document.</summary>
        internal PdfPage Importable(int index)
        {
            if (importable == null)
                importable = PdfReader.Open(new MemoryStream(source), PdfDocumentOpenMode.Import);
            return importable.Pages[index];
        }

        public void Save(string fileName)
        {
            using (var file = File.Create(fileName))
                Save(file);
        }

        /// <summary>Draws what the pages' canvases and layers hold, then signs and secures as set.</summary>
        public void Save(Stream stream)
        {
            foreach (PDFPage page in Pages)
                page.Render();
            PDFPage signed = Pages.FirstOrDefault(p => p.Fields.Any(f => f.Signature?.Certificate != null));
            if (signed != null)
            {
                PDFDigitalSignature signature = signed.Fields.First(f => f.Signature?.Certificate != null).Signature;
                DigitalSignatureHandler.ForDocument(document,
                    new PdfSharpDefaultSigner(signature.Certificate, PdfMessageDigestType.SHA256, null),
                    new DigitalSignatureOptions
                    {
                        Location = signature.Location,
                        Reason = signature.Reason,
                        ContactInfo = signature.ContactInfo,
                        PageIndex = Pages.IndexOf(signed)
                    });
            }
            SecurityManager?.Apply(document);
            document.Save(stream, false);
        }

        public void Dispose()
        {
            document.Dispose();
            importable?.Dispose();
        }
    }

    public class PDFPageCollection : IEnumerable<PDFPage>
    {
        private readonly PDFDocument owner;
        private readonly List<PDFPage> pages = new List<PDFPage>();

        internal PDFPageCollection(PDFDocument owner)
        {
            this.owner = owner;
            foreach (PdfPage page in owner.Document.Pages)
                pages.Add(new PDFPage(owner, page));
        }

        public int Count { get { return pages.Count; } }
        public PDFPage this[int index] { get { return pages[index]; } }

        /// <summary>Adds a copy of a page of another document at the end.</summary>
        public void Add(PDFPage page)
        {
            PdfPage copy = owner.Document.AddPage(page.Owner.Importable(page.Owner.Pages.IndexOf(page)));
            pages.Add(new PDFPage(owner, copy));
        }

        internal int IndexOf(PDFPage page) { return pages.IndexOf(page); }
        public IEnumerator<PDFPage> GetEnumerator() { return pages.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    public class PDFPage
    {
        private readonly PdfPage page;

        internal PDFPage(PDFDocument owner, PdfPage page)
        {
            Owner = owner;
            this.page = page;
        }

        internal PDFDocument Owner { get; }
        public PDFCanvas Canvas { get; } = new PDFCanvas();
        public List<PDFSignatureField> Fields { get; } = new List<PDFSignatureField>();

        /// <summary>The page's canvas first, then each layer above the ones before it.</summary>
        internal void Render()
        {
            if (Canvas.IsEmpty)
                return;
            using (XGraphics gfx = XGraphics.FromPdfPage(page, XGraphicsPdfPageOptions.Append))
                Canvas.Render(gfx);
        }
    }
}

namespace O2S.Components.PDF4NET.Graphics
{
    public class PDFCanvas
    {
        private readonly List<Action<XGraphics>> drawings = new List<Action<XGraphics>>();
        private PDFLayerCollection layers;

        public PDFLayerCollection Layers { get { return layers ?? (layers = new PDFLayerCollection()); } }

        internal bool IsEmpty { get { return drawings.Count == 0 && (layers == null || layers.All(l => l.Canvas.IsEmpty)); } }

        /// <summary>Drops what this canvas was to draw; the page's own content stays.</summary>
        public void Clear() { drawings.Clear(); }

        public void DrawImage(Stream image, double x, double y, double width, double height)
        {
            DrawImage(image, x, y, width, height, 0);
        }

        /// <summary>
        /// Points from the page's top-left corner; the picture turns by angle degrees
        /// counter-clockwise, as seen on the page, around (x, y).
        /// </summary>
        public void DrawImage(Stream image, double x, double y, double width, double height, double angle)
        {
            byte[] data = ReadAll(image);
            drawings.Add(gfx =>
            {
                XGraphicsState state = gfx.Save();
                gfx.RotateAtTransform(-angle, new XPoint(x, y));
                using (XImage picture = XImage.FromStream(new MemoryStream(data)))
                    gfx.DrawImage(picture, x, y, width, height);
                gfx.Restore(state);
            });
        }

        internal void Render(XGraphics gfx)
        {
            drawings.ForEach(draw => draw(gfx));
            if (layers != null)
                foreach (PDFLayer layer in layers)
                    layer.Canvas.Render(gfx);
        }

        internal static byte[] ReadAll(Stream stream)
        {
            if (stream.CanSeek)
                stream.Position = 0;
            var copy = new MemoryStream();
            stream.CopyTo(copy);
            return copy.ToArray();
        }
    }

    public class PDFLayer
    {
        internal PDFLayer(string name) { Name = name; }
        public string Name { get; }
        public PDFCanvas Canvas { get; } = new PDFCanvas();
    }

    public class PDFLayerCollection : IEnumerable<PDFLayer>
    {
        private readonly List<PDFLayer> layers = new List<PDFLayer>();

        public int Count { get { return layers.Count; } }

        public PDFLayer Insert(int index, string name)
        {
            var layer = new PDFLayer(name);
            layers.Insert(index, layer);
            return layer;
        }

        public void Remove(PDFLayer layer) { layers.Remove(layer); }
        public IEnumerator<PDFLayer> GetEnumerator() { return layers.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }
}

namespace O2S.Components.PDF4NET.Forms
{
    public class PDFSignatureField : IDisposable
    {
        public PDFSignatureField(string name) { Name = name; }
        public string Name { get; }
        public PDFDigitalSignature Signature { get; set; }
        public void Dispose() { }
    }
}

namespace O2S.Components.PDF4NET.Security
{
    public enum EncryptionKeySize { Key40Bit, Key128Bit }

    public class PDFDigitalSignature
    {
        public X509Certificate2 Certificate { get; set; }
        public string Location { get; set; }
        public string Reason { get; set; }
        public string ContactInfo { get; set; }
    }

    /// <summary>Encrypts the saved file with the permissions set here and an owner password no one is given.</summary>
    public class PDFSecurityManager
    {
        public EncryptionKeySize KeySize { get; set; }
        public bool AllowPrint { get; set; } = true;
        public bool FullQualityPrint { get; set; } = true;
        public bool AllowModifyDocument { get; set; } = true;
        public bool AllowExtractContent { get; set; } = true;
        public bool AllowInteractiveEdit { get; set; } = true;
        public bool AllowFormsFill { get; set; } = true;
        public bool AllowAccessibilityExtractContent { get; set; } = true;
        public bool AllowAssembleDocument { get; set; } = true;

        /// <summary>PDFsharp always lets content be extracted for accessibility (PDF 2.0 deprecates that bit).</summary>
        internal void Apply(PdfDocument document)
        {
            PdfSharp.Pdf.Security.PdfSecuritySettings settings = document.SecuritySettings;
            settings.OwnerPassword = Guid.NewGuid().ToString("N");
            settings.PermitPrint = AllowPrint;
            settings.PermitFullQualityPrint = FullQualityPrint;
            settings.PermitModifyDocument = AllowModifyDocument;
            settings.PermitExtractContent = AllowExtractContent;
            settings.PermitAnnotations = AllowInteractiveEdit;
            settings.PermitFormsFill = AllowFormsFill;
            settings.PermitAssembleDocument = AllowAssembleDocument;
            if (KeySize == EncryptionKeySize.Key128Bit)
                document.SecurityHandler.SetEncryptionToV2With128Bits();
            else
                document.SecurityHandler.SetEncryptionToV1();
        }
    }
}
