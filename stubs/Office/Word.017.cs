// Stand-in for Microsoft Word's interop types (Microsoft.Office.Interop.Word), the members 017_Kap13 calls:
// document variables (Document.Variables) and the custom document properties (CustomDocumentProperties,
// the Office core's DocumentProperties). Both are read from a .docx (settings part w:docVars, custom
// properties part) and saved with it; the Word window lists them.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using Microsoft.Office.Core;
using W = DocumentFormat.OpenXml.Wordprocessing;
using CP = DocumentFormat.OpenXml.CustomProperties;
using VT = DocumentFormat.OpenXml.VariantTypes;

namespace Microsoft.Office.Interop.Word
{
    public partial class Document
    {
        internal readonly List<Variable> VariableList = new List<Variable>();
        DocumentProperties customProps;
        internal DocumentProperties CustomProps => customProps ?? (customProps = new DocumentProperties { Changed = () => Saved = false });
        /// <summary>Late bound in Word: callers reach Add, Count, Item, Name, Value and Delete by reflection.</summary>
        public object CustomDocumentProperties => CustomProps;
        public Variables Variables => new Variables(this);
    }

    public partial class Variables : IEnumerable
    {
        readonly Document doc;
        internal Variables(Document doc) { this.doc = doc; }
        public int Count => doc.VariableList.Count;
        /// <summary>1-based number or the variable's name (case-insensitive).</summary>
        public Variable this[object Index]
        {
            get
            {
                var v = Index is string s ? doc.VariableList.FirstOrDefault(x => string.Equals(x.Name, s, StringComparison.OrdinalIgnoreCase))
                                          : doc.VariableList.ElementAtOrDefault(Convert.ToInt32(Index) - 1);
                return v ?? throw Wd.Error("Das Objekt wurde gelöscht.", unchecked((int)0x800A1745));
            }
        }
        public Variable Add(string Name, [Optional] ref object Value)
        {
            if (doc.VariableList.Any(x => string.Equals(x.Name, Name, StringComparison.OrdinalIgnoreCase)))
                throw Wd.Error("Dieser Variablenname ist bereits vorhanden.", unchecked((int)0x800A170F));
            var v = new Variable(doc, Name, Wd.Given(Value) ? Convert.ToString(Value) : "");
            doc.VariableList.Add(v);
            doc.Saved = false;
            return v;
        }
        public IEnumerator GetEnumerator() { return doc.VariableList.ToList().GetEnumerator(); }
    }

    public partial class Variable
    {
        readonly Document doc;
        string value;
        internal Variable(Document doc, string name, string value) { this.doc = doc; Name = name; this.value = value; }
        public string Name { get; }
        public int Index => doc.VariableList.IndexOf(this) + 1;
        public string Value { get { return value; } set { this.value = value; doc.Saved = false; } }
        public void Delete() { doc.VariableList.Remove(this); doc.Saved = false; }
    }

    /// <summary>Reads and writes document variables and custom properties; lists them in the Word window.</summary>
    sealed class DocumentDataIO : WordExtension
    {
        const string FormatId = "{D5CDD505-2E9C-101B-9397-08002B2CF9AE}";

