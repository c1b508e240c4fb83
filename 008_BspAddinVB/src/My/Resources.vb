Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The project's pictures (Resources\*.png, embedded), found by name as the ribbon's image ids name them.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        ''' <summary>
        ''' Stays Nothing until the first read of ResourceManager creates the manager, and that same
        ''' instance is returned on every read after it.
        ''' </summary>
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New PictureResourceManager()
                End If
                Return resourceMan
            End Get
        End Property

        Private Class PictureResourceManager
            Inherits Global.System.Resources.ResourceManager

            ''' <summary>
            ''' The overload without a culture passes Nothing, so both overloads look up pictures
            ''' the same way, and the culture never changes the result.
            ''' </summary>
            Public Overrides Function GetObject(ByVal name As String) As Object
                Return GetObject(name, Nothing)
            End Function

            ''' <summary>Nothing for a name without a picture.</summary>
            Public Overrides Function GetObject(ByVal name As String, ByVal culture As Global.System.Globalization.CultureInfo) As Object
                ' The resource name is the name between "Bsp_Addin_VB." and ".png". For example,
                ' "Start" is looked up as "Bsp_Addin_VB.Start.png".
                Dim stream As Global.System.IO.Stream = GetType(PictureResourceManager).Assembly.GetManifestResourceStream("Bsp_Addin_VB." & name & ".png")
                If stream Is Nothing Then Return Nothing
                ' Every call builds a new Bitmap over the stream, which GDI+ needs to stay open
                ' for the bitmap's lifetime.
                Return New Global.System.Drawing.Bitmap(stream)
            End Function
        End Class
    End Module
End Namespace
