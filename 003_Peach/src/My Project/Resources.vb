Namespace My.Resources
    ''' <summary>The toolbar icons: blank placeholders, the pictures are not in the first commit.</summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources
        Friend ReadOnly Property m1 As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property
        Friend ReadOnly Property m2 As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property
    End Module

    ''' <summary>
    ''' The numbered texts of the palette's designer. They are hidden from a reader, so this stand-in
    ''' decodes nothing: each look-up returns its own name as a placeholder.
    ''' </summary>
    Friend Module TextResource
        Friend Function GetString(ByVal name As String) As String
            Return name
        End Function
    End Module
End Namespace
