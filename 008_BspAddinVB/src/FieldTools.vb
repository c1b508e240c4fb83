Imports Microsoft.Office.Interop.Word
Imports Microsoft.Office.Core
Imports System.Windows.Forms
Public Class FieldTools

    ''' <summary>
    ''' Returns the data source field names of a mail-merge document. A document that is not a merge
    ''' document yields an empty list.
    ''' </summary>
    Public Shared Function MergeFieldListeHolen(ByVal doc As Document) As ArrayList
        Dim arrMergeFieldListe As New ArrayList
        Dim Mailmerge As Microsoft.Office.Interop.Word.MailMerge
        Try
            Mailmerge = doc.MailMerge
            If Not Mailmerge.MainDocumentType = WdMailMergeMainDocType.wdNotAMergeDocument Then
                Dim mfn As MailMergeFieldName
                For Each mfn In Mailmerge.DataSource.FieldNames
                    arrMergeFieldListe.Add(mfn.Name)
                Next
            End If

        Catch ex As Exception
            ' The error is shown to the user and swallowed, so the caller gets whatever names were
            ' collected before it.
            MessageBox.Show(ex.Message)
        End Try
        Return arrMergeFieldListe
    End Function

    ''' <summary>
    ''' Writes strFeldCode into the range and turns each brace-enclosed part into a Word field. The
    ''' caller's range object is moved along the way and is itself the returned range. An empty
    ''' string inserts nothing.
    ''' </summary>
    Public Shared Function FeldCodeEinfuegen(ByVal strFeldCode As String, ByRef rngZielBereich As Range) As Range

        Dim blnIstFeldCode As Boolean = False
        Dim i As Long
        Dim strText As String = ""
        Dim rngZielBereichStart As Range
        ' Keeps the original start, because rngZielBereich is collapsed and moved below.
        rngZielBereichStart = rngZielBereich.Duplicate

        Dim strZeichen As String
        ' Makes the range text count field codes rather than field results.
        rngZielBereich.TextRetrievalMode.IncludeFieldCodes = True

        For i = 1 To Len(strFeldCode) 'Jedes Zeichen der übergebenen Zeichenfolge strFeldCode
            strZeichen = Mid(strFeldCode, i, 1)
            Select Case strZeichen
                Case ""
                    'Beginn oder Ende eines Feldcodes
                    If blnIstFeldCode = True Then
                        strText = strText & strZeichen
                        blnIstFeldCode = False
                    Else
                        blnIstFeldCode = True
                    End If
                Case "{"
                    'Hier beginnt ein Feldcode
                    If blnIstFeldCode = True Then
                        strText = strText & strZeichen
                        blnIstFeldCode = False
                    Else
                        'strText enthält nun den bisher erzeugten Text, der vor den Feldcode gehört
                        'zuerst einfügen
                        rngZielBereich.Text = strText
                        'seit EinfügeText wurde nichts mehr an strText
                        'geändert. Daher setzen wir strText zurück, da wir damit von neu anfangen:
                        strText = ""
                        'Nun kümmern wir uns um den Feldcode.
                        'Damit sich rngZielBereich nach der Textänderung auch weiterhin auf den
                        'Einfügebereich bezieht, wird er auf den Cursorpunkt zurückgesetzt:
                        rngZielBereich.Collapse(WdCollapseDirection.wdCollapseEnd)
                        'An dieser Stelle wird nun ein Feld eingefügt
                        rngZielBereich.Fields.Add(rngZielBereich, WdFieldType.wdFieldEmpty, "", False)
                        'Cursor hinter das Feldzeichen setzen und das Feldzeichen selbst wieder löschen:
                        rngZielBereich.SetRange(rngZielBereich.Start + 1, rngZielBereich.Start + 1)
                        rngZielBereich.Delete(WdUnits.wdCharacter, 2)
                    End If
                Case "}"
                    'Hier endet ein Feldcode
                    If blnIstFeldCode = True Then
                        strText = strText & strZeichen
                        blnIstFeldCode = False
                    Else
                        'strText enthält nun den bisher erzeugten Text
                        'Zuerst den String ohne Feldfunktion hinter den Feld(er)code einfügen
                        rngZielBereich.InsertAfter(strText)
                        ' This also moves the user's visible selection in Word.
                        rngZielBereich.Select()

                        'strText nun neu zuweisen
                        strText = ""
                        'Damit sich rngZielBereich nach der Textänderung auch weiterhin auf den
                        'Einfügebereich bezieht, wird er auf den Cursorpunkt zurückgesetzt:
                        rngZielBereich.Collapse(WdCollapseDirection.wdCollapseEnd)

                        ' Steps one character past the collapsed point so the following text lands
                        ' after the field.
                        rngZielBereich.SetRange(rngZielBereich.End + 1, rngZielBereich.End + 1)
                    End If
                Case Else
                    'Dieses Zeichen ist Text und keine Feld(er)code-Grenze
                    strText = strText & strZeichen
            End Select
        Next

        'Rest einfügen
        rngZielBereich.InsertAfter(strText)

        ' Widens the result back to the original start so it spans everything inserted.
        rngZielBereich.Start = rngZielBereichStart.Start

        Return rngZielBereich

    End Function

End Class
