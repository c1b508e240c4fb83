Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' For the Open XML programs 004 and 009: copies a folder's shipped sample files into a fresh working folder, so that
''' the program's fixed paths such as C:\Test\x.docx reach the copies (MONO_IOMAP=all maps them when a file is opened or
''' created; links under the literal names answer Mono's File.Exists, as the programs' builds make them); clicks a form's
''' button; closes the windows a job left open and removes the folder.
''' </summary>
Friend Module OpenXmlTestFolder

    Private Declare Function symlink Lib "libc" (target As String, link As String) As Integer
    Private Declare Function unlink Lib "libc" (path As String) As Integer

    Friend Function Prepare(folder As String) As String
        Dim root = AppDomain.CurrentDomain.BaseDirectory
        While Not Directory.Exists(Path.Combine(root, folder, "data"))
            root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
        End While
        Dim data = Path.Combine(root, folder, "data")
        Dim work = Path.Combine(Path.GetTempPath(), folder & "-" & Guid.NewGuid().ToString("N"))
        For Each file In Directory.GetFiles(data, "*", SearchOption.AllDirectories)
            Dim name = file.Substring(data.Length + 1)
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(work, name)))
            IO.File.Copy(file, Path.Combine(work, name))
            symlink(name, Path.Combine(work, name.Replace("/"c, "\"c)))
        Next
        Environment.CurrentDirectory = work
        Return Path.Combine(work, "C:", "Test")
    End Function

    ''' <summary>Removes a sample file and its link under the literal name.</summary>
    Friend Sub Delete(test As String, file As String)
        unlink(Path.Combine(Path.GetDirectoryName(Path.GetDirectoryName(test)), "C:\Test\" & file))
        IO.File.Delete(Path.Combine(test, file))
    End Sub

    Friend Sub Click(form As Form, button As String)
        If Not form.Visible Then form.Show()
        Dim control = form.GetType().GetProperty(button, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
        DirectCast(control.GetValue(form), Button).PerformClick()
    End Sub

    Friend Sub CloseAll(test As String)
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            f.Close()
        Next
        Directory.Delete(Path.GetDirectoryName(Path.GetDirectoryName(test)), True)
    End Sub
End Module
