using System;
using Word = Microsoft.Office.Interop.Word;

namespace Kap05_CS
{
    /// <summary>
    /// Hilfsfunktionen für Dokumente der Beispiele zu Kapitel 5
    /// </summary>
    public class Kap05Document
    {
        /// <summary>
        /// öffnet das Dokument dateiName in der übergebenen Word-Instanz und gibt es zurück
        /// </summary>
        public static Word.Document WordDokumentOeffnen_CS(Word.Application wdApp, 
                                                          string dateiName)
        {
            object fileName = dateiName;
            object missing = System.Reflection.Missing.Value;
            return wdApp.Documents.Open(ref fileName, ref missing, ref missing, 
                ref missing, ref missing, ref missing, ref missing, ref missing, 
                ref missing, ref missing, ref missing, ref missing, ref missing, 
                ref missing, ref missing, ref missing);
        }
    }
}
