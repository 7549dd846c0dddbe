// Stand-in for Word's interop (Microsoft.Office.Interop.Word), which needs Word and COM: the
// members that the document comparison calls, reading the .docx through DocumentFormat.OpenXml.
using System;
using System.Collections.Generic;
using System.Linq;

using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using W = DocumentFormat.OpenXml.Wordprocessing;

namespace Microsoft.Office.Interop.Word
{
    public class Application
    {
        public Documents Documents { get; } = new Documents();
    }

    public class Documents
    {
        /// <summary>A new document made from the template's content; the file itself is only read.</summary>
        public Document Add(string Template)
        {
            using (var file = WordprocessingDocument.Open(Template, false))
                return new Document(file.MainDocumentPart);
        }
    }

    public class Document
    {
        public Document() { }

        internal Document(MainDocumentPart part)
        {
            var styles = part.StyleDefinitionsPart?.Styles;
            foreach (var paragraph in part.Document.Body.Descendants<W.Paragraph>())
                Paragraphs.Add(new Paragraph(new Range(paragraph, styles)));
        }

        public Paragraphs Paragraphs { get; } = new Paragraphs();

        public void Close() { }
    }

    /// <summary>Numbered from 1, as in Word.</summary>
    public class Paragraphs : List<Paragraph>
    {
        public new Paragraph this[int index] => base[index - 1];
    }

    public class Paragraph
    {
        internal Paragraph(Range range) { Range = range; }

        public Range Range { get; }
    }

    public class Range
    {
        internal Range(W.Paragraph paragraph, W.Styles styles)
        {
            var runs = paragraph.Descendants<W.Run>().Where(r => r.Elements<W.Text>().Any()).ToList();
            Text = string.Concat(runs.SelectMany(r => r.Elements<W.Text>()).Select(t => t.Text)) + "\r";
            Font = new Font(paragraph, runs, styles);
        }

        /// <summary>The paragraph's text with its mark, "\r".</summary>
        public string Text { get; }

        public Font Font { get; }
    }

    public class Font
    {
        /// <summary>Word's wdUndefined, given where the runs differ.</summary>
        public const int wdUndefined = 9999999;

        internal Font(W.Paragraph paragraph, IList<W.Run> runs, W.Styles styles)
        {
            var paragraphStyle = paragraph.ParagraphProperties?.ParagraphStyleId?.Val?.Value;
            var sizes = new HashSet<float>();
            var bolds = new HashSet<int>();
            foreach (var run in runs.DefaultIfEmpty())
            {
                var chain = Chain(run?.RunProperties, run?.RunProperties?.RunStyle?.Val?.Value, paragraphStyle, styles).ToList();
                var halfPoints = chain.Select(p => p.GetFirstChild<W.FontSize>()?.Val?.Value).FirstOrDefault(v => v != null);
                sizes.Add(halfPoints == null ? 10 : float.Parse(halfPoints) / 2);
                var bold = chain.Select(p => p.GetFirstChild<W.Bold>()).FirstOrDefault(b => b != null);
                bolds.Add(bold != null && (bold.Val == null || bold.Val.Value) ? -1 : 0);
            }
            Size = sizes.Count == 1 ? sizes.Single() : wdUndefined;
            Bold = bolds.Count == 1 ? bolds.Single() : wdUndefined;
        }

        /// <summary>In points.</summary>
        public float Size { get; }

        /// <summary>-1 for bold, 0 for not.</summary>
        public int Bold { get; }

        /// <summary>
        /// The run properties that apply to a run, nearest first: the run's own, its character
        /// style's, its paragraph style's (or the default paragraph style's), each style followed
        /// by those it is based on, then the document's defaults.
        /// </summary>
        static IEnumerable<OpenXmlElement> Chain(W.RunProperties own, string runStyle, string paragraphStyle, W.Styles styles)
        {
            if (own != null) yield return own;
            if (styles == null) yield break;
            var all = styles.Elements<W.Style>().ToList();
            paragraphStyle = paragraphStyle ?? all.FirstOrDefault(s => s.Type?.Value == W.StyleValues.Paragraph && s.Default?.Value == true)?.StyleId?.Value;
            foreach (var id in new[] { runStyle, paragraphStyle })
            {
                var style = all.FirstOrDefault(s => s.StyleId?.Value == id);
                while (style != null)
                {
                    if (style.StyleRunProperties != null) yield return style.StyleRunProperties;
                    var basedOn = style.BasedOn?.Val?.Value;
                    style = all.FirstOrDefault(s => s.StyleId?.Value == basedOn);
                }
            }
            var defaults = styles.DocDefaults?.RunPropertiesDefault?.RunPropertiesBaseStyle;
            if (defaults != null) yield return defaults;
        }
    }
}
