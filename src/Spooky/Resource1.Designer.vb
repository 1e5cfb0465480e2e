'------------------------------------------------------------------------------
' Strongly typed access to Resource1.resx, written as the resource designer would.
'------------------------------------------------------------------------------

Namespace My.Resources

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Class Resource1

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Resource1", GetType(Resource1).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Shared ReadOnly Property HellYes() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("HellYes"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Rattle() As Global.System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("Rattle")
            End Get
        End Property

        Friend Shared ReadOnly Property skullsound2() As Global.System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("skullsound2")
            End Get
        End Property

        Friend Shared ReadOnly Property spoopy() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("spoopy"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property X1() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("X1"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property X2() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("X2"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Class
End Namespace