        public override void Opened(Document doc, WordprocessingDocument package)
        {
            var vars = package.MainDocumentPart?.DocumentSettingsPart?.Settings?.GetFirstChild<W.DocumentVariables>();
            foreach (var v in vars?.Elements<W.DocumentVariable>() ?? Enumerable.Empty<W.DocumentVariable>())
                doc.VariableList.Add(new Variable(doc, v.Name?.Value, v.Val?.Value ?? ""));
            foreach (var p in package.CustomFilePropertiesPart?.Properties?.Elements<CP.CustomDocumentProperty>() ?? Enumerable.Empty<CP.CustomDocumentProperty>())
            {
                var x = p.FirstChild;
                MsoDocProperties type = x is VT.VTInt32 || x is VT.VTInteger ? MsoDocProperties.msoPropertyTypeNumber
                    : x is VT.VTDouble || x is VT.VTFloat ? MsoDocProperties.msoPropertyTypeFloat
                    : x is VT.VTBool ? MsoDocProperties.msoPropertyTypeBoolean
                    : x is VT.VTFileTime ? MsoDocProperties.msoPropertyTypeDate : MsoDocProperties.msoPropertyTypeString;
                object value = type == MsoDocProperties.msoPropertyTypeBoolean ? (object)(x.InnerText == "true" || x.InnerText == "1")
                    : type == MsoDocProperties.msoPropertyTypeFloat ? double.Parse(x.InnerText, System.Globalization.CultureInfo.InvariantCulture)
                    : type == MsoDocProperties.msoPropertyTypeDate ? DateTime.Parse(x.InnerText, System.Globalization.CultureInfo.InvariantCulture)
                    : (object)x?.InnerText;
                doc.CustomProps.Add(p.Name?.Value, false, type, value);
            }
        }

        public override void Saving(Document doc, WordprocessingDocument package)
        {
            var main = package.MainDocumentPart;
            var settingsPart = main.DocumentSettingsPart ?? main.AddNewPart<DocumentSettingsPart>();
            if (settingsPart.Settings == null) settingsPart.Settings = new W.Settings();
            var settings = settingsPart.Settings;
            settings.GetFirstChild<W.DocumentVariables>()?.Remove();
            if (doc.VariableList.Count > 0)
            {
                var vars = new W.DocumentVariables(doc.VariableList.Select(v => new W.DocumentVariable { Name = v.Name, Val = v.Value }));
                // schema order: docVars comes before these
                var after = new[] { "rsids", "mathPr", "attachedSchema", "themeFontLang", "clrSchemeMapping", "doNotIncludeSubdocsInStats",
                    "doNotAutoCompressPictures", "forceUpgrade", "captions", "readModeInkLockDown", "smartTagType", "schemaLibrary",
                    "shapeDefaults", "doNotEmbedSmartTags", "decimalSymbol", "listSeparator" };
                var next = settings.ChildElements.FirstOrDefault(e => after.Contains(e.LocalName));
                if (next != null) settings.InsertBefore(vars, next); else settings.Append(vars);
            }
            settings.Save();

            if (doc.CustomProps.Count == 0 && package.CustomFilePropertiesPart == null) return;
            var part = package.CustomFilePropertiesPart ?? package.AddCustomFilePropertiesPart();
            var props = new CP.Properties();
            int id = 2;
            foreach (DocumentProperty p in doc.CustomProps)
            {
                var e = new CP.CustomDocumentProperty { FormatId = FormatId, PropertyId = id++, Name = p.Name };
                switch (p.Type)
                {
                    case MsoDocProperties.msoPropertyTypeNumber: e.Append(new VT.VTInt32(p.Value.ToString())); break;
                    case MsoDocProperties.msoPropertyTypeFloat: e.Append(new VT.VTDouble(((double)p.Value).ToString(System.Globalization.CultureInfo.InvariantCulture))); break;
                    case MsoDocProperties.msoPropertyTypeBoolean: e.Append(new VT.VTBool((bool)p.Value ? "true" : "false")); break;
                    case MsoDocProperties.msoPropertyTypeDate: e.Append(new VT.VTFileTime(((DateTime)p.Value).ToUniversalTime().ToString("yyyy-MM-ddTHH:mm:ssZ"))); break;
                    default: e.Append(new VT.VTLPWSTR(p.Value?.ToString() ?? "")); break;
                }
                props.Append(e);
            }
            part.Properties = props;
            props.Save();
        }

        public override void Describe(Document doc, List<string> lines)
        {
            foreach (DocumentProperty p in doc.CustomProps) lines.Add($"[Dokumenteigenschaft {p.Name} = {p.Value}]");
            foreach (var v in doc.VariableList) lines.Add($"[Dokumentvariable {v.Name} = {v.Value}]");
        }
    }
}
