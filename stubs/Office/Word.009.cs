// Stand-in for Microsoft Word (Microsoft.Office.Interop.Word), part for 009_OpenXMLSDK04: Word merges a document
// embedded as w:altChunk (its WordprocessingML import part) into the text when it opens the file; here the chunk's
// paragraphs are read into the main text in its place, so the Word window shows them.
using System.IO;
using System.Linq;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using W = DocumentFormat.OpenXml.Wordprocessing;

namespace Microsoft.Office.Interop.Word
{
    sealed class AltChunkReader : WordExtension
    {
        public override bool ReadElement(Document doc, Story story, OpenXmlElement e)
        {
            if (!(e is W.AltChunk chunk)) return false;
            var main = e.Ancestors<W.Document>().FirstOrDefault()?.MainDocumentPart;
            if (main == null || chunk.Id?.Value == null || !main.TryGetPartById(chunk.Id.Value, out var part)
                || !part.ContentType.Contains("wordprocessingml")) return false;
            using (var s = part.GetStream())
            using (var ms = new MemoryStream())
            {
                s.CopyTo(ms);
                ms.Position = 0;
                using (var pkg = WordprocessingDocument.Open(ms, false))
                    foreach (var p in pkg.MainDocumentPart.Document.Body.Descendants<W.Paragraph>())
                    {
                        foreach (char ch in string.Concat(p.Descendants<W.Text>().Select(t => t.Text))) { story.T.Append(ch); story.F.Add(new Fmt()); }
                        var mark = new Fmt();
                        mark.P["Style"] = "Standard";
                        story.T.Append('\r'); story.F.Add(mark);
                    }
            }
            return true;
        }
    }
}
