Namespace My.Resources

    ''' <summary>
    ''' The program's images, embedded from My/Resources. The module name is hidden, so they are
    ''' reached both as My.Resources.X and My.Resources.Resources.X.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Friend Module Resources

        Private Function Resource(ByVal name As String) As System.IO.Stream
            Return GetType(Resources).Assembly.GetManifestResourceStream("WindowsApplication1." & name)
        End Function

        Friend ReadOnly Property tc() As System.Drawing.Icon
            Get
                Return New System.Drawing.Icon(Resource("tc.ico"))
            End Get
        End Property

        Friend ReadOnly Property TACC_user() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(Resource("TACC_user.png"))
            End Get
        End Property

        Friend ReadOnly Property TACC_Service() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(Resource("TACC_Service.png"))
            End Get
        End Property
    End Module
End Namespace
