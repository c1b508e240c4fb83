// Stand-in for Microsoft.Office.Core (office.dll), the members 017_Kap13 calls: the custom document
// properties (Word's Document.CustomDocumentProperties, reached by reflection).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Microsoft.Office.Core
{
    public enum MsoDocProperties
    {
        msoPropertyTypeNumber = 1,
        msoPropertyTypeBoolean = 2,
        msoPropertyTypeDate = 3,
        msoPropertyTypeString = 4,
        msoPropertyTypeFloat = 5
    }

    /// <summary>A document's custom properties: 1-based by number or by name (case-insensitive, as Office).</summary>
    public class DocumentProperties : IEnumerable
    {
        internal readonly List<DocumentProperty> List = new List<DocumentProperty>();
        internal Action Changed = () => { };

        public int Count => List.Count;
        public DocumentProperty this[object Index]
        {
            get
            {
                var p = Index is string s ? List.FirstOrDefault(x => string.Equals(x.Name, s, StringComparison.OrdinalIgnoreCase))
                                          : List.ElementAtOrDefault(Convert.ToInt32(Index) - 1);
                return p ?? throw new ArgumentException("Ungültiger Prozeduraufruf oder ungültiges Argument");
            }
        }
        public DocumentProperty Add(string Name, bool LinkToContent, MsoDocProperties Type, object Value)
        {
            if (List.Any(x => string.Equals(x.Name, Name, StringComparison.OrdinalIgnoreCase)))
                throw new ArgumentException("Ungültiger Prozeduraufruf oder ungültiges Argument");
            var p = new DocumentProperty(this, Name, Type, Value);
            List.Add(p);
            Changed();
            return p;
        }
        public IEnumerator GetEnumerator() { return List.ToList().GetEnumerator(); }
    }

    public class DocumentProperty
    {
        readonly DocumentProperties owner;
        object value;
        internal DocumentProperty(DocumentProperties owner, string name, MsoDocProperties type, object value)
        {
            this.owner = owner; Name = name; Type = type; Value = value;
        }
        public string Name { get; }
        public MsoDocProperties Type { get; }
        /// <summary>Kept as the property's type: Number an int, Float a double, Boolean, Date, String.</summary>
        public object Value
        {
            get { return value; }
            set
            {
                switch (Type)
                {
                    case MsoDocProperties.msoPropertyTypeNumber: this.value = Convert.ToInt32(value); break;
                    case MsoDocProperties.msoPropertyTypeFloat: this.value = Convert.ToDouble(value); break;
                    case MsoDocProperties.msoPropertyTypeBoolean: this.value = Convert.ToBoolean(value); break;
                    case MsoDocProperties.msoPropertyTypeDate: this.value = Convert.ToDateTime(value); break;
                    default: this.value = Convert.ToString(value); break;
                }
                owner.Changed();
            }
        }
        public void Delete() { owner.List.Remove(this); owner.Changed(); }
    }
}
